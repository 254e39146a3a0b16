' Stand-in for the host's QDVUserAPI.CallingContext: what the host hands a macro besides the estimate.
Namespace QDVUserAPI

    Public Class CallingContext
        ''' <summary>Set by the macro to tell the host to drop what it did.</summary>
        Public Property MustCancel As Boolean
    End Class

End Namespace
