Friend Module Utils

    ''' <summary>
    ''' Brings the host's active window, else its last visible one, to the front, so that what it
    ''' shows next for a call from the IDE is seen. Nothing when the host shows no window.
    ''' </summary>
    Public Function ShowActiveWindow() As Form
        Dim window As Form = If(Form.ActiveForm, Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible))
        If window IsNot Nothing Then
            If window.WindowState = FormWindowState.Minimized Then
                window.WindowState = FormWindowState.Normal
            End If
            window.Activate()
        End If
        Return window
    End Function
End Module
