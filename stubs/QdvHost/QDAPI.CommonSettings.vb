' Stand-in for the host's settings (QDAPI.Common.CommonSettings); only the settings its callers read.
Namespace QDAPI

    Public Class CommonSettings
        ''' <summary>The devenv.exe that macros are opened in; "" for the highest installed Visual Studio.</summary>
        Public Property DevenvPathForMacros As String = ""
    End Class

End Namespace
