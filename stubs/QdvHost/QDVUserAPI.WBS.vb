' Stand-in for the host's old macro API: the WBS of QDVUserAPI.QDVEstimate, over the estimate model
' QdvHost.Estimate; only the members the macros call.
Namespace QDVUserAPI

    Public Class WBS
        Private ReadOnly Estimate As QdvHost.Estimate
        Private ReadOnly Selection As String

        Friend Sub New(estimate As QdvHost.Estimate, selection As String)
            Me.Estimate = estimate
            Me.Selection = selection
        End Sub

        ''' <summary>The variable's value as text, "" when the estimate has no such variable.</summary>
        Public Function GetGlobalVariableValue(Name As String) As String
            Return Convert.ToString(Estimate.GlobalVariables.GetValue(Name))
        End Function

        ''' <summary>The HexIDs of the items in Scope (comma separated HexIDs of branches; "" is the
        ''' selection in the host's view, or the whole WBS when nothing is selected); OnlyTasks leaves out
        ''' the items that have child items.</summary>
        Public Function GetHexIDForScope(Scope As String, OnlyTasks As Boolean) As List(Of String)
            Return Estimate.ItemsInScope(If(Scope = "", Selection, Scope)).Where(Function(item) Not OnlyTasks OrElse item.Items.Count = 0).Select(Function(item) item.HexID).ToList()
        End Function

        Public Function GetMinuteRowsCount(HexID As String) As Integer
            Return Estimate.FindItem(HexID).MinuteRows.Count
        End Function

        ''' <summary>Row is 1-based; Nothing when the row has no such field.</summary>
        Public Function GetMinuteFieldValue(HexID As String, Row As Integer, Field As String) As Object
            Return Estimate.FindItem(HexID).MinuteRows(Row - 1).GetValue(Field)
        End Function

        Public WriteOnly Property SetMinutesFieldValueByProperty(HexID As String, Row As Integer, Field As String) As Object
            Set(value As Object)
                Estimate.FindItem(HexID).MinuteRows(Row - 1).SetValue(Field, value)
            End Set
        End Property
    End Class

End Namespace
