''' <summary>
''' Holds an extension's identifier and version; both start as empty strings.
''' </summary>
Public Class VsExtensionData
    Public Property VsixId As String = ""
    Public Property Version As String = ""
End Class
