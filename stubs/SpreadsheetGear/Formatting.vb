' Stand-in for the spreadsheet engine's cell formatting (font, interior, borders), set on the
' ClosedXML range's style.
Namespace SpreadsheetGear

    ''' <summary>
    ''' Fewer indexes than the engine has, which also offers inside vertical and diagonal borders.
    ''' </summary>
    Public Enum BordersIndex
        EdgeLeft
        EdgeTop
        EdgeBottom
        EdgeRight
        InsideHorizontal
    End Enum

    Public Enum LineStyle
        None
        Continuous
    End Enum

    Public Interface IFont
        ''' <summary>
        ''' Write-only here, whereas the engine's font and interior also let their colour and
        ''' boldness be read back.
        ''' </summary>
        WriteOnly Property Color As Color
        WriteOnly Property Bold As Boolean
    End Interface

    Public Interface IInterior
        WriteOnly Property Color As Color
    End Interface

    Public Interface IBorders
        Default ReadOnly Property Item(index As BordersIndex) As IBorder
    End Interface

    Public Interface IBorder
        WriteOnly Property LineStyle As LineStyle
    End Interface

    Friend Class Font
        Implements IFont

        Private ReadOnly XlFont As IXLFont

        Friend Sub New(xlFont As IXLFont)
            Me.XlFont = xlFont
        End Sub

        Public WriteOnly Property Color As Color Implements IFont.Color
            Set(value As Color)
                XlFont.FontColor = value.ToXLColor()
            End Set
        End Property

        Public WriteOnly Property Bold As Boolean Implements IFont.Bold
            Set(value As Boolean)
                XlFont.Bold = value
            End Set
        End Property
    End Class

    Friend Class Interior
        Implements IInterior

        Private ReadOnly XlFill As IXLFill

        Friend Sub New(xlFill As IXLFill)
            Me.XlFill = xlFill
        End Sub

        Public WriteOnly Property Color As Color Implements IInterior.Color
            Set(value As Color)
                XlFill.PatternType = XLFillPatternValues.Solid
                XlFill.BackgroundColor = value.ToXLColor()
            End Set
        End Property
    End Class

    Friend Class Borders
        Implements IBorders

        Private ReadOnly XlRange As IXLRange

        Friend Sub New(xlRange As IXLRange)
            Me.XlRange = xlRange
        End Sub

        Default Public ReadOnly Property Item(index As BordersIndex) As IBorder Implements IBorders.Item
            Get
                Return New Border(XlRange, index)
            End Get
        End Property
    End Class

    ' An edge is the border on that side of the range's outer cells; the inside horizontal
    ' lines are the bottom borders of every row but the last.
    Friend Class Border
        Implements IBorder

        Private ReadOnly XlRange As IXLRange
        Private ReadOnly Index As BordersIndex

        Friend Sub New(xlRange As IXLRange, index As BordersIndex)
            Me.XlRange = xlRange
            Me.Index = index
        End Sub

        Public WriteOnly Property LineStyle As LineStyle Implements IBorder.LineStyle
            Set(value As LineStyle)
                ' Continuous always becomes a thin line here, since this border has no weight to
                ' set.
                Dim style As XLBorderStyleValues = If(value = SpreadsheetGear.LineStyle.Continuous, XLBorderStyleValues.Thin, XLBorderStyleValues.None)
                Select Case Index
                    Case BordersIndex.EdgeLeft : XlRange.FirstColumn().Style.Border.LeftBorder = style
                    Case BordersIndex.EdgeRight : XlRange.LastColumn().Style.Border.RightBorder = style
                    Case BordersIndex.EdgeTop : XlRange.FirstRow().Style.Border.TopBorder = style
                    Case BordersIndex.EdgeBottom : XlRange.LastRow().Style.Border.BottomBorder = style
                    Case BordersIndex.InsideHorizontal
                        If XlRange.RowCount() > 1 Then XlRange.Rows(1, XlRange.RowCount() - 1).Style.Border.BottomBorder = style
                End Select
            End Set
        End Property
    End Class

End Namespace
