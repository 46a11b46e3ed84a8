''' <summary>
''' Bar chart of the data a Grafi launcher selected. The query is the C_Select of a PG row of the
''' chart's dictionary table (ZAPST 1, 2 by business unit, 3/4 stock by month and group; the first
''' PG row when that one is missing), with &lt;&lt;pogoj&gt;&gt; / &lt;&lt;Wpogoj&gt;&gt; taking _sWhere,
''' &lt;&lt;DODATUM&gt;&gt; _sDoDatum and &lt;&lt;uporabnik&gt;&gt; the user. Its first column labels the
''' bars; a text second column names the series of the third one, otherwise every further column
''' is a series.
''' </summary>
Public Class GrafiForma

    Public _sWhere As String = ""
    Public _bPoPosolovalncah As Boolean = False
    Public _sTabelaDic As String = ""
    Public _sOpis As String = ""
    Public _bZalPoMesecGrup As Boolean = False
    Public _sDoDatum As String = ""
    Public _objPogForma As PreglediPogoji

    Private Sub GrafiForma_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim _objDicDT As New DataTable, _objDT As New DataTable
            _MyFillDataTable(_objDicDT, "D", "select * from " & _sTabelaDic & " where tip='PG' order by zapst", 120)
            If _objDicDT.Rows.Count = 0 Then Exit Sub
            Dim _nZap As Integer = 1 + IIf(_bPoPosolovalncah, 1, 0) + IIf(_bZalPoMesecGrup, 2, 0)
            Dim r() As DataRow = _objDicDT.Select("zapst=" & _nZap)
            Dim _objDicDR As DataRow = If(r.Length > 0, r(0), _objDicDT.Rows(0))
            Dim _sSQL As String = _objDicDR("c_select").ToString
            _sSQL = Replace(Replace(_sSQL, "<<Wpogoj>>", _sWhere), "<<pogoj>>", _sWhere)
            _sSQL = Replace(_sSQL, "<<DODATUM>>", _sDoDatum, , , CompareMethod.Text)
            _sSQL = Replace(_sSQL, "<<uporabnik>>", _gsUporabnik, , , CompareMethod.Text)
            _MyFillDataTable(_objDT, "P", _sSQL, 120)
            Me.Text = _objDicDR("opis").ToString & _sOpis

            Dim p As ZedGraph.GraphPane = ZedGraphControl1.GraphPane
            p.Title.Text = AppVars._gsOpisNaziva & " - " & Me.Text
            p.XAxis.Title.Text = If(_objDT.Columns.Count > 0, _objDT.Columns(0).ColumnName, "")
            p.YAxis.Title.Text = ""
            p.XAxis.Type = ZedGraph.AxisType.Text
            Dim _sOznake As New List(Of String), _objVrste As New Dictionary(Of String, Dictionary(Of String, Double))
            Dim _bPivot As Boolean = _objDT.Columns.Count >= 3 AndAlso _objDT.Columns(1).DataType Is GetType(String)
            For Each dr As DataRow In _objDT.Rows
                Dim x As String = dr(0).ToString
                If Not _sOznake.Contains(x) Then _sOznake.Add(x)
                For c As Integer = 1 To _objDT.Columns.Count - 1
                    If _bPivot And c <> 2 Then Continue For
                    Dim s As String = IIf(_bPivot, dr(1).ToString, _objDT.Columns(c).ColumnName)
                    If Not _objVrste.ContainsKey(s) Then _objVrste(s) = New Dictionary(Of String, Double)
                    _objVrste(s)(x) = If(_objVrste(s).ContainsKey(x), _objVrste(s)(x), 0) + Val(JeNul(dr(c), 0).ToString.Replace(",", "."))
                Next
            Next
            p.XAxis.Scale.TextLabels = _sOznake.ToArray
            Dim _aBarve() As Color = {Color.SteelBlue, Color.IndianRed, Color.SeaGreen, Color.Goldenrod, Color.MediumPurple, Color.DarkOrange, Color.Teal, Color.Gray}
            Dim i As Integer = 0
            For Each kv As KeyValuePair(Of String, Dictionary(Of String, Double)) In _objVrste
                Dim y(_sOznake.Count - 1) As Double
                For j As Integer = 0 To _sOznake.Count - 1
                    If kv.Value.ContainsKey(_sOznake(j)) Then y(j) = kv.Value(_sOznake(j))
                Next
                p.AddBar(kv.Key, Nothing, y, _aBarve(i Mod _aBarve.Length))
                i += 1
            Next
            ZedGraphControl1.AxisChange()
            ZedGraphControl1.Invalidate()
        Catch ex As Exception
            _HisLog(ex.Message & "/" & ex.ToString, False)
        End Try
    End Sub
End Class
