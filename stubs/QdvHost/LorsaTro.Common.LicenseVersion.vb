' Stand-in for the host's licence state (LorsaTro.Common.LicenseVersion): this host has no
' programming licence, so ProgrammingAllowed always answers False.
Namespace LorsaTro.Common

    Public Class LicenseVersion
        ''' <summary>How many times macros were compiled without a programming licence in this session.</summary>
        Public Shared Property CountCompilation As Integer

        Public Shared Function ProgrammingAllowed() As Boolean
            Return False
        End Function
    End Class

End Namespace
