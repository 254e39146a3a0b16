' Stand-in for the host's old macro API QDVUserAPI: the estimate a macro is handed, over the
' estimate model QdvHost.Estimate; only the members the macros call.
Namespace QDVUserAPI

    Public Class QDVEstimate
        Public ReadOnly Property CurrentWBS As WBS

        ''' <summary>selection: the HexIDs of the branches selected in the host's view (comma separated), "" for none.</summary>
        Public Sub New(estimate As QdvHost.Estimate, selection As String)
            CurrentWBS = New WBS(estimate, selection)
        End Sub

        ''' <summary>The stand-in has no view to repaint; it says that it was asked to.</summary>
        Public Sub Repaint_Current_View(ViewType As Integer, Options As Integer)
            Console.WriteLine("View repainted.")
        End Sub
    End Class

End Namespace
