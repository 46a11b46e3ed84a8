Imports System.IO

''' <summary>
''' The error log (HisLog.txt) and the change log (HisLogSpremb.txt), kept in the output folder
''' _gsPotDoIzpisov (the working folder while that is empty), one line per entry with the time and
''' the user, so that an error or a change can be read after the fact.
''' </summary>
Module HLovilecNapak

    ''' <summary>Writes an error to the error log; an entry logged with _bOznaci set is marked "!".</summary>
    Public Sub _HisLog(ByVal _sBesedilo As String, Optional ByVal _bOznaci As Boolean = False)
        _PisiLog("HisLog.txt", IIf(_bOznaci, "! ", "") & _sBesedilo)
    End Sub

    ''' <summary>Writes a change made by the user to the change log.</summary>
    Public Sub _HisLogiranjeSpremb(ByVal _sBesedilo As String)
        _PisiLog("HisLogSpremb.txt", _sBesedilo)
    End Sub

    Private Sub _PisiLog(ByVal _sDatoteka As String, ByVal _sBesedilo As String)
        ' A log that can't be written must not hide the error that is being logged.
        Try
            If AppVars._gsPotDoIzpisov <> "" Then Directory.CreateDirectory(AppVars._gsPotDoIzpisov)
            File.AppendAllText(Path.Combine(AppVars._gsPotDoIzpisov, _sDatoteka), _
                Format(Now, "dd.MM.yyyy HH:mm:ss") & " " & AppVars._gsUporabnik & ": " & _sBesedilo & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub

End Module
