' Stand-in for the host's estimate data (continued): the columns of the WBS and of the minutes, each
' a field mnemonic with the name the host shows for it, and the estimate's overhead workbook (a
' .xlsx file; a relative path is from the estimate file's folder).
Imports System.Xml.Serialization

Namespace QdvHost

    Partial Public Class Estimate
        <XmlAttribute>
        Public Property OverheadFile As String
        <XmlArray("WbsColumns"), XmlArrayItem("Column")>
        Public Property WbsColumns As New List(Of ColumnMapping)
        <XmlArray("MinuteColumns"), XmlArrayItem("Column")>
        Public Property MinuteColumns As New List(Of ColumnMapping)
    End Class

    Public Class ColumnMapping
        Implements Qdv.UserApi.IColumnMapping

        <XmlAttribute>
        Public Property Mnemonic As String Implements Qdv.UserApi.IColumnMapping.Mnemonic
        <XmlAttribute>
        Public Property DisplayName As String Implements Qdv.UserApi.IColumnMapping.DisplayName
    End Class

End Namespace
