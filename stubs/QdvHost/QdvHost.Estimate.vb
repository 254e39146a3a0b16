' Stand-in for the host's estimate data, which the host's APIs read and write: global variables,
' the WBS items (nested in WBS order, each with a HexID and named fields) and each item's minute
' rows (named fields), and its macros, kept in a small XML file.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Xml.Serialization

Namespace QdvHost

    <XmlRoot("Estimate")>
    Partial Public Class Estimate
        Public Property GlobalVariables As New FieldSet
        <XmlElement("Item")>
        Public Property Items As New List(Of EstimateItem)
        <XmlElement("Macro")>
        Public Property Macros As New List(Of EstimateMacro)

        Public Shared Function Load(path As String) As Estimate
            Using reader As New StreamReader(path)
                Return CType(New XmlSerializer(GetType(Estimate)).Deserialize(reader), Estimate)
            End Using
        End Function

        Public Sub Save(path As String)
            Using writer As New StreamWriter(path)
                Call New XmlSerializer(GetType(Estimate)).Serialize(writer, Me)
            End Using
        End Sub

        Public Function FindItem(hexID As String) As EstimateItem
            Return ItemsInScope("").FirstOrDefault(Function(item) item.HexID = hexID)
        End Function

        ''' <summary>The items of the branches whose HexIDs scope lists (comma separated), in WBS order; "" is the whole WBS.</summary>
        Public Function ItemsInScope(scope As String) As List(Of EstimateItem)
            Dim roots = scope.Split(","c).Select(Function(id) id.Trim()).Where(Function(id) id <> "").ToList()
            Dim result As New List(Of EstimateItem)
            Collect(Items, roots, roots.Count = 0, result)
            Return result
        End Function

        Private Shared Sub Collect(items As List(Of EstimateItem), roots As List(Of String), inScope As Boolean, result As List(Of EstimateItem))
            For Each item In items
                Dim inside = inScope OrElse roots.Contains(item.HexID)
                If inside Then result.Add(item)
                Collect(item.Items, roots, inside, result)
            Next
        End Sub
    End Class

    ''' <summary>Named values: an item's fields, a minute row, the global variables.</summary>
    Public Class FieldSet
        <XmlElement("Field")>
        Public Property Fields As New List(Of Field)

        ''' <summary>The field's value, Nothing when the set has no such field.</summary>
        Public Function GetValue(name As String) As Object
            Return Fields.FirstOrDefault(Function(f) f.Name = name)?.Value
        End Function

        Public Sub SetValue(name As String, value As Object)
            Dim field = Fields.FirstOrDefault(Function(f) f.Name = name)
            If field Is Nothing Then
                field = New Field With {.Name = name}
                Fields.Add(field)
            End If
            field.Value = value
        End Sub
    End Class

    Public Class EstimateItem
        Inherits FieldSet
        <XmlAttribute>
        Public Property HexID As String
        <XmlArray("Minute"), XmlArrayItem("Row")>
        Public Property MinuteRows As New List(Of FieldSet)
        ''' <summary>The child items, in WBS order.</summary>
        <XmlElement("Item")>
        Public Property Items As New List(Of EstimateItem)
    End Class

    ''' <summary>A named value, written as its text and the name of its System type (String when left out).</summary>
    Public Class Field
        <XmlAttribute>
        Public Property Name As String
        <XmlAttribute, DefaultValue("String")>
        Public Property Type As String = "String"
        <XmlText>
        Public Property Text As String = ""

        <XmlIgnore>
        Public Property Value As Object
            Get
                Return Convert.ChangeType(Text, System.Type.GetType("System." & Type, True), CultureInfo.InvariantCulture)
            End Get
            Set(value As Object)
                Type = If(value, "").GetType().Name
                Text = Convert.ToString(value, CultureInfo.InvariantCulture)
            End Set
        End Property
    End Class

End Namespace
