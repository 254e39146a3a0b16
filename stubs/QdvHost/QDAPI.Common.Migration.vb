' Stand-in for the host's API object QDAPI.Common: the members the database migration (005) calls.
Imports System.Text.RegularExpressions

Namespace QDAPI
    Partial Public Class Common

        Public Enum Usage
            ExternalProgram = 1
        End Enum

        ' The catalogue types, under their English and their German names.
        Public Enum DatabaseType
            ArticleDatabase = 1
            SetDatabase = 2
            Artikelstamm_Datenbank = ArticleDatabase
            Setstruktur_Datenbank = SetDatabase
        End Enum

        ' The extensions of local catalogue files.
        Public Shared ReadOnly ArticleDatabaseExtension As String = ".artdb"
        Public Shared ReadOnly SetDatabaseExtension As String = ".setdb"

        Public Property MainWaitingBar As INotifyProgress
        Public Property Mainform As clGuiWrapper

        ' The host reads its start settings here (folders, user, language); the program passes them
        ' empty, and the stand-in needs none of them.
        Public Sub InitializeAPI(setting1 As String, setting2 As String, setting3 As String, setting4 As String, setting5 As String, setting6 As String, setting7 As String, usage As Usage, flag1 As Boolean, flag2 As Boolean, setting8 As String)
        End Sub

        ' A local catalogue file or a server database (see QdvDatabasePath); the stand-in's files
        ' have no password.
        Public Shared Function GetConnectionManager(path As String, password As String) As LorsaTro.Data.ConnectionManager
            Return New LorsaTro.Data.ConnectionManager(path)
        End Function

        ' The versions of one catalogue share a file name and differ in a trailing _<number>
        ' (Electrical_1, Electrical_2); a name without one is version 0. Returns the file of the
        ' highest version in the file's folder, written the way filePath is.
        Public Shared Function GetLatestDatabaseInDirectory(filePath As String) As String
            Dim folder = Path.GetDirectoryName(filePath)
            Dim ext = Path.GetExtension(filePath)
            Dim catalogue = CatalogueVersion(Path.GetFileNameWithoutExtension(filePath))
            Dim latest = filePath, latestVersion = CInt(catalogue.Groups(2).Value)
            For Each f In New DirectoryInfo(folder).GetFiles()
                If Not String.Equals(f.Extension, ext, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim other = CatalogueVersion(Path.GetFileNameWithoutExtension(f.Name))
                If String.Equals(other.Groups(1).Value, catalogue.Groups(1).Value, StringComparison.OrdinalIgnoreCase) AndAlso CInt(other.Groups(2).Value) > latestVersion Then
                    latest = Path.Combine(folder, f.Name)
                    latestVersion = CInt(other.Groups(2).Value)
                End If
            Next
            Return latest
        End Function

        Private Shared Function CatalogueVersion(name As String) As Match
            Return Regex.Match(name & If(Regex.IsMatch(name, "_\d+$"), "", "_0"), "^(.*)_(\d+)$")
        End Function

    End Class
End Namespace
