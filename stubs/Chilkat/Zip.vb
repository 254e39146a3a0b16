' Stand-in for Chilkat.Zip, the commercial zip component: only the members that 003 calls, the archive
' work done with System.IO.Compression. UnlockComponent is the component's licence check: it always refuses.
Public Class Zip
    Implements IDisposable

    Private _ZipPath As String = Nothing
    ' Entry name in the archive, file on disk.
    Private ReadOnly _Appended As New List(Of KeyValuePair(Of String, String))

    ''' <summary>Folder for temporary files (the archive is updated in place, so none are made).</summary>
    Public Property TempDir As String = ""

    ''' <summary>The component's licence check: no code unlocks this stand-in.</summary>
    Public Function UnlockComponent(unlockCode As String) As Boolean
        Return False
    End Function

    ''' <summary>Opens an existing zip archive; False when the file is missing or not a zip archive.</summary>
    Public Function OpenZip(zipPath As String) As Boolean
        Try
            ZipFile.OpenRead(zipPath).Dispose()
        Catch ex As Exception
            Return False
        End Try
        _ZipPath = zipPath
        _Appended.Clear()
        Return True
    End Function

    ''' <summary>Marks a file, or a folder with all its files, to be added by WriteZipAndClose. The entry
    ''' keeps the file's full path when saveExtraPath is True, else its path from the appended item.</summary>
    Public Function AppendOneFileOrDir(fileOrDirPath As String, saveExtraPath As Boolean) As Boolean
        If _ZipPath Is Nothing Then Return False
        Dim Full As String = Path.GetFullPath(fileOrDirPath).TrimEnd(Path.DirectorySeparatorChar)
        Dim Files As String()
        If File.Exists(Full) Then
            Files = {Full}
        ElseIf Directory.Exists(Full) Then
            Files = Directory.GetFiles(Full, "*", SearchOption.AllDirectories)
        Else
            Return False
        End If
        Dim Root As String = If(saveExtraPath, Path.GetPathRoot(Full), Path.GetDirectoryName(Full))
        For Each F As String In Files
            Dim Name As String = F.Substring(Root.Length).TrimStart(Path.DirectorySeparatorChar)
            _Appended.Add(New KeyValuePair(Of String, String)(Name.Replace(Path.DirectorySeparatorChar, "/"c), F))
        Next
        Return True
    End Function

    ''' <summary>Writes the appended files into the opened archive (replacing entries of the same name)
    ''' and closes it.</summary>
    Public Function WriteZipAndClose() As Boolean
        If _ZipPath Is Nothing Then Return False
        Try
            Using Archive As ZipArchive = ZipFile.Open(_ZipPath, ZipArchiveMode.Update)
                For Each Item As KeyValuePair(Of String, String) In _Appended
                    Dim Existing As ZipArchiveEntry = Archive.GetEntry(Item.Key)
                    If Existing IsNot Nothing Then Existing.Delete()
                    Archive.CreateEntryFromFile(Item.Value, Item.Key)
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        Finally
            Dispose()
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _ZipPath = Nothing
        _Appended.Clear()
    End Sub
End Class
