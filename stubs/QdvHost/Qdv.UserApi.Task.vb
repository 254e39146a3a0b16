' Stand-in for the host's newer macro API Qdv.UserApi: an item of the WBS and its minute rows, over
' the estimate model QdvHost.Estimate; only the members the macros call. An item is a task when it
' has no child item; its HexID is also its field WBS_HexIndex. A field the item or row does not
' hold (or an empty mnemonic) is Nothing.
Namespace Qdv.UserApi

    Public Enum PositionInWbsBranch
        Current
    End Enum

    Public Interface ITask
        ReadOnly Property DepthLevel As Integer
        ReadOnly Property HexID As String
        ReadOnly Property Minute As IMinute
        Function GetFieldValue(Mnemonic As String) As Object
        Function GetFieldValue(Mnemonic As String, Position As PositionInWbsBranch) As Object
    End Interface

    Public Interface IMinute
        Function GetRowsCount() As Integer
        ''' <summary>Row is 1-based.</summary>
        Function GetFieldValue(Row As Integer, Mnemonic As String) As Object
    End Interface

    Friend Class Task
        Implements ITask, IMinute

        Private ReadOnly Item As QdvHost.EstimateItem

        Friend Sub New(item As QdvHost.EstimateItem, depth As Integer)
            Me.Item = item
            DepthLevel = depth
        End Sub

        ''' <summary>1 for the WBS's top items.</summary>
        Public ReadOnly Property DepthLevel As Integer Implements ITask.DepthLevel

        Public ReadOnly Property HexID As String Implements ITask.HexID
            Get
                Return Item.HexID
            End Get
        End Property

        Public ReadOnly Property Minute As IMinute Implements ITask.Minute
            Get
                Return Me
            End Get
        End Property

        Public Function GetFieldValue(Mnemonic As String) As Object Implements ITask.GetFieldValue
            Return GetFieldValue(Mnemonic, PositionInWbsBranch.Current)
        End Function

        Public Function GetFieldValue(Mnemonic As String, Position As PositionInWbsBranch) As Object Implements ITask.GetFieldValue
            Select Case Mnemonic
                Case "WBS_HexIndex" : Return Item.HexID
                Case "WBS_IsATask" : Return Item.Items.Count = 0
            End Select
            Return Item.GetValue(Mnemonic)
        End Function

        Public Function GetRowsCount() As Integer Implements IMinute.GetRowsCount
            Return Item.MinuteRows.Count
        End Function

        Public Function GetFieldValue(Row As Integer, Mnemonic As String) As Object Implements IMinute.GetFieldValue
            Return Item.MinuteRows(Row - 1).GetValue(Mnemonic)
        End Function
    End Class

End Namespace
