Imports System.IO
Module ExportFileSQL_KNJ

    ''' <summary>
    ''' Doubles every apostrophe so the value can be embedded between single quotes in the SQL text
    ''' built below; for example, O'Neil becomes O''Neil. Every ad-hoc query in this module passes
    ''' its string values through here, except where _VrniSQLNiz is used.
    ''' </summary>
    Private Function _VarenSQLNiz(ByVal _sNiz As String) As String
        Return Replace(_sNiz, "'", "''")
    End Function

    ''' <summary>
    ''' Passes only the full path to the _spStoreBinaryFiles procedure. The customer, article and
    ''' number keys are sent as empty strings, so reading the file and filling the row is left to
    ''' the procedure.
    ''' </summary>
    Public Sub _xShraniFilevBazoSP(ByVal _sFullFileName As String)
        Using _objHDABase = New HDABase("P", 120)
            _objHDABase._sSQL = "_spStoreBinaryFiles"
            _objHDABase._InitializeCommand()
            _objHDABase._AddParameter("@FILE_PATH", "VARCHAR", 100, _sFullFileName)
            _objHDABase._AddParameter("@sStranka", "NVARCHAR", 8, "")
            _objHDABase._AddParameter("@sSifraBlaga", "nVARCHAR", 30, "")
            _objHDABase._AddParameter("@sStevilka", "nVARCHAR", 13, "")
            _objHDABase._ExecuteStoredProcedurePARM()
        End Using
        Return
    End Sub



    ''' <summary>
    ''' Stores one file in Datoteke_Binary under the key file name, number, article code, customer
    ''' and project. A matching row is replaced only if the user agrees. With _bSamoLink the row
    ''' keeps just the path and size, and binary is null; otherwise the whole file content goes to
    ''' _spShraniBinaryFiles.
    ''' </summary>
    Public Sub _SaveDocumentToSQLServer(ByVal _sFullFileName As String, Optional ByVal _sStranka As String = "", Optional ByVal _sSifrablaga As String = "", Optional ByVal _sStevilkaPar As String = "", Optional ByVal _sOpomba As String = "", Optional ByVal _sProjekt As String = "", Optional ByVal _bSamoLink As Boolean = False)

        Dim infofil As System.IO.FileInfo
        Dim fs As System.IO.FileStream = Nothing
        Dim _MsgDatotekaObstaja As Windows.Forms.DialogResult

        ' The stream is opened before the Try, so a missing or locked file throws straight to the
        ' caller and the Finally never runs.
        fs = New System.IO.FileStream(_sFullFileName,
        System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
        Try
        ' Sizes the buffer to the file length; a 10-byte file gives indexes 0 to 9, and an empty
        ' file gives an empty array.
        Dim binarne(fs.Length - 1) As Byte
        fs.Read(binarne, 0, Convert.ToInt32(fs.Length))
        infofil = New System.IO.FileInfo(_sFullFileName)
        ' Defaults to Yes so that, when no matching row exists, the flow falls through to the
        ' delete and insert without asking.
        _MsgDatotekaObstaja = Windows.Forms.DialogResult.Yes
        Using _objHDABase = New HDABase("P", 120)
            ' Compares the upper-cased stored name with the upper-cased file name, so names that
            ' differ only by case count as the same file. The other four keys must match exactly.
            _objHDABase._sSQL = "select * from Datoteke_Binary where upper([file])='" & _VarenSQLNiz(infofil.Name.ToUpper) & "' AND STEVILKA='" & _VarenSQLNiz(_sStevilkaPar) & "' AND SIFRABLAGA='" & _VarenSQLNiz(_sSifrablaga) & "' AND STRANKA='" & _VarenSQLNiz(_sStranka) & "' AND PROJEKT='" & _VarenSQLNiz(_sProjekt) & "'"
            Call _objHDABase._FillDataReader()
            If _objHDABase._objDataReader.HasRows Then
                _MsgDatotekaObstaja = _MojMsg(_Prevedi("Datoteka že obstaja v bazi! Ali pobrišem obstoječo datoteko?"), "Opozorilo!", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2, "", "")
            End If
        End Using

        ' Only an explicit No from the duplicate prompt cancels; the user is told the file will
        ' not be saved, and the method leaves before anything is written.
        If _MsgDatotekaObstaja = Windows.Forms.DialogResult.No Then
            Call _MojMsg(_Prevedi("Datoteka ne bo shranjena v bazo!"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
            fs.Close()
            Exit Sub
        Else

            Using _objHDABase = New HDABase("P", 120)
                ' Runs whenever the save was not cancelled, even when the lookup found nothing.
                ' This leaves at most the new row for this key, because any older match is removed
                ' first.
                _objHDABase._sSQL = "DELETE  from Datoteke_Binary where upper([file])='" & _VarenSQLNiz(infofil.Name.ToUpper) & "' AND STEVILKA='" & _VarenSQLNiz(_sStevilkaPar) & "' AND SIFRABLAGA='" & _VarenSQLNiz(_sSifrablaga) & "' AND STRANKA='" & _VarenSQLNiz(_sStranka) & "' AND PROJEKT='" & _VarenSQLNiz(_sProjekt) & "'"
                Call _objHDABase._ExecuteStoredProcedure()
            End Using
        End If
        ' Normalises a Nothing number to an empty string before it is written into the new row.
        If _sStevilkaPar Is Nothing Then _sStevilkaPar = ""
        If _bSamoLink = True Then
            Using _objHDABase = New HDABase("P", 120)
                With _objHDABase
                    ' Link-only insert: size is the file length in bytes, binary is null and
                    ' created takes the server's current time. This means the content must later
                    ' be read from the stored path.
                    ._sSQL = "INSERT INTO Datoteke_Binary ([FILE],[path],ext,size,[binary],created, stranka, sifrablaga,stevilka, opomba, projekt) " &
             "  values('" & _VrniSQLNiz(infofil.Name) & "','" & _VrniSQLNiz(_sFullFileName) & "','" & _VarenSQLNiz(infofil.Extension) & "', " & fs.Length & " ,null, getdate(),'" &
              _VarenSQLNiz(_sStranka) & "','" & _VarenSQLNiz(_sSifrablaga) & "','" & _VarenSQLNiz(_sStevilkaPar) & "','" & _VarenSQLNiz(_sOpomba) & "','" & _VarenSQLNiz(_sProjekt) & "') "
                    Call ._ExecuteStoredProcedure()
                End With

            End Using
        Else
            Using _objHDABase = New HDABase("P", 120)
                With _objHDABase
                    ._sSQL = "_spShraniBinaryFiles"
                    ._InitializeCommand()
                    ._AddParameter("@FILE_NAME", "VARCHAR", 100, _VrniSQLNiz(infofil.Name))
                    ._AddParameter("@FILE_EXT", "VARCHAR", 5, infofil.Extension)
                    ._AddParameter("@FILE_PATH", "VARCHAR", 200, _VrniSQLNiz(_sFullFileName))
                    ' The full byte array goes as a VARBINARY parameter. Its length is passed
                    ' separately as a BIGINT taken from the stream.
                    ._AddParameter("@FILE_DATA", "VARBINARY", 1999999999, binarne)
                    ._AddParameter("@FILE_LENGTH", "BIGINT", 0, fs.Length)
                    ._AddParameter("@sStranka", "NVARCHAR", 8, _sStranka)
                    ._AddParameter("@sSifraBlaga", "NVARCHAR", 40, _sSifrablaga)
                    ._AddParameter("@sStevilka", "NVARCHAR", 13, _sStevilkaPar)
                    ._AddParameter("@SOPOMBA", "NVARCHAR", 256, _sOpomba)
                    ._AddParameter("@SProjekt", "NVARCHAR", 256, _sProjekt)
                    ._ExecuteStoredProcedurePARM()
                End With
            End Using
        End If
        Finally
            ' Runs on every exit path, including the cancel branch that has already closed the
            ' stream.
            fs.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Shows a data-entry form for Datoteke_Binary and keeps it open in a loop so several files can
    ''' be saved in a row. Each confirmed entry is stored through _SaveDocumentToSQLServer. When the
    ''' form is left with Briši, the matching row is deleted after confirmation.
    ''' </summary>
    Public Sub _ShraniDatotekoNaServer(ByVal _sImePolja As String, ByVal _sVrednostPolja As String)
        Dim _Prva As Splosna = New Splosna
        ' Captures the working directory so the Finally block can put it back after the dialog has
        ' run.
        Dim _sCurDir As String = CurDir()
        Try
            With _Prva
                .Text = "Shrani datoteko na server"
                Call _Nalozi_HiText("P_HiText", "Datoteke_Binary", _Prva, False, Nothing, ._objPanelZgornji, Nothing)
                Call _Nalozi_Command("P_Button", "Datoteke_Binary", _Prva, Nothing, ._objPanelSpodnji)
                .Height = 250
                .Width = 700
                Call ._Preusmeritve()
                Dim _bpath As Boolean
                Dim _sPath As String
                Dim _sStranka As String
                Dim _sSifraBlaga As String
                Dim _sStevilka As String
                Dim _sOpomba As String
                Dim _sProjekt As String
                ' Each pass clears the fields and shows the form again. A Tag of Naprej saves and
                ' repeats; any other Tag ends the loop, and the Tag is then checked for Briši.
                Do
                    Call _Pocisti_Hitext(_Prva)
                    ' Re-applies the caller's preset field after every clear, so the same value is
                    ' offered for each file in the session.
                    If _sImePolja <> "" Then Call _VAR(_sImePolja, _Prva, _sVrednostPolja)
                    .ShowDialog()
                    If .Tag = ("Naprej") Then
                        ' SAMOLINK selects link-only storage in _SaveDocumentToSQLServer.
                        _bpath = CType(_VAR("SAMOLINK", _Prva), Boolean)
                        _sPath = _VAR("path", _Prva)
                        _sStranka = _VAR("stranka", _Prva)
                        _sSifraBlaga = _VAR("sifrablaga", _Prva)
                        _sStevilka = _VAR("STEVILKA", _Prva)
                        _sOpomba = _VAR("opomba", _Prva)
                        _sProjekt = _VAR("PROJEKT", _Prva)
                        Call _SaveDocumentToSQLServer(_sPath, _sStranka, _sSifraBlaga, _sStevilka, _sOpomba, _sProjekt, _bpath)
                        ' When an article code was entered, the matching BLAGO row gets JESLIKA
                        ' set to 1. This happens whether the save went ahead or was cancelled in
                        ' the duplicate prompt.
                        If _VAR("sifrablaga", _Prva) <> "" Then
                            Using _objHDABase = New HDABase("P", 120)
                                With _objHDABase
                                    ._sSQL = "UPDATE BLAGO SET JESLIKA=1 WHERE  SIFRABLAGA='" & _VarenSQLNiz(_VAR("sifrablaga", _Prva)) & "'"
                                    ._ExecuteStoredProcedure()
                                End With
                            End Using
                        End If

                    Else
                        Exit Do
                    End If
                Loop


                ' The delete path matches on the stored path rather than the file name, together
                ' with the same four keys used when saving.
                If .Tag = "Briši" Then
                    Dim _MsgDatotekaObstaja As Windows.Forms.DialogResult
                    ' Defaults to No, so without a matching row the delete is skipped and only the
                    ' information message appears.
                    _MsgDatotekaObstaja = Windows.Forms.DialogResult.No
                    Using _objHDABase = New HDABase("P", 120)
                        With _objHDABase

                            ._sSQL = "select * from Datoteke_Binary where upper([path])='" & _VarenSQLNiz(_VAR("path", _Prva)) _
                                & "' AND STEVILKA='" & _VarenSQLNiz(_VAR("STEVILKA", _Prva)) & "' AND SIFRABLAGA='" & _VarenSQLNiz(_VAR("sifrablaga", _Prva)) & "' AND STRANKA='" & _VarenSQLNiz(_VAR("stranka", _Prva)) & "' AND PROJEKT='" & _VarenSQLNiz(_VAR("PROJEKT", _Prva)) & "'"
                            Call ._FillDataReader()
                            _MsgDatotekaObstaja = Windows.Forms.DialogResult.No
                            If ._objDataReader.HasRows Then
                                _MsgDatotekaObstaja = _MojMsg(_Prevedi("Datoteka že obstaja v bazi! Ali pobrišem obstoječo datoteko?"), "Opozorilo!", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2, "", "")
                            End If
                        End With
                    End Using

                    If _MsgDatotekaObstaja = Windows.Forms.DialogResult.No Then
                        Call _MojMsg(_Prevedi("Datoteka ne bo shranjena v bazo!"), "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
                        Exit Sub
                    Else
                        Using _objHDABase = New HDABase("P", 120)
                            _objHDABase._sSQL = "DELETE  from Datoteke_Binary where upper([path])='" & _VarenSQLNiz(_VAR("path", _Prva)) _
                                & "' AND STEVILKA='" & _VarenSQLNiz(_VAR("STEVILKA", _Prva)) & "' AND SIFRABLAGA='" & _VarenSQLNiz(_VAR("sifrablaga", _Prva)) & "' AND STRANKA='" & _VarenSQLNiz(_VAR("stranka", _Prva)) & "' AND PROJEKT='" & _VarenSQLNiz(_VAR("PROJEKT", _Prva)) & "'"
                            Call _objHDABase._ExecuteStoredProcedure()
                        End Using
                    End If
                End If

            End With
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller gets no sign that the save or
            ' delete failed.
            Call _HisLog(ex.Message & " / " & ex.ToString, False)
        Finally
            ' Restores the saved directory and releases the form whether the method ended
            ' normally, through Exit Sub or through an exception.
            Environment.CurrentDirectory = _sCurDir
            _Prva.Dispose()
            _Prva.Close()
            _Prva = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Writes the file content straight into the INSERT text as a hexadecimal binary literal
    ''' instead of passing it as a parameter. No duplicate check is done, and size is always written
    ''' as 1.
    ''' </summary>
    Public Sub _xShraniFileXSQLServer(ByVal _sFullFileName As String, Optional ByVal _sStranka As String = "", Optional ByVal _sSifrablaga As String = "", Optional ByVal _sStevilka As String = "")
        Dim fininfo As New System.IO.FileInfo(_sFullFileName)

        ' BitConverter gives dash-separated hex pairs; removing the dashes and adding 0x makes a
        ' literal, so bytes 4A 0F become 0x4A0F. This value is placed in the SQL without quotes.
        Dim reader = "0x" & BitConverter.ToString(File.ReadAllBytes(_sFullFileName)).Replace("-", "")
        Dim _objHDABase = New HDABase("P", 120)
        With _objHDABase
            Try
                ._sSQL = "INSERT INTO Datoteke_Binary ([file],[path],[ext],[size],[binary],[stranka],sifrablaga,stevilka) values('" & _VarenSQLNiz(fininfo.Name) & "','" & _VarenSQLNiz(_sFullFileName) & "', '" & _VarenSQLNiz(fininfo.Extension) & " ' ,1," & reader & " ,'" & _VarenSQLNiz(_sStranka) & "','" & _VarenSQLNiz(_sSifrablaga) & "', '" & _VarenSQLNiz(_sStevilka) & "')"
                ._ExecuteStoredProcedure()
            Finally
                ' The object is disposed in Finally so the connection is released even when the
                ' insert throws.
                If _objHDABase IsNot Nothing Then
                    _objHDABase.Dispose()
                End If
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Returns a local path to the file, starting a process on it when _bPrikazi is set. An
    ''' existing file at _sPotFullFileName wins, then one at _sFileName. Otherwise the content is
    ''' fetched from Datoteke_Binary and written to _sFileName, and Nothing is returned if no row is
    ''' found.
    ''' </summary>
    Public Function _PreberiFileIzSQLServer(ByVal _sFileName As String, ByVal _sPotFullFileName As String, Optional ByVal _bPrikazi As Boolean = True, Optional samoime As String = "") As String
        Dim jefile As SByte()
        Dim Output As java.io.OutputStream


        If My.Computer.FileSystem.FileExists(_sPotFullFileName) Then
            If _bPrikazi Then
                With New Process
                    .StartInfo.FileName = _sPotFullFileName
                    .Start()
                    .Dispose()
                End With
            End If
            Return _sPotFullFileName
        ElseIf My.Computer.FileSystem.FileExists(_sFileName) Then
            If _bPrikazi Then
                With New Process
                    .StartInfo.FileName = _sFileName
                    .Start()
                    .Dispose()
                End With
            End If
            Return _sFileName
        Else

            Using _objHDABase = New HDABase("P", 120)
                With _objHDABase
                    ' The first lookup uses the exact stored path. If that fails, a second lookup
                    ' uses samoime against the file column.
                    ._sSQL = "select binary from Datoteke_Binary where [path]='" & _VarenSQLNiz(_sPotFullFileName) & "'"
                    Call ._FillDataReader()
                    If ._objDataReader.HasRows = True Then
                        ._objDataReader.Read()
                        ' The column value is cast to SByte() because the java.io stream used
                        ' below writes signed byte arrays. Only the first returned row is used.
                        jefile = CType(._objDataReader(0), SByte())
                        ' The output is always written to _sFileName, whichever lookup found the
                        ' row, and that same path is returned at the end.
                        Output = New java.io.FileOutputStream(_sFileName)
                        Try
                            Output.write(jefile)
                        Finally
                            Output.close()
                        End Try
                    Else
                        ' The reader is closed before the same object runs the fallback query.
                        ._objDataReader.Close()
                        ._sSQL = "select binary from Datoteke_Binary where [file]='" & _VarenSQLNiz(samoime) & "'"
                        Call ._FillDataReader()
                        If ._objDataReader.HasRows = True Then
                            ._objDataReader.Read()
                            jefile = CType(._objDataReader(0), SByte())
                            Output = New java.io.FileOutputStream(_sFileName)
                            Try
                                Output.write(jefile)
                            Finally
                                Output.close()
                            End Try
                        Else
                            ' Neither lookup returned a row, so the user is told the picture is no
                            ' longer in the database and Nothing is returned without starting a
                            ' process.
                            Call _MojMsg("Slike ni več v bazi! " & _sPotFullFileName, "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1, "", "")
                            Return Nothing
                        End If
                    End If

                End With

            End Using
            ' Reached only after a successful write, so the started process always points at the
            ' freshly written file.
            If _bPrikazi Then
                With New Process
                    .StartInfo.FileName = _sFileName
                    .Start()
                    .Dispose()
                End With
            End If

            Return _sFileName
        End If
    End Function
End Module
