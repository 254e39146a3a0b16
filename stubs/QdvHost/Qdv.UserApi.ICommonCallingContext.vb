' Stand-in for the host's Qdv.UserApi.ICommonCallingContext: what a caller sets before the host runs
' a macro, and what the macro hands back.
Namespace Qdv.UserApi

    Public Interface ICommonCallingContext
        Property MustCancel As Boolean
        ''' <summary>Any object the macro and its caller share.</summary>
        Property UserDefinedObject As Object
    End Interface

End Namespace
