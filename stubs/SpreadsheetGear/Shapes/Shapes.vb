' Stand-in for the spreadsheet engine's shapes: form-control combo boxes on a worksheet. ClosedXML
' has no form controls, so the stand-in keeps them itself, beside each worksheet, while the
' workbook is open (they are not saved); a WorkbookView shows them over its grid.
Imports System.Runtime.CompilerServices

Namespace SpreadsheetGear.Shapes

    Public Enum FormControlType
        ComboBox
    End Enum

    Public Interface IShapes
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(index As Integer) As IShape
        Function AddFormControl(type As FormControlType, left As Double, top As Double, width As Double, height As Double) As IShape
    End Interface

    Public Interface IShape
        ReadOnly Property ControlFormat As IControlFormat
    End Interface

    ''' <summary>A combo box's list (the cells of ListFillRange) and its choice: ListIndex is
    ''' zero-based and the linked cell holds ListIndex + 1.</summary>
    Public Interface IControlFormat
        Property ListFillRange As String
        Property LinkedCell As String
        Property DropDownLines As Integer
        Property ListIndex As Integer
    End Interface

    Friend Class ShapeList
        Implements IShapes

        Private Shared ReadOnly Lists As New ConditionalWeakTable(Of IXLWorksheet, ShapeList)
        Private ReadOnly Sheet As IXLWorksheet
        Friend ReadOnly Items As New List(Of Shape)

        Private Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Friend Shared Function [For](sheet As IXLWorksheet) As ShapeList
            Return Lists.GetValue(sheet, Function(s) New ShapeList(s))
        End Function

        Public ReadOnly Property Count As Integer Implements IShapes.Count
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IShape Implements IShapes.Item
            Get
                Return Items(index)
            End Get
        End Property

        ''' <summary>Position and size in points from the sheet's top left corner.</summary>
        Public Function AddFormControl(type As FormControlType, left As Double, top As Double, width As Double, height As Double) As IShape Implements IShapes.AddFormControl
            Dim shape As New Shape(Sheet) With {.Left = left, .Top = top, .Width = width, .Height = height}
            Items.Add(shape)
            Return shape
        End Function
    End Class

    Friend Class Shape
        Implements IShape, IControlFormat

        Private ReadOnly Sheet As IXLWorksheet
        Private Index As Integer
        Friend Left, Top, Width, Height As Double

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property ControlFormat As IControlFormat Implements IShape.ControlFormat
            Get
                Return Me
            End Get
        End Property

        Public Property ListFillRange As String Implements IControlFormat.ListFillRange
        Public Property LinkedCell As String Implements IControlFormat.LinkedCell
        Public Property DropDownLines As Integer Implements IControlFormat.DropDownLines

        Public Property ListIndex As Integer Implements IControlFormat.ListIndex
            Get
                Return Index
            End Get
            Set(value As Integer)
                Index = value
                If LinkedCell <> "" Then Sheet.Range(LinkedCell).Value = value + 1
            End Set
        End Property

        ''' <summary>The texts of the list's cells.</summary>
        Friend Function ListItems() As String()
            If ListFillRange = "" Then Return New String() {}
            Return Sheet.Range(ListFillRange).Cells().Select(Function(c) c.GetFormattedString()).ToArray()
        End Function
    End Class

End Namespace
