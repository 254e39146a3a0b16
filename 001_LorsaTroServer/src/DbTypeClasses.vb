' Creates this provider's connection and data-adapter objects through the DbProviderFactory API,
' and defines Database, a plain holder of server, credential and path settings. Each connection
' gets the factory's one HttpClient, created on demand and shared.
Imports System.Data.Common
Imports System.Net.Http
Imports LorsaTro.Data

Public Class DbProviderFactoryService
    Inherits DbProviderFactory

    ''' <summary>
    ''' Shared instance for callers; every connection it creates gets its single client.
    ''' </summary>
    Public Shared Instance As New DbProviderFactoryService

    Dim client As HttpClient = Nothing
    Dim clientLock As New Object

    Public Overrides ReadOnly Property CanCreateDataSourceEnumerator As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function CreateConnection() As DbConnection

        Dim conn = New DbConnectionService

        ' The client is created on the first CreateConnection and then reused for every later
        ' connection; the lock keeps two first calls at once from making two.
        SyncLock clientLock
            If client Is Nothing Then
                client = New HttpClient
            End If
        End SyncLock
        conn.client = client

        Return conn
    End Function

    Public Overrides Function CreatePermission(st As System.Security.Permissions.PermissionState) As System.Security.CodeAccessPermission
        Return Nothing
    End Function

    Public Overrides Function CreateDataSourceEnumerator() As DbDataSourceEnumerator
        Return Nothing
    End Function

    ''' <summary>
    ''' Each call returns a new adapter that adds nothing to DbDataAdapter's own behaviour.
    ''' </summary>
    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New DbDataAdapterService
    End Function

End Class

Public Class Database
    Public Property Server As String
    Public Property Proxy As String
    Public Property DatabaseName As String
    Public Property WindowsAuth As Boolean
    Public Property Username As String
    Public Property Password As String
    Public Property PathNr As Integer
    Public Property IsChild As Boolean
    Public Property IsParent As Boolean
    Public Property childOrParentPathNr As Integer
End Class


Public Class DbDataAdapterService
    Inherits DbDataAdapter

End Class
