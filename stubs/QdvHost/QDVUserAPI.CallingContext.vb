' Stand-in for the host's QDVUserAPI.CallingContext: what the host hands a macro besides the estimate.
Namespace QDVUserAPI

    Public Class CallingContext
        Implements Qdv.UserApi.ICommonCallingContext, Qdv.UserApi.ICallingContext

        ''' <summary>Set by the macro to tell the host to drop what it did.</summary>
        Public Property MustCancel As Boolean Implements Qdv.UserApi.ICommonCallingContext.MustCancel, Qdv.UserApi.ICallingContext.MustCancel

        Public Property UserDefinedObject As Object Implements Qdv.UserApi.ICommonCallingContext.UserDefinedObject
    End Class

End Namespace
