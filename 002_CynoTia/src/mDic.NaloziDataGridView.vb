' Builds the SQL select list and the column layout for a DataGridView from rows of a dictionary
' table. _VrniSqlSelectFormatDataGrid reads the rows of one tip, ordered by ZapSt, and turns each
' row into a _cDBGStolpecALL descriptor plus one select item. _NaloziDataGridView takes those
' descriptors, or ones the caller supplies, binds the given DataTable and styles the grid columns
' with them. _VrniSQLNiz escapes text for a SQL string literal, and _JePoljeDT checks whether a
' DataTable has a column.
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Partial Module mDic

    ''' <summary>Vrne SQL select polje, ki je potrebena da napolnimo DataGridView s podatki</summary>
    ''' <param name="_sTip">Tip v dictionary_tabele</param>
    ''' <param name="_sDicTabela">Tabela po kateri berem dictionary_tabela</param>
    Public Function _VrniSqlSelectFormatDataGrid(ByVal _sTip As String, _
                                                 ByVal _sDicTabela As String, _
                                                 Optional ByRef _aDGV As System.Collections.ArrayList = Nothing) As String

        ' The dictionary rows land here; the Finally block clears and disposes the table on both
        ' the success and the error path.
        Dim objDT As New DataTable
        Dim sDGWSelect As String
        Dim sSabSelAS As String
        Dim sSabSelH As String
        Dim sSabSelNF As String
        Dim sSabSelF As String
        Dim MyRow As DataRow
        ' Defaults to 2 decimals; the global STDECZDDVHB replaces it only when that setting is
        ' greater than 2.
        Dim nDecimalka = 2

        Try

            Using objHDA As HDABase = New HDABase("D", 120)
                sDGWSelect = ""
                ' Only the tip value is escaped through _VrniSQLNiz; the table name is inserted as
                ' given. Ordering by ZapSt sets the column order for both the select list and
                ' _aDGV.
                objHDA._sSQL = "SELECT * FROM " & _sDicTabela & " WHERE tip='" & _VrniSQLNiz(_sTip) & "' ORDER BY ZapSt"
                objHDA._FillDataTable(objDT)
            End Using


            ''Če je decimalk več od 2 nastavimo izpis
            If _VARGLOB("STDECZDDVHB", "N", Nothing, False) > 2 Then nDecimalka = _VARGLOB("STDECZDDVHB", "N", Nothing, False)


            ' With no rows the result is an empty string and _aDGV is left unchanged.
            If objDT.Rows.Count > 0 Then
                For Each MyRow In objDT.Rows

                    Dim r As DataRow = MyRow
                    Dim b As New _cDBGStolpecALL
                    b._sDataField = r.Item("datafield")
                    b._nPoravnava = r.Item("alignment")
                    b._nSirina = r.Item("width")
                    b._sImeStolpca = r.Item("opis")

                    ' These four price fields ignore the stored numberformat and get a format with
                    ' nDecimalka decimals, but only when that setting is above 2.
                    If (r.Item("datafield").ToString.ToUpper = "PRODCENAZDDV" Or _
                        r.Item("datafield").ToString.ToUpper = "PRODCENADDV" Or _
                        r.Item("datafield").ToString.ToUpper = "ZPRODCENADDV" Or _
                        r.Item("datafield").ToString.ToUpper = "CENIK1ZDDV") And _
                       nDecimalka > 2 Then
                        b._sNumberFormat = "###,##0." & _Right("000000", nDecimalka)
                    Else
                        b._sNumberFormat = r.Item("numberformat").ToString

                    End If


                    If r.Item("formula").ToString <> String.Empty Then
                        b._sFormulaDataField = r.Item("formula").ToString
                    Else
                        b._sFormulaDataField = ""
                    End If

                    b._sGlobnast = r.Item("globnast").ToString

                    ' NASTDOLZINA names a numeric global setting that supplies the maximum length.
                    ' Without it, MAXDOLZINA is used when JeNul gives a nonzero value, else 0.
                    If r.Item("NASTDOLZINA").ToString <> "" Then
                        b._nMaxDolzina = _VARGLOB(r.Item("NASTDOLZINA").ToString, "N", Nothing, False)
                    Else
                        If JeNul(r.Item("MAXDOLZINA"), 0) <> 0 Then
                            b._nMaxDolzina = r.Item("MAXDOLZINA")
                        Else
                            b._nMaxDolzina = 0
                        End If
                    End If

                    ' Descriptors are collected only when the caller passed a list, in the same
                    ' order as the select items.
                    If Not (_aDGV Is Nothing) Then
                        _aDGV.Add(b)
                    End If

                    ' A formula column becomes "(formula) AS [DataField]", so the result column
                    ' still carries the datafield name. For example, formula a*b with datafield
                    ' Znesek gives "(a*b) AS [Znesek]". A plain column is selected by its
                    ' datafield alone.
                    If r.Item("formula").ToString <> String.Empty Then
                        sSabSelF = "(" & r.Item("formula") & ")"
                        sSabSelAS = " AS [" & r.Item("DataField") & "]"
                    Else
                        sSabSelF = r.Item("DataField")
                        sSabSelAS = String.Empty
                    End If

                    If r.Item("Numberformat").ToString <> String.Empty Then
                        sSabSelH = ""
                        sSabSelNF = ""

                    Else
                        sSabSelH = String.Empty
                        sSabSelNF = String.Empty
                    End If
                    r = Nothing

                    ' Each item is appended with a trailing ", ".
                    sDGWSelect = sDGWSelect & sSabSelH & sSabSelF & sSabSelNF & sSabSelAS & ", "
                Next
                ' Dropping the last two characters removes the final separator. This is only
                ' reached when at least one row was appended, e.g. "SIFRA, (a*b) AS [Znesek]".
                sDGWSelect = sDGWSelect.Remove(sDGWSelect.Length - 2, 2)
            Else

                sDGWSelect = String.Empty
            End If


        Catch ex As Exception
            ' On any error the message is shown and an empty select is returned.
            _MojMsg(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            sDGWSelect = String.Empty
        Finally
            objDT.Clear()
            objDT.Dispose()
            objDT = Nothing
        End Try

        Return sDGWSelect

    End Function

    ''' <summary>Napolno datagridview s podatki iz dictionary_tabele ter dodeli DataTable</summary>
    ''' <param name="_sTip">Tip v dictionary tabeli, po katerem napolnjuje</param>
    ''' <param name="_sDicTabela">Tabela iz katere novi DataGridView</param>
    ''' <param name="_objdDGW">DataGridView ki ga želimo napolniti s podatki</param>
    ''' <param name="_objDT">Vrne DataTabelo, polnjeno s podatki</param>
    ''' <param name="_aDGVC">Vznikaja stolpcev v arraylist</param>
    ''' <param name="_sSQLPolja">Če je podan vnese te SQL stolpce</param>
    Public Sub _NaloziDataGridView(ByVal _sTip As String, _
                                   ByVal _sDicTabela As String, _
                                   ByRef _objdDGW As DataGridView, _
                                   Optional ByVal _objDT As DataTable = Nothing, _
                                   Optional ByVal _objBindingSource As BindingSource = Nothing, _
                                   Optional ByRef _aDGVC As System.Collections.ArrayList = Nothing, _
                                   Optional _sSQLPolja As String = "")

        Dim i As Integer
        Dim sDGWSelect As String

        Dim nDinamicnaSirinaIzpis As Double = 0.0

        Dim nDinamicnaSirinaLO As Double = 0.0

        Dim aDGVC As New Collections.ArrayList

        Dim nDecimalka As Integer

        Dim sDecimalkaNF As String = ""

        Dim bGlobNast As Boolean
        Dim bVrednostGlobNast As Boolean = False

        ' Zero from IZSTDECCENA is treated as 2 decimals; this value only matters for formats
        ' ending in ";C".
        nDecimalka = _VARGLOB("IZSTDECCENA", "N", Nothing, False)
        If nDecimalka = 0 Then nDecimalka = 2

        ' When SQL fields are passed in, no dictionary lookup happens and the caller's _aDGVC list
        ' drives the column styling, so it must describe the grid's columns.
        If _sSQLPolja <> "" Then
            sDGWSelect = _sSQLPolja
            aDGVC = _aDGVC
        Else
            sDGWSelect = _VrniSqlSelectFormatDataGrid(_sTip, _sDicTabela, aDGVC)
            ' Otherwise the freshly built descriptor list is handed back through the ByRef
            ' parameter.
            _aDGVC = aDGVC
        End If


        ' When no DataTable is given, the grid keeps its current data source. When a BindingSource
        ' is given, the grid binds through it.
        If Not (_objDT Is Nothing) Then
            If Not IsNothing(_objBindingSource) Then
                _objBindingSource.DataSource = _objDT
                _objdDGW.DataSource = _objBindingSource
            Else
                _objdDGW.DataSource = _objDT

            End If

        End If


        ' Every column starts hidden; only described columns with a nonzero width and no
        ' switched-off global setting are shown again below.
        For i = 0 To _objdDGW.Columns.Count - 1
            _objdDGW.Columns(i).Visible = False
        Next


        With _objdDGW
            If .Columns.Count > 0 Then
                ' The index i addresses both aDGVC and .Columns, so the RTB replacement and the
                ' SortMode line expect grid columns in descriptor order.
                For i = 0 To aDGVC.Count - 1

                    Dim objRTBColumn As RTBDataGridViewcolumn
                    ' With global RTB_DGV_STOLPEC on, the OPIS column (except for table OBRINT) is
                    ' swapped for an RTBDataGridViewcolumn at the same position. Copying
                    ' ValueType, SortMode and DataPropertyName keeps it bound to the same data.
                    If _VARGLOB("RTB_DGV_STOLPEC", "L", Nothing, False) Then

                        If aDGVC.Item(i)._sDataField.ToString.ToUpper = "OPIS" And _sDicTabela <> "OBRINT" Then


                            objRTBColumn = New RTBDataGridViewcolumn

                            objRTBColumn.Name = "OPIS"
                            objRTBColumn.Visible = False

                            objRTBColumn.ValueType = .Columns.Item(i).ValueType
                            objRTBColumn.SortMode = .Columns.Item(i).SortMode
                            objRTBColumn.DataPropertyName = .Columns.Item(i).DataPropertyName


                            .Columns.RemoveAt(i)
                            .Columns.Insert(i, objRTBColumn)
                        End If
                    End If


                    .Columns.Item(aDGVC.Item(i)._sDataField).HeaderText = aDGVC.Item(i)._simestolpca
                    ' Width is scaled by _gnVelikostFonta, e.g. 10 × 8 = 80 pixels; a width of 0
                    ' leaves the column hidden.
                    .Columns.Item(aDGVC.Item(i)._sDataField).Width = aDGVC.Item(i)._nSirina * _gnVelikostFonta

                    If aDGVC.Item(i)._nSirina <> 0 Then
                        .Columns.Item(aDGVC.Item(i)._sDataField).Visible = True
                    End If

                    ' globnast names a logical global setting. When that setting is false, the
                    ' column stays hidden even with a nonzero width.
                    If aDGVC.Item(i)._sglobnast.ToString <> "" Then
                        bGlobNast = True
                        bVrednostGlobNast = _VARGLOB(aDGVC.Item(i)._sglobnast.ToString, "L", Nothing, False)
                    Else
                        bGlobNast = False
                    End If

                    If bGlobNast And bVrednostGlobNast = False Then
                        .Columns.Item(aDGVC.Item(i)._sDataField).Visible = False
                    End If

                    ''Končam končna širina
                    nDinamicnaSirinaIzpis += aDGVC.Item(i)._nSirina

                    ''Dodam FillWeight
                    nDinamicnaSirinaLO += _objdDGW.Columns.Item(aDGVC.Item(i)._sDataField).FillWeight

                    ' Alignment code 1 right-aligns both the cells and the header; any other value
                    ' only left-aligns the header.
                    If aDGVC.Item(i)._nPoravnava = 1 Then
                        .Columns.Item(aDGVC.Item(i)._sDataField).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        .Columns.Item(aDGVC.Item(i)._sDataField).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    Else
                        .Columns.Item(aDGVC.Item(i)._sDataField).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    End If

                    If Not (aDGVC.Item(i)._sNumberformat = String.Empty) Then

                        Dim sNumberFormat As String
                        ''Preveri če je podan drugi del formata za ;
                        If UBound(Split(aDGVC.Item(i)._snumberformat.ToString, ";")) > 0 Then
                            sNumberFormat = Split(aDGVC.Item(i)._snumberformat.ToString, ";")(1)
                        Else
                            sNumberFormat = ""
                        End If

                        If sNumberFormat = "" Then
                            .Columns.Item(aDGVC.Item(i)._sDataField).DefaultCellStyle.Format = aDGVC.Item(i)._snumberformat
                        Else
                            If sNumberFormat = "C" And nDecimalka > 4 Then
                                .Columns.Item(aDGVC.Item(i)._sDataField).DefaultCellStyle.Format = "###,##0." & Right("0000000000", nDecimalka)
                            Else
                                .Columns.Item(aDGVC.Item(i)._sDataField).DefaultCellStyle.Format = Split(aDGVC.Item(i)._snumberformat.ToString, ";")(0)
                            End If
                        End If
                    End If

                    ' Programmatic sort mode stops the grid from sorting on header clicks by
                    ' itself; it is set by position i.
                    .Columns.Item(i).SortMode = DataGridViewColumnSortMode.Programmatic

                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Doubles single quotes and replaces '|' with "' + char(124) + '", which closes the literal,
    ''' concatenates the character and reopens it. For example, O'B|x becomes O''B' + char(124) +
    ''' 'x. An empty input stays empty, and on error an empty string is returned.
    ''' </summary>
    Public Function _VrniSQLNiz(ByRef _sNiz As String) As String

        Dim sNiz As String

        Try

            If _sNiz <> "" Then
                sNiz = Replace(_sNiz, "'", "''")
                sNiz = Replace(sNiz, "|", "' + char(124) + '")
            Else
                sNiz = ""
            End If

            _VrniSQLNiz = sNiz

        Catch ex As Exception
            _MojMsg(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, "", "")
            _VrniSQLNiz = ""
        End Try

    End Function

    ''' <summary>
    ''' A missing column makes Columns(name) return Nothing, so reading ColumnName throws and the
    ''' Catch returns False; a Nothing table also yields False.
    ''' </summary>
    Public Function _JePoljeDT(ByVal _sPolje As String, ByVal _objDT As DataTable) As Boolean

        Dim sNiz As String
        _JePoljeDT = True

        Try

            sNiz = _objDT.Columns(_sPolje).ColumnName.ToString

        Catch ex As Exception
            _JePoljeDT = False
        End Try

    End Function

End Module
