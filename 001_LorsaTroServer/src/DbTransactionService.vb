Imports System.Data.Common

''' <summary>
''' The transaction the service holds on the connection's session.
''' </summary>
Public Class DbTransactionService
    Inherits DbTransaction

    ''' <summary>
    ''' The connection whose session Commit and Rollback post to.
    ''' </summary>
    Private ReadOnly connectionValue As DbConnectionService
    Private ReadOnly isolationLevelValue As IsolationLevel

    ''' <summary>
    ''' Only records its values; BeginDbTransaction has already posted "begin" before constructing
    ''' this object.
    ''' </summary>
    Sub New(connection As DbConnectionService, isolationLevel As IsolationLevel)
        connectionValue = connection
        isolationLevelValue = isolationLevel
    End Sub

    Protected Overrides ReadOnly Property DbConnection As DbConnection
        Get
            Return connectionValue
        End Get
    End Property

    Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
        Get
            Return isolationLevelValue
        End Get
    End Property

    ''' <summary>
    ''' Sends only the session; an error answer from the service comes back as a DataException from
    ''' Post.
    ''' </summary>
    Public Overrides Sub Commit()
        connectionValue.Post("commit", New With {connectionValue.session})
    End Sub

    Public Overrides Sub Rollback()
        connectionValue.Post("rollback", New With {connectionValue.session})
    End Sub

End Class
