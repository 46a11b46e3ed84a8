Imports System.IO
Imports System.IO.Compression
Imports System.Text

''' <summary>
''' The upgrade from the cloud (Nadgradi._Nadgradi). It compares the tables of a dictionary
''' database in the cloud (_sDataBaseSQL1, through HDABase "O") with the local one (HDABase letter
''' _sOznakaBazeDica), copies the tables that differ, writes the program files stored in the cloud
''' table Aplikacije for _sTip_Baze and runs its SQL scripts. Every step is written to the log.
''' </summary>
Public Class NadgradiPrimerjava

    Public _sTip_Baze As String = ""
    Public _sImeDica As String = ""
    Public _sOznakaBazeDica As String = ""
    Public _sDataSourceSQL1 As String = ""
    Public _sDataBaseSQL1 As String = ""
    Public _sDataSourceSQL2 As String = ""
    Public _sDataBaseSQL2 As String = ""
    Public _sUniqueName As String = ""
    Public _nStPopravkovAuto As Integer
    Public _nStPopravkovAutoExec As Integer

    Private _aTabele1 As New List(Of String)
    Private _aTabele2 As New List(Of String)
    Private _aRazlike As New List(Of String)

    Private Function _Baza(ByVal _bOblak As Boolean) As HDABase
        If _bOblak Then Return New HDABase("O", _sDataBaseSQL1, 120)
        Return New HDABase(_sOznakaBazeDica, 120)
    End Function

    Private Sub _Log(ByVal _sTekst As String)
        _objTBLogFile2.AppendText(_sTekst & vbNewLine)
        Application.DoEvents()
    End Sub

    ''' <summary>Reads the table names of both databases.</summary>
    Public Sub _NaloziPodatke()
        _aRazlike.Clear()
        _nStPopravkovAuto = 0
        _nStPopravkovAutoExec = 0
        For Each _bOblak As Boolean In {True, False}
            Dim _dt As New DataTable
            Using _hda As HDABase = _Baza(_bOblak)
                _hda._sSQL = "SELECT name FROM sys.tables ORDER BY name"
                _hda._FillDataTable(_dt)
            End Using
            Dim _aTabele As List(Of String) = IIf(_bOblak, _aTabele1, _aTabele2)
            _aTabele.Clear()
            For Each _dr As DataRow In _dt.Rows
                _aTabele.Add(_dr(0).ToString.ToUpper)
            Next
        Next
        _Log(_sImeDica & ": " & _sDataSourceSQL1 & "/" & _sDataBaseSQL1 & " " & _aTabele1.Count & " tabel, " & _sDataSourceSQL2 & "/" & _sDataBaseSQL2 & " " & _aTabele2.Count & " tabel")
    End Sub

    ''' <summary>
    ''' Compares every cloud table with the local one by row count and checksum of all rows; a
    ''' table missing locally or different is to be corrected. _nStPopravkovAuto counts them.
    ''' </summary>
    Public Sub _objBtnPrimerjava1CHKHASHBYTES_Click()
        For Each _sTabela As String In _aTabele1
            If Not _aTabele2.Contains(_sTabela) OrElse _VrniKontrolo(True, _sTabela) <> _VrniKontrolo(False, _sTabela) Then
                _aRazlike.Add(_sTabela)
                _Log("RAZLIKA: " & _sTabela)
            End If
        Next
        _nStPopravkovAuto = _aRazlike.Count
    End Sub

    Private Function _VrniKontrolo(ByVal _bOblak As Boolean, ByVal _sTabela As String) As String
        Dim _dt As New DataTable
        Using _hda As HDABase = _Baza(_bOblak)
            _hda._sSQL = "SELECT COUNT(*), CHECKSUM_AGG(BINARY_CHECKSUM(*)) FROM [" & _sTabela & "]"
            _hda._FillDataTable(_dt)
        End Using
        Return _dt.Rows(0)(0).ToString & "/" & _dt.Rows(0)(1).ToString
    End Function

    ''' <summary>
    ''' Replaces the rows of every differing local table with the cloud rows. A table the local
    ''' database lacks is only logged. _nStPopravkovAutoExec counts the tables copied.
    ''' </summary>
    Public Sub _objbtnCopy1_Click()
        For Each _sTabela As String In _aRazlike
            Try
                If Not _aTabele2.Contains(_sTabela) Then
                    _Log("NI TABELE: " & _sTabela)
                    Continue For
                End If
                Dim _dt As New DataTable
                Using _hda As HDABase = _Baza(True)
                    _hda._sSQL = "SELECT * FROM [" & _sTabela & "]"
                    _hda._FillDataTable(_dt)
                End Using
                Dim _aStolpci As New List(Of String)
                Dim _aParametri As New List(Of String)
                For Each _dc As DataColumn In _dt.Columns
                    _aStolpci.Add("[" & _dc.ColumnName & "]")
                    _aParametri.Add("@p" & _dc.Ordinal)
                Next
                Using _hda As HDABase = _Baza(False)
                    _hda._sSQL = "DELETE FROM [" & _sTabela & "]"
                    _hda._ExecuteStoredProcedure()
                    _hda._sSQL = "INSERT INTO [" & _sTabela & "] (" & String.Join(",", _aStolpci) & ") VALUES (" & String.Join(",", _aParametri) & ")"
                    For Each _dr As DataRow In _dt.Rows
                        _hda._InitializeCommand()
                        _hda._cobjComm.CommandType = CommandType.Text
                        _hda._cobjComm.Parameters.Clear()
                        For Each _dc As DataColumn In _dt.Columns
                            _hda._cobjComm.Parameters.AddWithValue("@p" & _dc.Ordinal, _dr(_dc))
                        Next
                        _hda._OpenConnection()
                        _hda._cobjComm.ExecuteNonQuery()
                    Next
                End Using
                _nStPopravkovAutoExec += 1
                _Log("PRENESENO: " & _sTabela & " (" & _dt.Rows.Count & ")")
            Catch ex As Exception
                _Log("NAPAKA: " & _sTabela & ": " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>The cloud files (Aplikacije) of _sTip_Baze whose name fits _sVzorec (LIKE).</summary>
    Private Function _VrniDatoteke(ByVal _sVzorec As String) As DataTable
        Dim _dt As New DataTable
        Using _hda As New HDABase("O", "EXCHANGE", 120)
            _hda._sSQL = "SELECT ImeDatoteke, Binarno, Datum_Nalaganja FROM Aplikacije WHERE TipBaze=@TipBaze AND ImeDatoteke LIKE @Vzorec ORDER BY ImeDatoteke"
            _hda._InitializeCommand()
            _hda._AddParameter("@TipBaze", "NVARCHAR", 50, _sTip_Baze)
            _hda._AddParameter("@Vzorec", "NVARCHAR", 255, _sVzorec)
            _hda._FillDataTableParm(_dt)
        End Using
        Return _dt
    End Function

    ''' <summary>
    ''' Writes one file into the program folder. A program file already there is kept as
    ''' name_OLD.EXE / name_OLD.DLL.
    ''' </summary>
    Private Sub _ZapisiDatoteko(ByVal _sIme As String, ByVal _aVsebina As Byte(), ByVal _dDatum As Object)
        Dim _sPot As String = Path.Combine(Application.StartupPath, Path.GetFileName(_sIme))
        Dim _sKoncnica As String = Path.GetExtension(_sPot).ToUpper
        If File.Exists(_sPot) And (_sKoncnica = ".EXE" Or _sKoncnica = ".DLL") Then
            Dim _sStara As String = Path.ChangeExtension(_sPot, Nothing) & "_OLD" & _sKoncnica
            If File.Exists(_sStara) Then File.Delete(_sStara)
            File.Move(_sPot, _sStara)
        End If
        File.WriteAllBytes(_sPot, _aVsebina)
        If Not IsDBNull(_dDatum) Then File.SetLastWriteTime(_sPot, _dDatum)
        _Log("DATOTEKA: " & Path.GetFileName(_sPot))
    End Sub

    ''' <summary>Writes every program file of _sTip_Baze from the cloud. Returns "OK" or the error.</summary>
    Public Function _Uskladi_EXE_iz_Oblaka() As String
        Try
            For Each _dr As DataRow In _VrniDatoteke("%").Rows
                If Not _dr("ImeDatoteke").ToString.ToUpper.EndsWith(".SQL") Then _ZapisiDatoteko(_dr("ImeDatoteke").ToString, _dr("Binarno"), _dr("Datum_Nalaganja"))
            Next
            Return "OK"
        Catch ex As Exception
            _Log("NAPAKA: " & ex.Message)
            Return "NAPAKA PRI PRENOSU DATOTEK: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' _sZIPPATH lists, one a line, the zip archives of _sTip_Baze in the cloud; every file in them
    ''' is written into the program folder. Returns "OK" or the error.
    ''' </summary>
    Public Function _Uskladi_EXE_iz_Oblaka_ZIP(ByVal _sZIPPATH As String) As String
        Try
            For Each _sZip As String In _sZIPPATH.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _dr As DataRow In _VrniDatoteke(Trim(_sZip)).Rows
                    Using _objArhiv As New ZipArchive(New MemoryStream(CType(_dr("Binarno"), Byte())))
                        For Each _objVnos As ZipArchiveEntry In _objArhiv.Entries
                            If _objVnos.Name = "" Then Continue For
                            Using _objTok As Stream = _objVnos.Open(), _objMS As New MemoryStream
                                _objTok.CopyTo(_objMS)
                                _ZapisiDatoteko(_objVnos.Name, _objMS.ToArray, _objVnos.LastWriteTime.DateTime)
                            End Using
                        Next
                    End Using
                Next
            Next
            Return "OK"
        Catch ex As Exception
            _Log("NAPAKA: " & ex.Message)
            Return "NAPAKA PRI PRENOSU ZIP: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Runs the SQL scripts (*.SQL) of _sTip_Baze from the cloud on the company database, batch by
    ''' batch between GO lines, in name order. Returns "OK" or the error.
    ''' </summary>
    Public Function _Pozeni_Samo_Skripte_iz_Oblaka() As String
        Try
            For Each _dr As DataRow In _VrniDatoteke("%.SQL").Rows
                Dim _sSkripta As String = Encoding.UTF8.GetString(_dr("Binarno"))
                For Each _sPaket As String In System.Text.RegularExpressions.Regex.Split(_sSkripta, "^\s*GO\s*$", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If Trim(_sPaket) = "" Then Continue For
                    Using _hda As New HDABase("P", 600)
                        _hda._sSQL = _sPaket
                        _hda._ExecuteStoredProcedure()
                    End Using
                Next
                _Log("SKRIPTA: " & _dr("ImeDatoteke").ToString)
            Next
            Return "OK"
        Catch ex As Exception
            _Log("NAPAKA: " & ex.Message)
            Return "NAPAKA PRI SKRIPTAH: " & ex.Message
        End Try
    End Function
End Class
