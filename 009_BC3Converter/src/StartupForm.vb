' Converts a FIEBDC (.bc3) budget file into a spreadsheet built from an xlsx template, and saves
' that workbook as xlsx on request. Opening a file loads its raw lines into ListBox1, which then
' serves as the shared source for every parsing pass. ConvertFIEBDCDataToWorkbook copies ~V and ~K
' records into fixed cells and builds the TreeView hierarchy from ~D records, while FillTexts and
' FillArticles index ~T and ~C records by code. FillInWBS then walks the tree to lay out the
' Descomposición sheet, so it has to run after both the tree and the article dictionary exist.
' CloseGroups inserts subtotal rows whenever that walk moves back up the hierarchy.
Imports SpreadsheetGear

Public Class StartupForm
    ''' <summary>
    ''' Fields of one ~C record, stored in DictionaryOfArticles under its code; FillArticles fills
    ''' Unit, Text, Price and TypeOfArticle.
    ''' </summary>
    Public Structure Article
        Public Unit As String
        Public Text As String
        Public Price As Double
        Public TheDate As DateTime
        Public TypeOfArticle As String
    End Structure

    ''' <summary>
    ''' Values of one code\factor\efficiency triplet from a ~D record, used to build the node text
    ''' and tooltip.
    ''' </summary>
    Public Structure Chapter
        Public Text As String
        Public Factor As Double
        Public Efficiency As Double
    End Structure

    ''' <summary>
    ''' Filled by FillArticles and read by FillInWBS through each tree node's Tag, so a lookup only
    ''' hits when the ~D code equals the ~C code before its first backslash.
    ''' </summary>
    Private DictionaryOfArticles As New Dictionary(Of String, Article)
    ''' <summary>
    ''' Maps each ~T code to its text; cleared and rebuilt on every file open.
    ''' </summary>
    Private DictionaryOfTexts As New Dictionary(Of String, String)
    ''' <summary>
    ''' Argument separator spliced into the ROUND and SUMIF formulas in CloseGroups, taken from the
    ''' current culture.
    ''' </summary>
    Private ListSeparator As String = Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator

    Private Sub OpenFIEBDCFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenFIEBDCFileToolStripMenuItem.Click
        Dim openFileDialog1 As New OpenFileDialog()
        openFileDialog1.Filter = "FIEBDC files (*.bc3)|*.bc3"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.RestoreDirectory = False
        openFileDialog1.CheckPathExists = True
        openFileDialog1.CheckFileExists = True
        openFileDialog1.AddExtension = False
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim theReader As IO.StreamReader = Nothing
            Me.ListBox1.SuspendLayout()
            Me.TreeView1.SuspendLayout()
            Try
                'Read the BC3 file line by line into the raw data list
                Dim theEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
                theReader = New IO.StreamReader(openFileDialog1.FileName, theEncoding)
                ListBox1.Items.Clear()
                Do While Not theReader.EndOfStream
                    ListBox1.Items.Add(theReader.ReadLine())
                Loop
                Me.WorkbookView1.ActiveWorkbookSet.BackgroundCalculation = False
                ' The previous workbook is closed and a fresh copy of the template beside the
                ' executable is opened, so each conversion starts from the template's sheets,
                ' which later steps look up by name.
                Me.WorkbookView1.ActiveWorkbook.Close()
                Me.WorkbookView1.ActiveWorkbookSet.Workbooks.Open(System.Windows.Forms.Application.StartupPath + "\FIEBDC.xlsx")

                ' Order matters: the tree must exist and DictionaryOfArticles must be filled
                ' before FillInWBS reads them. Any failure, such as a missing field or a repeated
                ' code, ends in the Catch below and leaves the workbook partly filled.
                ConvertFIEBDCDataToWorkbook()
                FillTexts()
                FillArticles()
                FillInWBS()
                TreeView1.ExpandAll()
            Catch Ex As Exception
                MsgBox("An error occured: " + Ex.Message, MsgBoxStyle.Critical, "Cannot read from file!")
            Finally
                ' Runs on success and failure alike, so the file is closed and layout resumed.
                If Not IsNothing(theReader) Then theReader.Close()
                Me.ListBox1.ResumeLayout()
                Me.TreeView1.ResumeLayout()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Indexes ~T records as code (field 1) to text (field 2); a repeated code makes Dictionary.Add
    ''' throw, which aborts the whole load through the caller's Catch.
    ''' </summary>
    Private Sub FillTexts()
        DictionaryOfTexts.Clear()
        For i As Integer = 0 To Me.ListBox1.Items.Count - 1
            If Strings.Left(CStr(Me.ListBox1.Items(i)), 3) = "~T|" Then
                Dim tmp() As String = Split(CStr(Me.ListBox1.Items(i)), "|")
                DictionaryOfTexts.Add(tmp(1), tmp(2))
            End If
        Next i
    End Sub
    Private Sub FillArticles()
        'Parse article records and add to the dictionary
        DictionaryOfArticles.Clear()
        For i As Integer = 0 To Me.ListBox1.Items.Count - 1
            If Strings.Left(CStr(Me.ListBox1.Items(i)), 3) = "~C|" Then
                Dim tmp() As String = Split(CStr(Me.ListBox1.Items(i)), "|")
                Dim tmpArticle As New Article
                ' Only the part of field 1 before the first backslash is the key, e.g. "C01\X" is
                ' stored as "C01"; Price likewise uses field 4 up to its first backslash. A record
                ' with fewer than seven fields, or a repeated code, throws and aborts the load.
                Dim tmpCode As String = Split(tmp(1), "\")(0).Trim
                tmpArticle.Unit = tmp(2).Trim
                tmpArticle.Text = tmp(3).Trim
                Dim tmpPrice As String = Split(tmp(4), "\")(0)
                tmpArticle.Price = ConvertToDouble(tmpPrice)
                Dim tmpDate As String = Split(tmp(5), "\")(0)
                tmpArticle.TypeOfArticle = tmp(6).Trim
                DictionaryOfArticles.Add(tmpCode, tmpArticle)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Writes one row per tree node, in pre-order, to Descomposición starting at zero-based row 4,
    ''' and inserts subtotal rows through CloseGroups whenever the level drops. Cell indices are
    ''' zero-based (column 26 is AA, 33 is AH), while the A1 formulas use Row + 1.
    ''' </summary>
    Private Sub FillInWBS()
        'Build a list for the full WBS (same as tree view)
        Dim NodeList As List(Of TreeNode) = GetChildren(Me.TreeView1.Nodes(0))
        '   Add its children as well
        Dim Row As Integer = 4
        ' Recalculation is suspended while cells and formulas are written, then done once in full
        ' at the end.
        Me.WorkbookView1.ActiveWorkbookSet.Calculation = Calculation.Manual
        ' LevelRowMapping(level) holds the row of the most recent node at that level, which is the
        ' header row CloseGroups totals; levels above 100 would overrun it.
        Dim LevelRowMapping(100) As Integer
        Dim PreviousLevel As Integer = 0
        For Each TheNode As TreeNode In NodeList
            With Me.WorkbookView1.ActiveWorkbook.Worksheets("Descomposición")
                Dim SplitPath() As String = Split(TheNode.FullPath, "\")
                ' Level counts path segments including the root, so a top-level chapter under Main
                ' Node is level 2 and column A receives 1.
                Dim CurrentLevel As Integer = SplitPath.Length
                Dim tmpFactor As Double, tmpEfficiency As Double
                ' Must run before this node's row is written, so the totals for groups that ended
                ' with the previous node land directly under their last child.
                CloseGroups(PreviousLevel, CurrentLevel, Row, LevelRowMapping)

                LevelRowMapping(CurrentLevel) = Row
                .Cells(Row, 0).Value = CurrentLevel - 1
                Dim ChapterNode As Boolean = False
                ' A "#" in the node text marks a chapter; a node without "#" but with children is
                ' a line item (Partida); leaves get neither label in column AB.
                If TheNode.Text.Contains("#") Then
                    .Cells(Row, 27).Value = "Capítulo"
                    .Cells(Row, 26, Row, 33).Font.Bold = True
                    .Cells(Row, 26, Row, 33).Interior.Color = Colors.Linen
                    .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continuous
                    .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continuous
                    .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
                    .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
                    .Cells(Row, 26, Row, 28).Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.Continuous
                    ChapterNode = True
                ElseIf TheNode.Nodes.Count > 0 Then 'Children exist
                    .Cells(Row, 27).Value = "Partida"
                End If
                Dim tmpText As String = TheNode.Text.Replace("#", "")
                .Cells(Row, 26).Value = tmpText

                Dim tmpArray() As String
                ' The tooltip built in ConvertFIEBDCDataToWorkbook reads "Factor: f Rendimiento:
                ' e"; removing the first label and splitting on the second leaves f and e, both
                ' formatted and parsed with the current culture so they round-trip.
                tmpArray = Split(TheNode.ToolTipText.Replace("Factor:", ""), "Rendimiento:")
                tmpFactor = CDbl(tmpArray(0).Trim)
                tmpEfficiency = CDbl(tmpArray(1).Trim)
                .Cells(Row, 30).Value = tmpEfficiency
                .Cells(Row, 31).Value = tmpFactor
                ' The node text also goes into a column chosen by depth: level 2 into column B
                ' (index 1), level 3 into C, and so on.
                .Cells(Row, UBound(SplitPath, 1)).Value = TheNode.Text 'Ubound Nivel
                If ChapterNode Then
                    .Cells(Row, UBound(SplitPath, 1) + 16).Value = "X" '38 Capítulo/partida
                Else
                    .Cells(Row, 25).Value = "X"
                End If

                ' Tag holds the raw code from the ~D record, so the lookup succeeds only when it
                ' matches a ~C key exactly.
                If DictionaryOfArticles.ContainsKey(TheNode.Tag) Then
                    .Cells(Row, 28).Value = DictionaryOfArticles(TheNode.Tag).Text
                    .Cells(Row, 29).Value = DictionaryOfArticles(TheNode.Tag).Unit
                    .Cells(Row, 32).Value = DictionaryOfArticles(TheNode.Tag).Price
                End If
                ' The + operator turns 1.ToString back into a number, so (Row + 1.ToString) yields
                ' the 1-based row; e.g. zero-based row 4 gives =AG5*AF5*AE5, price times factor
                ' times efficiency.
                .Cells(Row, 33).Formula = "=AG" & (Row + 1.ToString) & "*AF" & (Row + 1.ToString) & _
                    "*AE" & (Row + 1.ToString)
                PreviousLevel = CurrentLevel
                Row += 1
            End With
        Next TheNode
        ' After the last node the groups still open close as if another first-level chapter
        ' (level 2) followed, so the last chapter gets its total too.
        CloseGroups(PreviousLevel, 2, Row, LevelRowMapping)
        Me.WorkbookView1.ActiveWorkbookSet.CalculateFull()
        Me.WorkbookView1.ActiveWorkbookSet.Calculation = Calculation.Automatic
    End Sub
    ''' <summary>
    ''' When the level drops from PreviousLevel to CurrentLevel, writes one total row per closed
    ''' group, innermost first, and advances the caller's Row past them. For t from PreviousLevel
    ''' down to CurrentLevel + 1, the closed group is headed at LevelRowMapping(t - 1) and its
    ''' direct children sit at level t; e.g. going from 4 to 2 totals the level-3 header, then the
    ''' level-2 header.
    ''' </summary>
    Private Sub CloseGroups(PreviousLevel As Integer, CurrentLevel As Integer, ByRef Row As Integer, LevelRowMapping() As Integer)
        With Me.WorkbookView1.ActiveWorkbook.Worksheets("Descomposición")
            If CurrentLevel < PreviousLevel Then
                For t As Integer = PreviousLevel To CurrentLevel + 1 Step -1
                    ' The total row copies unit, efficiency, factor and the column A level value
                    ' from its header.
                    .Cells(Row, 29).Value = .Cells(LevelRowMapping(t - 1), 29).Value
                    .Cells(Row, 31).Value = .Cells(LevelRowMapping(t - 1), 31).Value
                    .Cells(Row, 30).Value = .Cells(LevelRowMapping(t - 1), 30).Value
                    .Cells(Row, 0).Value = .Cells(LevelRowMapping(t - 1), 0).Value
                    .Cells(Row, 33).Formula = "=ROUND(AG" & (Row + 1.ToString) & "*AF" & (Row + 1.ToString) & _
                    "*AE" & (Row + 1.ToString) & ListSeparator & "2)"
                    ' Sums AH over the rows between header and total whose column A equals t - 1,
                    ' i.e. direct children; deeper rows carry larger values. The range starts at
                    ' the row after the header and ends at Row, which as a 1-based number is the
                    ' row just above the total. A nested group counts through its total row,
                    ' because that row took over the nested header's column A value.
                    .Cells(Row, 32).Formula = "=ROUND(SUMIF(A" & (LevelRowMapping(t - 1) + 2.ToString) & ":A" & Row.ToString & ListSeparator & (t - 1.ToString) & _
                    ListSeparator & "AH" & (LevelRowMapping(t - 1) + 2.ToString) & ":AH" & Row.ToString & ")" & ListSeparator & "2)"

                    .Cells(Row, 26, Row, 33).Font.Color = Colors.Red
                    .Cells(Row, 26, Row, 33).Font.Bold = True
                    .Cells(Row, 28).Value = "Total: " & .Cells(LevelRowMapping(t - 1), 26).Value
                    .Cells(Row, 28).HorizontalAlignment = HAlign.Right

                    'Don't repeat results on item row after total row
                    .Cells(LevelRowMapping(t - 1), 31).Value = Nothing
                    .Cells(LevelRowMapping(t - 1), 32).Value = Nothing
                    .Cells(LevelRowMapping(t - 1), 33).Value = Nothing
                    ' Clearing column A takes the header out of any enclosing SUMIF, so its amount
                    ' is counted once, through its total row.
                    .Cells(LevelRowMapping(t - 1), 0).Value = Nothing
                    ' Line-item groups get column AI set to 1 on the header and 2 on each
                    ' component row, and column AJ set to 1 or to the component's efficiency (AE);
                    ' chapter totals get gray, blue and bold styling instead.
                    If .Cells(LevelRowMapping(t - 1), 27).Text = "Partida" Then
                        .Cells(LevelRowMapping(t - 1), 28).Font.Bold = True
                        'Mark count and description column
                        .Cells(LevelRowMapping(t - 1), 34).Value = 1
                        .Cells(LevelRowMapping(t - 1), 35).Value = 1
                        For r As Integer = LevelRowMapping(t - 1) + 1 To Row - 1
                            .Cells(r, 34).Value = 2
                            .Cells(r, 35).Value = .Cells(r, 30).Value
                        Next r
                        'Outline and format total row
                        .Cells(LevelRowMapping(t - 1), 26, Row, 33).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continuous
                        .Cells(LevelRowMapping(t - 1), 26, Row, 33).Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continuous
                        .Cells(LevelRowMapping(t - 1), 26, Row, 33).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
                        .Cells(LevelRowMapping(t - 1), 26, Row, 33).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
                        .Cells(LevelRowMapping(t - 1), 26, Row, 33).Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.Continuous

                        .Cells(LevelRowMapping(t - 1), 26, LevelRowMapping(t - 1), 33).Interior.Color = Colors.Ivory
                        .Cells(LevelRowMapping(t - 1) + 1, 26, Row - 1, 33).Interior.Color = Colors.White
                        .Cells(Row, 26, Row, 33).Interior.Color = Colors.Ivory
                    Else
                        .Cells(Row, 26, Row, 33).Interior.Color = Colors.LightGray
                        .Cells(Row, 26, Row, 33).Font.Bold = True
                        .Cells(Row, 26, Row, 33).Font.Color = Colors.Blue
                        .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continuous
                        .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continuous
                        .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continuous
                        .Cells(Row, 26, Row, 33).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
                        .Cells(Row, 28, Row, 33).Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.Continuous
                    End If
                    ' Each total takes a row, so later totals and the caller's next node move down
                    ' by one.
                    Row += 1
                Next t
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns every descendant of parentNode in pre-order (parent before its children, siblings in
    ''' tree order), without parentNode itself; FillInWBS relies on this order to detect where a
    ''' group ends.
    ''' </summary>
    Public Function GetChildren(parentNode As TreeNode) As List(Of TreeNode)
        Dim childNodes As List(Of TreeNode) = New List(Of TreeNode)()
        GetAllChildren(parentNode, childNodes)
        Return childNodes
    End Function

    Public Sub GetAllChildren(parentNode As TreeNode, nodes As List(Of TreeNode))
        For Each node As TreeNode In parentNode.Nodes
            nodes.Add(node)
            GetAllChildren(node, nodes)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the tree under a single root "Main Node" and copies ~V and ~K fields into fixed
    ''' cells; ~C and ~T records are read later by FillArticles and FillTexts.
    ''' </summary>
    Private Sub ConvertFIEBDCDataToWorkbook()
        Me.TreeView1.Nodes.Clear()
        Me.TreeView1.Nodes.Add("Main Node")
        For i As Integer = 0 To ListBox1.Items.Count - 1
            Dim tmpLine As String = ListBox1.Items(i)
            Dim tmpArray() As String = Split(tmpLine, "|")
            Select Case Strings.Left(tmpLine, 3)
                Case "~V|" 'Property and version
                    With WorkbookView1.ActiveWorkbook.Worksheets("Propiedad y versión")
                        ' ~V fields from 1 onward go to C1001..C1009 in A1 notation; fields past
                        ' the ninth are dropped.
                        Dim Row As Integer = 1001
                        For j As Integer = 1 To tmpArray.Length - 1
                            .Cells("C" + Row.ToString).Value = tmpArray(j)
                            Row += 1
                            If Row > 1009 Then Exit For
                        Next j
                    End With

                Case "~K|" 'Coefficients

                    ' The first three backslash lists of ~K go to C1002..C1010 (9 cells),
                    ' C1012..C1016 (5) and C1018..C1032 (15); the fourth, when present, goes to
                    ' C1034..C1054 (21). A ~K record with fewer than four fields throws when
                    ' tmpArray(3) is read.
                    With WorkbookView1.ActiveWorkbook.Worksheets("Coeficientes")
                        Dim tmpSubArray() As String = Split(tmpArray(1), "\")
                        Dim j As Integer = 0, Row As Integer = 1002
                        For j = 0 To tmpSubArray.Length - 1
                            .Cells("C" + Row.ToString).Value = tmpSubArray(j)
                            Row += 1
                            If Row > 1010 Then Exit For
                        Next j
                        tmpSubArray = Split(tmpArray(2), "\")
                        j = 0 : Row = 1012
                        For j = 0 To tmpSubArray.Length - 1
                            .Cells("C" + Row.ToString).Value = tmpSubArray(j)
                            Row += 1
                            If Row > 1016 Then Exit For
                        Next j
                        tmpSubArray = Split(tmpArray(3), "\")
                        j = 0 : Row = 1018
                        For j = 0 To tmpSubArray.Length - 1
                            .Cells("C" + Row.ToString).Value = tmpSubArray(j)
                            Row += 1
                            If Row > 1032 Then Exit For
                        Next j
                        If UBound(tmpArray) >= 4 Then
                            tmpSubArray = Split(tmpArray(4), "\")
                            j = 0 : Row = 1034
                            For j = 0 To tmpSubArray.Length - 1
                                .Cells("C" + Row.ToString).Value = tmpSubArray(j)
                                Row += 1
                                If Row > 1054 Then Exit For
                            Next j
                        End If
                    End With

                Case "~C|" 'Article record

                Case "~T|" 'Text record

                Case "~Y|"

                Case "~P"

                Case "~M|"

                Case "~L|"

                Case "~G|"

                Case "~D|" 'Decomposition record
                    'Add all nodes on level 1 (Obras Incorporadas)
                    Dim ThisWorksheet As IWorksheet = Me.WorkbookView1.ActiveWorkbook.Worksheets("Descomposición")
                    ' The parent is searched among existing nodes by raw code, so a ~D record only
                    ' nests under a node created by an earlier ~D line; if none is found, as for
                    ' the first record, its children become first-level chapters under the root.
                    Dim ThisID As String = tmpArray(1)
                    Dim tmpNode As TreeNode = Nothing
                    For Each TheNode As TreeNode In Me.TreeView1.Nodes
                        tmpNode = FromID(ThisID, TheNode)
                        If Not IsNothing(tmpNode) Then Exit For
                    Next TheNode
                    If Not IsNothing(tmpNode) Then
                        'Add children of node
                        Dim subArray() As String = Split(tmpArray(2), "\")
                        ' Field 2 is a list of code\factor\efficiency triplets; an empty code,
                        ' such as the one after the trailing backslash in "A\1\2\", is skipped.
                        ' Factor defaults to 1 and efficiency to 0 when blank.
                        For j As Integer = 0 To subArray.Length - 1 Step 3
                            If subArray(j) <> "" Then
                                Dim TheChapter As New Chapter
                                TheChapter.Text = RemoveTrailingZerosAndHash(subArray(j))
                                TheChapter.Factor = ConvertToDouble(subArray(j + 1), 1.0)
                                TheChapter.Efficiency = ConvertToDouble(subArray(j + 2), 0)
                                ' The node shows the cleaned code while Tag keeps the raw one,
                                ' which FromID and the article lookup compare against.
                                Dim tmpChildNode As TreeNode = tmpNode.Nodes.Add(TheChapter.Text)
                                tmpChildNode.ToolTipText = "Factor: " + Format(TheChapter.Factor, "0.00000000") + " Rendimiento: " + Format(TheChapter.Efficiency, "0.00000000")
                                tmpChildNode.Tag = subArray(j)
                            End If
                        Next j
                    Else
                        'Add children as level 1
                        Dim subArray() As String = Split(tmpArray(2), "\")
                        For j As Integer = 0 To subArray.Length - 1 Step 3
                            If subArray(j) <> "" Then
                                Dim TheChapter As New Chapter
                                TheChapter.Text = RemoveTrailingZerosAndHash(subArray(j))
                                TheChapter.Factor = ConvertToDouble(subArray(j + 1), 1.0)
                                TheChapter.Efficiency = ConvertToDouble(subArray(j + 2), 0)
                                Dim tmpChildNode As TreeNode = Me.TreeView1.Nodes(0).Nodes.Add(TheChapter.Text)
                                tmpChildNode.ToolTipText = "Factor: " + Format(TheChapter.Factor, "0.00000000") + " Rendimiento: " + Format(TheChapter.Efficiency, "0.00000000")
                                tmpChildNode.Tag = subArray(j)
                            End If
                        Next j
                    End If
            End Select
        Next i
    End Sub

    ''' <summary>
    ''' An empty string returns DefaultValue. Otherwise the first "." and then the first "," are
    ''' each replaced with the current culture's decimal separator before CDbl, so "12.50" parses as
    ''' 12.5 under both "." and "," cultures.
    ''' </summary>
    Private Function ConvertToDouble(ByVal PassedString As String, Optional ByVal DefaultValue As Double = 0.0) As Double
        'Converts passed string to double value.
        'Copes with either decimal separator in the source numbers.
        If PassedString = "" Then
            ConvertToDouble = DefaultValue
        Else
            Dim DecimalSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            If InStr(PassedString, ".") > 0 Then 'decimal point
                Mid(PassedString, InStr(PassedString, "."), Integer.MaxValue) = DecimalSeparator
            End If
            If InStr(PassedString, ",") > 0 Then 'decimal point
                Mid(PassedString, InStr(PassedString, ","), Integer.MaxValue) = DecimalSeparator
            End If
            ConvertToDouble = CDbl(PassedString)
        End If
    End Function
    ''' <summary>
    ''' Depth-first search below RootNode, which is itself not compared, returning the first node
    ''' whose Tag equals itemId, or Nothing; with repeated codes the one met first in pre-order
    ''' wins.
    ''' </summary>
    Private Function FromID(ByVal itemId As String, ByVal RootNode As TreeNode) As TreeNode
        'Recurse thru all nodes, starting with RootNode
        'find node with Tag = ItemId

        For Each ChildNode As TreeNode In RootNode.Nodes
            If ChildNode.Tag = itemId Then
                Return ChildNode
            Else
                Dim tmpNode As TreeNode = FromID(itemId, ChildNode)
                If Not IsNothing(tmpNode) Then Return tmpNode
            End If
        Next ChildNode
        Return Nothing
    End Function
    ''' <summary>
    ''' The recursive call never returns Nothing, so the loop returns on the first child; the result
    ''' is the node reached by following first children down to a leaf, or RootNode itself when it
    ''' has no children.
    ''' </summary>
    Private Function GetSubNodes(ByVal RootNode As TreeNode) As TreeNode
        'if top level node has no sub-nodes, return top node
        'else recurse thru first sub-node

        For Each ChildNode As TreeNode In RootNode.Nodes
            Dim tmpNode As TreeNode = GetSubNodes(ChildNode)
            If Not IsNothing(tmpNode) Then Return tmpNode
        Next ChildNode

        'no more children, exit
        Return RootNode
    End Function
    ''' <summary>
    ''' Only codes ending in "#" change: every "#" is removed, each dot-separated part goes through
    ''' CInt, which drops leading zeros, parts CInt rejects are silently left out, and one "#" is
    ''' appended; e.g. "01.002#" gives "1.2#".
    ''' </summary>
    Private Function RemoveTrailingZerosAndHash(ByVal PassedString As String) As String
        If PassedString.EndsWith("#") Then
            PassedString = PassedString.Replace("#", "")
            Dim tmpArray() As String = Split(PassedString, ".")
            Dim Result As String = ""
            For i As Integer = 0 To tmpArray.Length - 1
                Dim tmpValue As Integer = 0
                If tmpArray(i) <> "" Then
                    Try
                        tmpValue = CInt(tmpArray(i))
                        Result += "." + tmpValue.ToString
                    Catch Ex As Exception
                    End Try
                End If
            Next i
            If Len(Result) > 0 Then
                ' Drops the leading dot the loop puts before the first part.
                Result = Mid(Result, 2, Len(Result) - 1)
            End If
            Return Result + "#"
        Else
            Return PassedString
        End If
    End Function
    ''' <summary>
    ''' Saves the active workbook, as filled by the last conversion, in OpenXML format to the chosen
    ''' path.
    ''' </summary>
    Private Sub CreateQDVFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CreateQDVFileToolStripMenuItem.Click
        Dim saveFileDialog1 As New SaveFileDialog()
        saveFileDialog1.Filter = "xlsx files (*.xlsx)|*.xlsx"
        saveFileDialog1.FilterIndex = 1
        saveFileDialog1.RestoreDirectory = False
        saveFileDialog1.CheckPathExists = True
        saveFileDialog1.CheckFileExists = False
        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            Me.WorkbookView1.ActiveWorkbook.SaveAs(saveFileDialog1.FileName, FileFormat.OpenXMLWorkbook)
            MsgBox("File has been saved!")
        End If
    End Sub
End Class
