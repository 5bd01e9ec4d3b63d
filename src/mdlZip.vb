' Extracts one named entry from a zip archive into a directory using SharpZipLib's forward-only
' ZipInputStream. It copies the data in 4096-byte chunks and stamps the file's creation and write
' times with the entry's timestamp. It returns True at the first match and False when nothing
' matches or an error occurs.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip


Module MdlZip


    Public Function ExtractFile(ByVal srcZipFilePath As String, ByVal sFileName As String, ByVal sDestDirPath As String) As Boolean
        Dim zipStream As ZipInputStream
        Dim data() As Byte
        Dim unzipStream As FileStream
        Dim size As Integer

        Try
            zipStream = New ZipInputStream(New FileStream(srcZipFilePath, FileMode.Open, FileAccess.Read))
            Dim currEntry As ZipEntry = zipStream.GetNextEntry
            While Not currEntry Is Nothing
                ' The comparison ignores case but uses the full entry name, so "a.txt" does not
                ' match an entry stored as "dir/a.txt".
                If currEntry.IsFile And (StrComp(currEntry.Name, sFileName, CompareMethod.Text) = 0) Then
                    ' FileMode.Create overwrites any existing file with the same name.
                    unzipStream = New FileStream(sDestDirPath & "\" & currEntry.Name, FileMode.Create, FileAccess.Write)
                    ReDim data(4096)
                    size = zipStream.Read(data, 0, 4096)
                    ' Read returns 0 at the end of the current entry, not at the end of the
                    ' archive.
                    While size > 0
                        unzipStream.Write(data, 0, size)
                        size = zipStream.Read(data, 0, 4096)
                    End While
                    unzipStream.Close()
                    ' The times are set after Close so that the final write does not replace the
                    ' last-write time.
                    File.SetCreationTime(sDestDirPath & "\" & currEntry.Name, currEntry.DateTime)
                    File.SetLastWriteTime(sDestDirPath & "\" & currEntry.Name, currEntry.DateTime)
                    ExtractFile = True
                    Exit Function
                End If
                ' A failure while reading the next entry header ends the search quietly, and the
                ' function returns False.
                Try
                    currEntry = zipStream.GetNextEntry()
                Catch exc As Exception
                    currEntry = Nothing
                End Try
            End While

        Catch exc As Exception
            ExtractFile = False
        Finally
            If Not zipStream Is Nothing Then
                zipStream.Close()
            End If
            If Not unzipStream Is Nothing Then
                unzipStream.Close()
            End If
        End Try

    End Function


End Module
