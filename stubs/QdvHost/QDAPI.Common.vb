' Stand-in for the host's API object QDAPI.Common; each part's members are in their own partial file.
Namespace QDAPI
    Partial Public Class Common
        Public Sub New()
        End Sub
    End Class
End Namespace
