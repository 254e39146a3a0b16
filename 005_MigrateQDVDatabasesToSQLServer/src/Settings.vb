' Holds the options of one migration run, read by MigrateDatabases, and the enum choosing which
' column publishes databases as views.
Imports QDAPI

Public Class Settings

    Public DbType As Common.DatabaseType
    Public SourcePath As String
    Public TargetPath As String
    Public ReplaceAllData As Boolean
    Public ExcludedTableNames As List(Of String)
    Public SourceIsDirectory As Boolean
    Sub New(ByVal sourcePath As String, ByVal targetPath As String, ByVal replaceAllData As Boolean, ByVal excludedTableNames As List(Of String), publishViewsOn As PublishViewsOn)
        Me.SourcePath = sourcePath
        Me.TargetPath = targetPath
        Me.ReplaceAllData = replaceAllData
        Me.ExcludedTableNames = excludedTableNames

        ' True only for a local path naming an existing directory.
        Me.SourceIsDirectory = Not QDAPI.QdvDatabasePath.IsRemotePath(sourcePath) AndAlso (New IO.DirectoryInfo(sourcePath).Exists)
        Me.PublishViewsOn = publishViewsOn
    End Sub
    Public PublishViewsOn As PublishViewsOn
End Class
''' <summary>
''' Member names other than None double as column names in queries and the published table.
''' </summary>
Public Enum PublishViewsOn
    None
    Manufacturer
    UserDefinedField
    Family
End Enum
