' Stand-in for the host's newer macro API Qdv.UserApi: a column of the WBS or of the minutes
' (implemented by the estimate model's QdvHost.ColumnMapping).
Namespace Qdv.UserApi

    Public Interface IColumnMapping
        ReadOnly Property Mnemonic As String
        ReadOnly Property DisplayName As String
    End Interface

End Namespace
