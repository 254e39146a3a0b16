' Stand-in for the host's newer macro API Qdv.UserApi: the estimate's global variables, over the
' estimate model QdvHost.Estimate. SYS_FilePath (the folder) and SYS_FileName are the estimate file's.
Namespace Qdv.UserApi

    Public Interface IGlobalVariables
        Function GetVariableValue(Name As String) As Object
        Function GetGlobalVariableNames() As List(Of String)
    End Interface

    Friend Class GlobalVariables
        Implements IGlobalVariables

        Private ReadOnly Estimate As QdvHost.Estimate
        Private ReadOnly File As String

        Friend Sub New(estimate As QdvHost.Estimate, file As String)
            Me.Estimate = estimate
            Me.File = file
        End Sub

        ''' <summary>Nothing when the estimate has no such variable.</summary>
        Public Function GetVariableValue(Name As String) As Object Implements IGlobalVariables.GetVariableValue
            Select Case Name
                Case "SYS_FilePath" : Return Path.GetDirectoryName(File)
                Case "SYS_FileName" : Return Path.GetFileName(File)
            End Select
            Return Estimate.GlobalVariables.GetValue(Name)
        End Function

        Public Function GetGlobalVariableNames() As List(Of String) Implements IGlobalVariables.GetGlobalVariableNames
            Return Estimate.GlobalVariables.Fields.Select(Function(f) f.Name).Union({"SYS_FilePath", "SYS_FileName"}).ToList()
        End Function
    End Class

End Namespace
