' Stand-in for J# vjslib (java.io and java.util.zip), which Mono lacks: only the members that
' ZipIxdero and ExportFileSQL_KNJ call, handing on to System.IO and System.IO.Compression, so the
' archives are plain zip files. Byte buffers are Java's signed bytes (SByte()), as in J#.
Imports System.IO
Imports System.IO.Compression

Namespace Global.java.io

    Public Class File
        Friend ReadOnly _sPot As String

        Public Sub New(ByVal pathname As String)
            _sPot = pathname
        End Sub

        ''' <summary>The last part of the path (after "/" or "\").</summary>
        Public Function getName() As String
            Return _sPot.Substring(_sPot.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
        End Function

        Public Function getPath() As String
            Return _sPot
        End Function

        Public Function exists() As Boolean
            Return System.IO.File.Exists(_sPot) OrElse Directory.Exists(_sPot)
        End Function

        ''' <summary>The folder part of the path; Nothing when the path has none.</summary>
        Public Function getParentFile() As File
            Dim n As Integer = _sPot.LastIndexOfAny(New Char() {"/"c, "\"c})
            Return If(n <= 0, Nothing, New File(_sPot.Substring(0, n)))
        End Function

        Public Function mkdirs() As Boolean
            If Directory.Exists(_sPot) Then Return False
            Directory.CreateDirectory(_sPot)
            Return True
        End Function

        Public Function delete() As Boolean
            If System.IO.File.Exists(_sPot) Then
                System.IO.File.Delete(_sPot)
            ElseIf Directory.Exists(_sPot) Then
                Directory.Delete(_sPot)
            Else
                Return False
            End If
            Return True
        End Function

        Public Function renameTo(ByVal dest As File) As Boolean
            Try
                System.IO.File.Move(_sPot, dest._sPot)
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

        ''' <summary>A new empty file in the temp folder: prefix, a unique part, then suffix (".tmp" for Nothing).</summary>
        Public Shared Function createTempFile(ByVal prefix As String, ByVal suffix As String) As File
            Dim sPot As String = Path.Combine(Path.GetTempPath(), prefix & Guid.NewGuid().ToString("N") & If(suffix Is Nothing, ".tmp", suffix))
            System.IO.File.WriteAllBytes(sPot, New Byte() {})
            Return New File(sPot)
        End Function
    End Class

    Public MustInherit Class InputStream
        Friend _s As Stream

        ''' <summary>Fills b as far as it can; -1 at the end of the stream.</summary>
        Public Overridable Function read(ByVal b As SByte()) As Integer
            Dim n As Integer = _s.Read(DirectCast(CObj(b), Byte()), 0, b.Length)
            Return If(n = 0 AndAlso b.Length > 0, -1, n)
        End Function

        Public Overridable Sub close()
            _s.Dispose()
        End Sub
    End Class

    Public MustInherit Class OutputStream
        Friend _s As Stream

        Public Sub write(ByVal b As SByte())
            write(b, 0, b.Length)
        End Sub

        Public Overridable Sub write(ByVal b As SByte(), ByVal off As Integer, ByVal len As Integer)
            _s.Write(DirectCast(CObj(b), Byte()), off, len)
        End Sub

        Public Overridable Sub close()
            _s.Dispose()
        End Sub
    End Class

    Public Class FileInputStream
        Inherits InputStream

        Public Sub New(ByVal name As String)
            _s = New FileStream(name, FileMode.Open, FileAccess.Read)
        End Sub

        Public Sub New(ByVal file As File)
            Me.New(file._sPot)
        End Sub
    End Class

    Public Class FileOutputStream
        Inherits OutputStream

        Public Sub New(ByVal name As String, Optional ByVal append As Boolean = False)
            _s = New FileStream(name, If(append, FileMode.Append, FileMode.Create), FileAccess.Write)
        End Sub

        Public Sub New(ByVal file As File)
            Me.New(file._sPot)
        End Sub
    End Class

End Namespace

Namespace Global.java.util.zip

    Public Class ZipEntry
        Friend ReadOnly _sIme As String

        Public Sub New(ByVal name As String)
            _sIme = name
        End Sub

        Public Function getName() As String
            Return _sIme
        End Function

        Public Function isDirectory() As Boolean
            Return _sIme.EndsWith("/")
        End Function
    End Class

    ''' <summary>Reads the entries of a zip one after another; read gives the current entry's bytes.</summary>
    Public Class ZipInputStream
        Inherits java.io.InputStream

        Private ReadOnly _objVhod As java.io.InputStream
        Private ReadOnly _objArhiv As ZipArchive
        Private _nNaslednji As Integer = 0

        Public Sub New(ByVal [in] As java.io.InputStream)
            _objVhod = [in]
            _objArhiv = New ZipArchive([in]._s, ZipArchiveMode.Read, True)
        End Sub

        ''' <summary>The next entry, or Nothing after the last one.</summary>
        Public Function getNextEntry() As ZipEntry
            If _s IsNot Nothing Then _s.Dispose()
            _s = Nothing
            If _nNaslednji >= _objArhiv.Entries.Count Then Return Nothing
            Dim e As ZipArchiveEntry = _objArhiv.Entries(_nNaslednji)
            _nNaslednji += 1
            _s = e.Open()
            Return New ZipEntry(e.FullName)
        End Function

        Public Overrides Function read(ByVal b As SByte()) As Integer
            If _s Is Nothing Then Return -1
            Return MyBase.read(b)
        End Function

        Public Overrides Sub close()
            If _s IsNot Nothing Then _s.Dispose()
            _objArhiv.Dispose()
            _objVhod.close()
        End Sub
    End Class

    ''' <summary>Writes a zip entry by entry (deflated) onto the given stream.</summary>
    Public Class ZipOutputStream
        Inherits java.io.OutputStream

        Private ReadOnly _objIzhod As java.io.OutputStream
        Private ReadOnly _objArhiv As ZipArchive

        Public Sub New(ByVal out As java.io.OutputStream)
            _objIzhod = out
            _objArhiv = New ZipArchive(out._s, ZipArchiveMode.Create, True)
        End Sub

        ''' <summary>Ends the entry being written, if any, and starts e.</summary>
        Public Sub putNextEntry(ByVal e As ZipEntry)
            closeEntry()
            _s = _objArhiv.CreateEntry(e.getName()).Open()
        End Sub

        Public Sub closeEntry()
            If _s IsNot Nothing Then _s.Dispose()
            _s = Nothing
        End Sub

        Public Overrides Sub close()
            closeEntry()
            _objArhiv.Dispose()
            _objIzhod.close()
        End Sub
    End Class

End Namespace
