Imports System.IO
Imports ICSharpCode.SharpZipLib.Tar

Namespace Compress
''' <summary>
''' Tar archives of the station packets. Entries are named by their path relative to the root
''' folder given to TarFiles, so extracting into that folder recreates the tree.
''' </summary>
Public Class Compress
    ''' <summary>
    ''' Adds the path of every file under dirPath, relative to its parent folder and starting with
    ''' relativePath, to fileList.
    ''' </summary>
    Public Shared Sub FillFileList(fileList As List(Of String), dirPath As String, relativePath As String)
        For Each filePath As String In Directory.GetFiles(dirPath)
            fileList.Add($"{relativePath}\{Path.GetFileName(filePath)}")
        Next
        For Each subDirPath As String In Directory.GetDirectories(dirPath)
            FillFileList(fileList, subDirPath, $"{relativePath}\{Path.GetFileName(subDirPath)}")
        Next
    End Sub

    ''' <summary>
    ''' Writes the files of fileList, relative to rootDirPath, into a new tar file.
    ''' </summary>
    Public Shared Sub TarFiles(fileList As List(Of String), tarFilePath As String, rootDirPath As String)
        Using tarStream As New TarOutputStream(File.Create(tarFilePath), Text.Encoding.UTF8)
            For Each relativePath As String In fileList
                Dim data As Byte() = File.ReadAllBytes($"{rootDirPath}\{relativePath}")
                Dim entry As TarEntry = TarEntry.CreateTarEntry(relativePath.Replace("\"c, "/"c))
                entry.Size = data.Length
                entry.ModTime = File.GetLastWriteTimeUtc($"{rootDirPath}\{relativePath}")
                tarStream.PutNextEntry(entry)
                tarStream.Write(data, 0, data.Length)
                tarStream.CloseEntry()
            Next
        End Using
    End Sub

    Public Shared Sub TarExtractToDirectory(tarFilePath As String, dirPath As String)
        Using tarStream As New TarInputStream(File.OpenRead(tarFilePath), Text.Encoding.UTF8)
            Dim entry As TarEntry = tarStream.GetNextEntry()
            Do While entry IsNot Nothing
                Dim filePath As String = Path.Combine(dirPath, entry.Name.Replace("/"c, Path.DirectorySeparatorChar))
                If entry.IsDirectory Then
                    Directory.CreateDirectory(filePath)
                Else
                    Directory.CreateDirectory(Path.GetDirectoryName(filePath))
                    Using fileStream As FileStream = File.Create(filePath)
                        tarStream.CopyEntryContents(fileStream)
                    End Using
                End If
                entry = tarStream.GetNextEntry()
            Loop
        End Using
    End Sub
End Class
End Namespace
