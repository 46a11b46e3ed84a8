Imports java.io
Imports java.util.zip
Module ZipIxdero

    ''' <summary>
    ''' UZIP func. UnCompress
    ''' </summary>
    ''' <param name="strZipFileName">current name of the zipping or the upcoming zipped file</param>
    ''' <param name="strLocation">path location for the file to be Unpacked (unzipped)</param>
    Public Function Uncompress(ByVal strZipFileName As String, ByVal strLocation As String) As Boolean
        ' Only the message is kept; callers receive a plain Exception without the original type or
        ' stack trace.
        Dim fileThatContainsZipFile As FileInputStream = Nothing
        Dim fileOutStream As FileOutputStream = Nothing
        Try
            fileThatContainsZipFile = New FileInputStream(strZipFileName)
            Dim theZippedFile As New ZipInputStream(fileThatContainsZipFile)
            Dim bIsValidStream As Boolean = True
            Dim abyteFileContents As SByte() = New SByte(1024) {}
            Dim ze As ZipEntry
            Do
                ze = theZippedFile.getNextEntry()
                If ze Is Nothing Then
                    Exit Do
                End If
                ' Checked before any path is built from the name; a rejected entry throws and
                ' stops extraction, leaving entries already written in place.
                If Not IsRelativeEntryName(ze.getName()) Then
                    Throw New Exception("Invalid zip entry name: " & ze.getName())
                End If
                If ze.isDirectory() Then
                    'This is a directory
                    If Not My.Computer.FileSystem.DirectoryExists(strLocation & ze.getName()) Then
                        My.Computer.FileSystem.CreateDirectory(strLocation & ze.getName())
                    End If
                Else
                    Dim objParentDir As java.io.File = New java.io.File(strLocation.Replace("\", "/") & ze.getName()).getParentFile()
                    If objParentDir IsNot Nothing Then objParentDir.mkdirs()
                    fileOutStream = New FileOutputStream(strLocation.Replace("\", "/") & ze.getName())
                    Dim intNumberOfBytesRead As Integer
                    Do
                        ' read returns -1 at the end of the current entry, not of the archive, so
                        ' each file gets only its own bytes.
                        intNumberOfBytesRead = theZippedFile.read(abyteFileContents)
                        'Wait until all is read
                        If intNumberOfBytesRead < 0 Then
                            Exit Do
                        End If
                        'Write into the output stream
                        fileOutStream.write(abyteFileContents, 0, intNumberOfBytesRead)
                    Loop
                    'Close file after IO
                    fileOutStream.close()
                End If
            Loop
            'Close IO files
            theZippedFile.close()
            fileThatContainsZipFile.close()
            Uncompress = True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If fileOutStream IsNot Nothing Then fileOutStream.close()
            If fileThatContainsZipFile IsNot Nothing Then fileThatContainsZipFile.close()
        End Try
    End Function

    ''' <summary>
    ''' Checks that a zip entry name is a relative path that does not leave the extraction folder.
    ''' </summary>
    Private Function IsRelativeEntryName(ByVal strEntryName As String) As Boolean
        If String.IsNullOrEmpty(strEntryName) Then
            Return False
        End If
        ' Rejects rooted names and any colon, which covers drive-qualified names; each would
        ' escape strLocation when appended.
        If strEntryName.StartsWith("/") OrElse strEntryName.StartsWith("\") OrElse strEntryName.Contains(":") Then
            Return False
        End If
        ' Both separators are split so that "a/../b" and "a\..\b" are rejected; Trim also catches
        ' " ..".
        For Each strPart As String In strEntryName.Split("/"c, "\"c)
            If strPart.Trim() = ".." Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' ZIP func. Compress
    ''' </summary>
    ''' <param name="strFileNames">The array of files you want to compress</param>
    ''' <param name="strZipFileName">The filename of the Final Zipped file</param>
    ''' <remarks>The given collection of files will not be compressed in several Zip files but will all be compressed into ONE Zip file.</remarks>
    Public Function Compress(ByVal strFileNames As String(), ByVal strZipFileName As String) As Boolean
        Dim fileSteamOutput As FileOutputStream = Nothing
        Dim fileSteamInput As FileInputStream = Nothing
        Try
            Compress = False
            'Create a new IO File stream
            fileSteamOutput = New FileOutputStream(strZipFileName)
            'Specific File stream output to be Zipped
            Dim zippedStreamOutput As New ZipOutputStream(fileSteamOutput)
            'Loop through multiple files
            For Each strFileName As String In strFileNames
                'new IO file input stream
                fileSteamInput = New FileInputStream(strFileName)
                'Gets the next file in the Zipped stream
                zippedStreamOutput.putNextEntry(New ZipEntry(strFileName.Substring(strFileName.LastIndexOf("\") + 1)))
                'New file IO
                Dim abyteFileContents As SByte() = New SByte(1024) {}
                Dim intNumberOfBytesRead As Integer
                Do
                    intNumberOfBytesRead = fileSteamInput.read(abyteFileContents)
                    'Wait until all is read
                    If intNumberOfBytesRead < 0 Then
                        Exit Do
                    End If
                    'Write into the output stream updating the contents in the file
                    zippedStreamOutput.write(abyteFileContents, 0, intNumberOfBytesRead)
                Loop
                'Mark entry complete
                zippedStreamOutput.closeEntry()
                'Close IO
                fileSteamInput.close()
            Next
            'Close IO
            zippedStreamOutput.close()
            fileSteamOutput.close()
            Compress = True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If fileSteamInput IsNot Nothing Then fileSteamInput.close()
            If fileSteamOutput IsNot Nothing Then fileSteamOutput.close()
        End Try
    End Function

    ''' <summary>
    ''' Compressed files and adds them to an existing zip file.
    ''' </summary>
    ''' <param name="_objFiles">The array of files to add.</param>
    ''' <param name="_objZipFile">The Zip file to which the files in the <paramref name="_objFiles"/> will be added.</param>
    Public Sub CompressAddFilesToExistingZip(ByVal _objFiles() As java.io.File, ByVal _objZipFile As java.io.File)
        Const intBufferSize As Int16 = 1024 'Define a buffer which is later used to temporarily store the file contents.
        Dim abyteFileContents(intBufferSize) As SByte
        Dim zipistream As java.util.zip.ZipInputStream = Nothing
        Dim zostream As java.util.zip.ZipOutputStream = Nothing
        Dim entry As java.util.zip.ZipEntry = Nothing
        Dim filestream As java.io.InputStream = Nothing

        ' The temp file is deleted right away so only its unique name is used as the rename
        ' target.
        Dim objTempFile As java.io.File = java.io.File.createTempFile(_objZipFile.getName, "")
        objTempFile.delete()

        Dim bolRename As Boolean = _objZipFile.renameTo(objTempFile) 'Rename the original zip file to a temp file.

        Try
        ' When the rename fails, the archive is copied to the temp file instead; only when there is
        ' no archive does entry stay Nothing, so the archive ends up holding only the given files.
        If bolRename = False AndAlso Not _objZipFile.exists() Then 'No archive -> no existing entries are copied.
        Else
            If bolRename = False Then My.Computer.FileSystem.CopyFile(_objZipFile.getPath(), objTempFile.getPath())
            'Load the temp file - necessary for retrieving the zip entries.
            zipistream = New java.util.zip.ZipInputStream(New java.io.FileInputStream(objTempFile))
            entry = zipistream.getNextEntry()
        End If

        ' Opened only after the rename or copy, so it never truncates the archive being read.
        zostream = New java.util.zip.ZipOutputStream(New java.io.FileOutputStream(_objZipFile))

        'Compresses the entries.
        While Not entry Is Nothing
            Dim strEntryName As String = entry.getName 'Get the name of the zip entry.
            Dim bolAddFile As Boolean = True

            'Should a new entry be added the appropriate file will be skipped.
            For Each objFile As java.io.File In _objFiles
                ' Matching is exact and case-sensitive on the whole entry name, so an entry
                ' "dir/a.txt" is never replaced by a file a.txt.
                If objFile.getName.Equals(strEntryName) Then
                    bolAddFile = False 'Skip file.
                    Exit For
                End If
            Next

            'Add entry to the output stream.
            If bolAddFile = True Then
                ' Only the name is copied; the entry's other fields are not, and its data is
                ' recompressed.
                zostream.putNextEntry(New java.util.zip.ZipEntry(strEntryName))

                'Compress and write content.
                Dim intBytesRead As Integer = zipistream.read(abyteFileContents)
                While Not intBytesRead < 0
                    zostream.write(abyteFileContents, 0, intBytesRead)
                    intBytesRead = zipistream.read(abyteFileContents)
                End While
            End If

            entry = zipistream.getNextEntry() 'Get next entry.
        End While

        If Not (zipistream Is Nothing) Then 'Close zip file.
            zipistream.close()
        End If

        'Compress and add each file to the zip file.
        For intIndex As Int32 = 0 To _objFiles.Length - 1
            If (_objFiles(intIndex) IsNot Nothing) Then
                'Retrieve the file content.
                filestream = New java.io.FileInputStream(_objFiles(intIndex))

                'Compress and write the file content to the entry.
                zostream.putNextEntry(New java.util.zip.ZipEntry(_objFiles(intIndex).getName))

                Dim intLength As Int32 = filestream.read(abyteFileContents)

                While intLength >= 0
                    zostream.write(abyteFileContents, 0, intLength)
                    intLength = filestream.read(abyteFileContents)
                End While
                zostream.closeEntry()
                filestream.close()
            End If
        Next
        zostream.close()
        Finally
            If filestream IsNot Nothing Then filestream.close()
            If zipistream IsNot Nothing Then zipistream.close()
            If zostream IsNot Nothing Then zostream.close()
        End Try

        ' The temp file holds the only copy of the old entries until the new archive is closed.
        objTempFile.delete()
    End Sub

End Module
