' Stand-in for the host's macro container: the macros kept in an estimate file (QdvHost.Estimate),
' each with its name, ID and source files.
Imports System.Xml.Serialization

Namespace QdvHost

    Public Class EstimateMacro
        <XmlAttribute>
        Public Property Name As String
        <XmlAttribute>
        Public Property ID As String
        <XmlElement("File")>
        Public Property Files As New List(Of MacroFile)
    End Class

    Public Class MacroFile
        ''' <summary>The file's path in the macro's project.</summary>
        <XmlAttribute>
        Public Property Name As String
        <XmlText>
        Public Property Text As String = ""
    End Class

End Namespace
