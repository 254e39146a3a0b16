' Stand-in for the host's newer macro API Qdv.UserApi: what the host hands a macro besides the
' estimate (implemented by QDVUserAPI.CallingContext, which the host hands either API's macros).
Namespace Qdv.UserApi

    Public Interface ICallingContext
        ''' <summary>Set by the macro to tell the host to drop what it did.</summary>
        Property MustCancel As Boolean
    End Interface

End Namespace
