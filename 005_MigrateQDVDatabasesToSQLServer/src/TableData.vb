''' <summary>
''' Pairs a related table's adapter with the column holding the main-table RowID.
''' </summary>
Public Class TableData

    Sub New(ByVal ta As LorsaTro.Data.TableAdapter, ByVal foreignKeyName As String)
        Me.TA = ta
        Me.ForeignKeyName = foreignKeyName
    End Sub
    Public TA As LorsaTro.Data.TableAdapter

    Public ForeignKeyName As String
End Class
