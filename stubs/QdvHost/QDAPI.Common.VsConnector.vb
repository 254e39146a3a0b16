' Stand-in for the host's API object QDAPI.Common: the members the Visual Studio connector (007) calls.
Imports System.IO.Compression

Namespace QDAPI
    Partial Public Class Common

        Public ReadOnly Property CommonSettings As New CommonSettings

        ''' <summary>Extracts the archive's entry named entryName (a zip; a .vsix is one) to destFile,
        ''' replacing it. The stand-in reads no other argument.</summary>
        Public Sub ExpandFile(archive As String, destFile As String, entryName As String, password As String, keepFolders As Boolean, fromFolder As String, toFolder As String, quiet As Boolean, progress As Object)
            Using zip = ZipFile.OpenRead(archive)
                Dim entry = zip.Entries.FirstOrDefault(Function(e) String.Equals(e.FullName, entryName, StringComparison.OrdinalIgnoreCase))
                If entry Is Nothing Then Throw New FileNotFoundException("The archive holds no " & entryName & ".", archive)
                entry.ExtractToFile(destFile, True)
            End Using
        End Sub

        ''' <summary>The host's message box, which also writes its text to the console; a No or Cancel
        ''' default makes the second button the default one.</summary>
        Public Shared Function MsgBox(prompt As String, buttons As MsgBoxStyle, title As String, defaultResult As MsgBoxResult) As MsgBoxResult
            Console.WriteLine("[{0}] {1}", title, prompt)
            If defaultResult = MsgBoxResult.No OrElse defaultResult = MsgBoxResult.Cancel Then buttons = buttons Or MsgBoxStyle.DefaultButton2
            Return Interaction.MsgBox(prompt, buttons, title)
        End Function

    End Class
End Namespace
