''' <summary>
''' Translates interface text through the slovar table for the current _gsTipPrevoda type: _Prevedi
''' maps a source phrase to its translation, and _Prevedi_VSlo maps a translation back to its source
''' phrase. Both return the input unchanged when _gsTipPrevoda is empty, no row matches, the stored
''' value is empty, or an error occurs; errors are logged through HLovilecNapak._HisLog. Only
''' _Prevedi inserts a row for an unknown phrase.
''' </summary>
Module Prevodi
    Function _Prevedi(ByVal _sKaj As String) As String
        Dim _sVrni As String = ""
        Dim _HoceInserta As Boolean = False
        Try
            _sVrni = _sKaj
            If _gsTipPrevoda <> "" Then
                ' Ampersands are stripped before lookup, so "&File" is looked up as "File", while
                ' the fallback return keeps "&File".
                Dim _sSlo As String = Replace(_sKaj, "&", "")
                Dim objSlovarDT As New System.Data.DataTable
                Using objHDA As New HDABase("P", 120)
                    ' Single quotes are doubled so the text stays inside the SQL string literal.
                    objHDA._sSQL = "SELECT * FROM slovar WHERE slobeseda='" & Replace(_sSlo, "'", "''") & "' and tip='" & Replace(_gsTipPrevoda, "'", "''") & "'"
                    objHDA._FillDataTable(objSlovarDT)
                End Using
                If objSlovarDT.Rows.Count > 0 Then
                    ' A stored empty translation counts as untranslated and keeps the input.
                    If objSlovarDT.Rows(0).Item("prebeseda").ToString <> "" Then
                        _sVrni = objSlovarDT.Rows(0).Item("prebeseda").ToString
                    End If
                Else
                    _HoceInserta = True
                End If
                objSlovarDT = Nothing
                ' The length limit is checked on _sKaj, ampersands included.
                If _HoceInserta And Len(_sKaj) <= 100 Then
                    Using objHDA As New HDABase("P", 120)
                        ' The row is inserted with an empty prebeseda, so later calls find it and
                        ' return the input until it is filled in.
                        objHDA._sSQL = "insert into slovar (slobeseda,tip, prebeseda) values('" & Replace(_sSlo, "'", "''") & "','" & Replace(_gsTipPrevoda, "'", "''") & "','')"
                        objHDA._ExecuteStoredProcedure()
                    End Using
                End If
            End If       'If _gsTipPrevoda <> "" Then
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, True)
        Finally
        End Try
        Return _sVrni
    End Function
    Function _Prevedi_VSlo(ByVal _sKaj As String) As String
        Dim _sVrni As String = ""
        Dim _HoceInserta As Boolean = False
        _sVrni = _sKaj
        Try
            If _gsTipPrevoda <> "" Then
                Dim _sSlo As String = Replace(_sKaj, "&", "")
                Using objHDA As New HDABase("P", 120)
                    objHDA._sSQL = "SELECT * FROM slovar WHERE prebeseda='" & Replace(_sSlo, "'", "''") & "' and tip='" & Replace(_gsTipPrevoda, "'", "''") & "'"
                    objHDA._FillDataReader()
                    ' Only the first matching row is read.
                    If objHDA._objDataReader.HasRows Then
                        objHDA._objDataReader.Read()
                        If objHDA._objDataReader.Item("SLObeseda").ToString <> "" Then
                            _sVrni = objHDA._objDataReader.Item("SLObeseda").ToString
                        End If
                    Else
                        _HoceInserta = True
                    End If
                End Using
            End If       'If _gsTipPrevoda <> "" Then
        Catch ex As Exception
            HLovilecNapak._HisLog(ex.ToString, True)
        Finally
        End Try
        Return _sVrni
    End Function
End Module
