Imports System.Drawing.Printing

''' <summary>
''' Prints labels: the sheet and label sizes, margins and gaps (mm) come from the oblikeetiket row of
''' the label name, the fields from its etikete rows (vrh, levo, visina, sirina in mm from the
''' label's corner; tip TEKST prints vsebina itself, EAN a bar code and QR a QR code of the field
''' vsebina, any other tip the field vsebina; Font "name;size;BIU"), and the data from the query in
''' VirPodatkov, one label per row.
''' </summary>
Public Class _IzpisEtiket

    Private _sOpisEtikete As String
    Private _objOblikaDR As DataRow
    Private _objPoljaDT As DataTable
    Private _objPodatkiDT As New DataTable
    Private _nZapis As Integer

    Public Sub New(ByVal _sOpis As String)
        _sOpisEtikete = _sOpis
    End Sub

    Public Sub _Izpisi()
        Dim _objOblikaDT As DataTable = _VrsticeEtikete("oblikeetiket")
        If _objOblikaDT.Rows.Count = 0 Then Exit Sub
        _objOblikaDR = _objOblikaDT.Rows(0)
        _objPoljaDT = _VrsticeEtikete("etikete")
        _MyFillDataTable(_objPodatkiDT, "P", _objOblikaDR("virpodatkov").ToString, 120)
        If _objPodatkiDT.Rows.Count = 0 Then Exit Sub

        Using pd As New PrintDocument
            If _objOblikaDR("imetiskalnika").ToString <> "" Then pd.PrinterSettings.PrinterName = _objOblikaDR("imetiskalnika").ToString
            If _Mera("sirinalista") > 0 And _Mera("visinalista") > 0 Then
                pd.DefaultPageSettings.PaperSize = New PaperSize(_sOpisEtikete, CInt(_Mera("sirinalista") / 0.254), CInt(_Mera("visinalista") / 0.254))
            End If
            pd.PrintController = New StandardPrintController
            AddHandler pd.PrintPage, AddressOf _IzpisiStran
            _nZapis = 0
            pd.Print()
        End Using
    End Sub

    ''' <summary>The rows of _sTabela that belong to this label (opisetikete).</summary>
    Private Function _VrsticeEtikete(ByVal _sTabela As String) As DataTable
        Dim dt As New DataTable
        Using h As New HDABase("P", 120)
            h._sSQL = "select * from " & _sTabela & " where opisetikete=@opis"
            h._InitializeCommand()
            h._AddParameter("@opis", "NVARCHAR", -1, _sOpisEtikete)
            h._FillDataTableParm(dt)
        End Using
        Return dt
    End Function

    Private Function _Mera(ByVal _sPolje As String) As Single
        Return CSng(JeNul(_objOblikaDR(_sPolje), 0))
    End Function

    Private Sub _IzpisiStran(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        g.PageUnit = GraphicsUnit.Millimeter
        ' Places are taken from the paper's edge; Mono's printer surface places text in points.
        Dim dx As Single = -e.PageSettings.HardMarginX * 0.254F, dy As Single = -e.PageSettings.HardMarginY * 0.254F
        Dim k As Single = HiBrowsePrint._TiskalnikNaMm()
        Dim _nSirLista As Single = e.PageSettings.PaperSize.Width * 0.254F, _nVisLista As Single = e.PageSettings.PaperSize.Height * 0.254F
        Dim _nSir As Single = Math.Max(_Mera("sirinaetikete"), 1), _nVis As Single = Math.Max(_Mera("visinaetikete"), 1)
        Dim _nStolpcev As Integer = Math.Max(1, Int((_nSirLista - _Mera("levirob") - _Mera("desnirob") + _Mera("vodoravnirazmak")) / (_nSir + _Mera("vodoravnirazmak"))))
        Dim _nVrstic As Integer = Math.Max(1, Int((_nVisLista - _Mera("zgornjirob") - _Mera("spodnjirob") + _Mera("navpicnirazmak")) / (_nVis + _Mera("navpicnirazmak"))))
        For v As Integer = 0 To _nVrstic - 1
            For s As Integer = 0 To _nStolpcev - 1
                If _nZapis >= _objPodatkiDT.Rows.Count Then Exit For
                Dim dr As DataRow = _objPodatkiDT.Rows(_nZapis)
                Dim x0 As Single = _Mera("levirob") + s * (_nSir + _Mera("vodoravnirazmak"))
                Dim y0 As Single = _Mera("zgornjirob") + v * (_nVis + _Mera("navpicnirazmak"))
                For Each p As DataRow In _objPoljaDT.Rows
                    Dim r As New RectangleF(x0 + dx + CSng(JeNul(p("levo"), 0)), y0 + dy + CSng(JeNul(p("vrh"), 0)), CSng(JeNul(p("sirina"), 0)), CSng(JeNul(p("visina"), 0)))
                    Dim _sTip As String = p("tip").ToString.ToUpper, _sVsebina As String = p("vsebina").ToString
                    If _sTip <> "TEKST" AndAlso dr.Table.Columns.Contains(_sVsebina) Then _sVsebina = dr(_sVsebina).ToString
                    If _sTip = "EAN" Or _sTip = "QR" Then
                        Dim img As Image = HiBrowsePrint._CrtnaKoda(_sVsebina, _sTip = "QR")
                        If img IsNot Nothing Then g.DrawImage(img, r) : img.Dispose()
                    Else
                        Dim a() As String = Split(p("font").ToString & ";;", ";")
                        Dim st As FontStyle = IIf(a(2).ToUpper.Contains("B"), FontStyle.Bold, 0) Or IIf(a(2).ToUpper.Contains("I"), FontStyle.Italic, 0) Or IIf(a(2).ToUpper.Contains("U"), FontStyle.Underline, 0)
                        Using f As New Font(IIf(a(0) = "", "Arial", a(0)).ToString, CSng(IIf(Val(a(1)) > 0, Val(a(1)), 8)), st)
                            HiBrowsePrint._Besedilo(g, Split(_sVsebina, vbCrLf), f, Color.Black, r.X, r.Y, 0, "L", k)
                        End Using
                    End If
                Next
                _nZapis += 1
            Next
        Next
        e.HasMorePages = _nZapis < _objPodatkiDT.Rows.Count
    End Sub
End Class
