' Shows a waiting form that, on load, loops an AVI animation inside PictureBox1 through the
' Windows MCI string interface when the file exists in the _gsPotDoIzpisov folder. Callers then
' use _Spremeni to show the current page in the caption and label, with _sNaslov as the caption
' prefix.
Imports System.Runtime.InteropServices

Public Class Pocakaj

    ''' <summary>
    ''' Set this before calling _Spremeni, or the caption starts with an empty title.
    ''' </summary>
    Public _sNaslov As String = ""
    Const WS_CHILD = &H40000000

    Declare Function mciSendString Lib "winmm.dll" Alias _
       "mciSendString" (ByVal lpstrCommand As String, _
       <MarshalAs(UnmanagedType.LPStr)> ByVal lpstrReturnString As String, _
       ByVal uReturnLength As Integer, _
       ByVal hwndCallback As Integer) As Integer


    Private Sub Pocakaj_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PlayAVIPictureBox()
    End Sub

    Private Sub PlayAVIPictureBox()
        Dim ret As Long
        Dim cmdne As String
        Dim sFile As String
        sFile = _gsPotDoIzpisov & "\HIBROWSE.AVI"

        If System.IO.File.Exists(sFile) = False Then
            Exit Sub
        End If

        ' Open and display AVI file inside the picture box
        cmdne = "Open """ & sFile & """ type AVIVideo alias AVIFile parent " & PictureBox1.Handle.ToString & " style " & WS_CHILD
        ' The open must come first, because the later put and play commands refer to the AVIFile
        ' alias it creates.
        ret = mciSendString(cmdne, Nothing, 0, 0)
        ' A 200 by 150 box gives "put AVIFile window at 0 0 200 150".
        cmdne = "put AVIFile window at 0 0 " & PictureBox1.Width.ToString & " " & PictureBox1.Height.ToString
        ret = mciSendString(cmdne, Nothing, 0, 0)

        ' Play AVI file
        cmdne = "Play AVIFile repeat"
        ret = mciSendString(cmdne, Nothing, 0, 0)


    End Sub


    Public Sub _Spremeni(ByVal _sStran As String)

        Me.Text = _sNaslov & "  Stran: " & _sStran
        Me.lblStran.Text = _sStran
        ' Handles pending messages so the new text is painted while the caller keeps the UI thread
        ' busy.
        Application.DoEvents()

    End Sub
End Class
