' Stand-in for the host's LorsaTro.Common.CommonUtility; only the members its callers use.
Namespace LorsaTro.Common

    Public Class CommonUtility
        ''' <summary>The host program's folder.</summary>
        Public Shared Function ApplicationStartupPath() As String
            Return Path.GetDirectoryName(GetType(CommonUtility).Assembly.Location)
        End Function
    End Class

End Namespace
