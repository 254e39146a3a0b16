' Opens the colour-clearing dialog modally on the given estimate and disposes it once it closes;
' any exception is shown in a message box and the calling operation is cancelled.
Imports QDVUserAPI
Imports QDVUserAPI.QDVAPIFunctions
Imports QDAPI

Public Class Startup
    
    Public Shared Sub EntryMethod(ByRef Es As QDVEstimate, ByRef Context As CallingContext)
        Try

            Dim sub_call As sup_color

            sub_call = New sup_color

            sub_call.Es = Es

            sub_call.ShowDialog()

            If Not IsNothing(sub_call) Then
                sub_call.Dispose()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Tells the caller to cancel.
            Context.MustCancel = True
        End Try

    End Sub

End Class
