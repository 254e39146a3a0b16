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
        ''' view, or the whole WBS when nothing is selected) in WBS order, chapters included; WithSubItems adds
        ''' the items under them (for the whole WBS, its top items alone are its branches).</summary>
        Public Function GetTasksForScope(Scope As String, WithSubItems As Boolean) As List(Of ITask) Implements IWbs.GetTasksForScope
            Dim roots = If(Scope = "", Selection, Scope).Split(","c).Select(Function(id) id.Trim()).Where(Function(id) id <> "").ToList()
            Dim result As New List(Of ITask)
            Collect(Estimate.Items, 1, roots, roots.Count = 0, WithSubItems, result)
            Return result
        End Function

        Private Shared Sub Collect(items As List(Of QdvHost.EstimateItem), depth As Integer, roots As List(Of String), inBranch As Boolean, withSubItems As Boolean, result As List(Of ITask))
            For Each item In items
                Dim isRoot = roots.Contains(item.HexID) OrElse (roots.Count = 0 AndAlso depth = 1)
                If isRoot OrElse (inBranch AndAlso withSubItems) Then result.Add(New Task(item, depth))
                Collect(item.Items, depth + 1, roots, isRoot OrElse inBranch, withSubItems, result)
            Next
        End Sub
    End Class

End Namespace
