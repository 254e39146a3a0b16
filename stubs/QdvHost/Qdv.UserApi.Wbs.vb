' Stand-in for the host's newer macro API Qdv.UserApi: the WBS of an estimate, over the estimate
' model QdvHost.Estimate; only the members the macros call.
Namespace Qdv.UserApi

    Public Interface IWbs
        ReadOnly Property ColumnMappings As List(Of IColumnMapping)
        Function GetTasksForScope(Scope As String, WithSubItems As Boolean) As List(Of ITask)
    End Interface

    Friend Class Wbs
        Implements IWbs

        Private ReadOnly Estimate As QdvHost.Estimate
        Private ReadOnly Selection As String

        Friend Sub New(estimate As QdvHost.Estimate, selection As String)
            Me.Estimate = estimate
            Me.Selection = selection
        End Sub

        Public ReadOnly Property ColumnMappings As List(Of IColumnMapping) Implements IWbs.ColumnMappings
            Get
                Return Estimate.WbsColumns.Cast(Of IColumnMapping)().ToList()
            End Get
        End Property

        ''' <summary>The items of Scope (comma separated HexIDs of branches; "" is the selection in the host's
        ''' view, or the whole WBS when nothing is selected) in WBS order with the items under them, as the
        ''' estimate model picks them (ItemsInScope); the macros always ask WithSubItems, the only form given.</summary>
        Public Function GetTasksForScope(Scope As String, WithSubItems As Boolean) As List(Of ITask) Implements IWbs.GetTasksForScope
            If Not WithSubItems Then Throw New NotImplementedException()
            Dim inScope = Estimate.ItemsInScope(If(Scope = "", Selection, Scope))
            Dim result As New List(Of ITask)
            Collect(Estimate.Items, 1, inScope, result)
            Return result
        End Function

        ' Walks the WBS for each item's depth, 1 for its top items.
        Private Shared Sub Collect(items As List(Of QdvHost.EstimateItem), depth As Integer, inScope As List(Of QdvHost.EstimateItem), result As List(Of ITask))
            For Each item In items
                If inScope.Contains(item) Then result.Add(New Task(item, depth))
                Collect(item.Items, depth + 1, inScope, result)
            Next
        End Sub
    End Class

End Namespace
