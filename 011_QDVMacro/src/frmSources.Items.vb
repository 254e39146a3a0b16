' Lets the user sort items into one of six labelled categories or leave them unassigned, and sets
' up a parameter sheet of field lists and drop-down controls from an import workbook. Items are
' "kind|full name" strings collected either from the minute rows of WBS tasks or from overhead
' worksheets. Each item is stored in the hidden MyFirstListView, whose Tag holds a category number
' from 0 to 6. RefreshListView copies into ListView1 only the items whose Tag matches the current
' ComboBox1 choice, and the menu handlers retag the selected items through TagModified before
' refreshing. Isloading must be True while lists are rebuilt so that no refresh sees them half
' built.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Shapes

Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

    Dim modif As Boolean = False
    Dim Opening As Boolean = False
    ''' <summary>
    ''' While True, RefreshListView returns at once and the two radio handlers do nothing, so
    ''' ComboBox1 can be reset and the master list rebuilt without a redraw in between.
    ''' </summary>
    Dim Isloading As Boolean = False
    ''' <summary>
    ''' Holds entries of the form "KindID|FullName". One placeholder is added per SetOfField prefix,
    ''' then each pair found in the task minutes is added once.
    ''' </summary>
    Friend MinuteIDItem As New List(Of String)
    Friend OverheadIDItem As New List(Of String)
    ''' <summary>
    ''' Holds the prefixes of the filtered minute mnemonics, which are the text before the first
    ''' underscore. Both item builders append "_KindID" and "_FullName" to each prefix to form field
    ''' names.
    ''' </summary>
    Friend SetOfField As New List(Of String)
    ''' <summary>
    ''' Never placed on the form, this list is the master copy of every item. Its Tag is the only
    ''' record of which category an item belongs to.
    ''' </summary>
    Dim MyFirstListView As New ListView
    Private MyTaskList As New Dictionary(Of Integer, String)
    Dim Porte As Boolean = False
    Dim AllTree As Boolean = True
    Dim Coldecomp(6) As String
    ''' <summary>
    ''' Only indices 1 to 6 are filled, from named cells of WorkbookView2. They label both the menu
    ''' items and ComboBox1 entries 1 to 6.
    ''' </summary>
    Private TxtColdecomp(6) As String
    Dim UseRatio As Boolean = False
    Dim OneMore As Boolean = True
    Dim ErrorGoal As String = ""

    Sub New(ByVal _es As Qdv.UserApi.IEstimate, ByRef _Context As Qdv.UserApi.ICallingContext, ByRef PathImportExcelFile As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Isloading = True
        es = _es
        context = _Context
        WBS = es.CurrentVersion.Wbs
        ' The current version is recomputed before any field value or global variable is read
        ' below.
        es.CurrentVersion.ComputeAll(False, False)
        GlobalVariable = es.CurrentVersion.GlobalVariables
        PathUsed = GlobalVariable.GetVariableValue("SYS_FilePath")
        NameUsed = GlobalVariable.GetVariableValue("SYS_FileName")

        'Establissement de la liste des champs Mnemonic

        Dim MinuteFields As List(Of Qdv.UserApi.IColumnMapping)
        MinuteFields = es.MinutesColumnMappings
        Dim SourceFields As List(Of Qdv.UserApi.IColumnMapping) = MinuteFields.FindAll(AddressOf SourceFieldsIntoMinute)

        For Each Col As Qdv.UserApi.IColumnMapping In SourceFields
            ' InStr is 1-based, so subtracting 1 gives the 0-based position of the underscore. For
            ' example, "ABC_KindID" gives InStr 4 and Remove(3), which leaves "ABC". Each mnemonic
            ' is expected to contain an underscore.
            SetOfField.Add(Col.Mnemonic.Remove(InStr(Col.Mnemonic, "_") - 1))
        Next

        'valorisation de la liste par defaut et chargement des LISTVIEW
        ComboBox1.SelectedIndex = 0
        ' Every item collected at startup gets the category current after the reset, so all items
        ' start in the same bucket.
        Dim Category As Integer = SelectedComboList
        RemplirIdItemByMinute()
        RemplirIdItemByOverhead()
        For Each Entry As String In MinuteIDItem
            Dim str(1) As String
            ' Split on "|" gives the kind in element 0 and the full name in element 1, which
            ' become the item text and its only subitem.
            str = Entry.Split("|")
            Dim CurItem As New ListViewItem
            Dim CurItemSub As New ListViewItem.ListViewSubItem
            CurItem.Text = str(0)
            CurItem.Tag = Category
            CurItemSub.Text = str(1)
            CurItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {CurItemSub})
            MyFirstListView.Items.Add(CurItem)
        Next
        ' The flag is cleared before the refresh because RefreshListView does nothing while it is
        ' set.
        Isloading = False
        RefreshListView()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        'Chargement du TemplateFile
        Dim FileExcel As IO.FileInfo = New IO.FileInfo(PathImportExcelFile)
        ' When the import file is absent, no workbook, combo controls or category labels are
        ' loaded, and TxtColdecomp stays empty.
        If FileExcel.Exists = True Then

            Dim wbview As WorkbookView = Nothing
            Dim wb As IWorkbook
            Dim wballtree As IWorkbook
            Dim wbMacro As IWorkbook
            Dim wsheet As IWorksheet
            Dim wsheets As IWorksheets
            Dim wbw As IWorkbookWindowInfo
            Dim wsw As IWorksheetWindowInfo
            Dim ws As IWorksheet

            'loading and Protection of the wbview 
            WorkbookView1.GetLock()
            ' Both views are locked before their workbooks are swapped or edited, and the Finally
            ' block releases both even if loading throws.
            WorkbookView2.GetLock()
            Try
                wb = Factory.GetWorkbook(PathImportExcelFile, System.Globalization.CultureInfo.CurrentCulture)
                wbMacro = WorkbookView1.ActiveWorkbook
                wsheets = wbMacro.Worksheets
                ' The imported workbook replaces the one shown in WorkbookView1, and its sheets
                ' are protected so the imported data cannot be edited in the view.
                WorkbookView1.ActiveWorkbook = wb
                For Each wsheet In WorkbookView1.ActiveWorkbook.Worksheets
                    wsheet.Protect("a")
                Next
                wbw = WorkbookView2.ActiveWorkbookWindowInfo
                wballtree = WorkbookView2.ActiveWorkbook
                wsheet = WorkbookView2.ActiveWorksheet
                wsw = wsheet.WindowInfo
                ' Hiding scrollbars, tabs and headings makes WorkbookView2 show only its active
                ' sheet's cells.
                wbw.DisplayHorizontalScrollBar = False
                wbw.DisplayVerticalScrollBar = False
                wbw.DisplayWorkbookTabs = False
                wsw.DisplayHeadings = False

                'chargement de la PageList
                CreateCombobox()

                ' The six labels come from named cells on WorkbookView2's active sheet, and
                ' RefreshItemMenu later copies them onto the menu and ComboBox1.
                TxtColdecomp(1) = WorkbookView2.ActiveWorksheet.Cells("TxtCol1decomp").Text
                TxtColdecomp(2) = WorkbookView2.ActiveWorksheet.Cells("TxtCol2decomp").Text
                TxtColdecomp(3) = WorkbookView2.ActiveWorksheet.Cells("TxtCol3decomp").Text
                TxtColdecomp(4) = WorkbookView2.ActiveWorksheet.Cells("TxtCol4decomp").Text
                TxtColdecomp(5) = WorkbookView2.ActiveWorksheet.Cells("TxtCol5decomp").Text
                TxtColdecomp(6) = WorkbookView2.ActiveWorksheet.Cells("TxtCol6decomp").Text

                ' The parameter view starts disabled, with chkEdit cleared.
                chkEdit.Checked = False
                WorkbookView2.Enabled = False
            Finally
                WorkbookView1.ReleaseLock()
                WorkbookView2.ReleaseLock()
            End Try
            ' Runs after the locks are released. It needs TxtColdecomp filled above.
            RefreshItemMenu()
        End If

    End Sub

    ''' <summary>
    ''' Writes WBS mapping mnemonics and display names into columns B and H, minute mapping names
    ''' into C and I, and global variable names into D, starting at parametersRow. It then places
    ''' drop-down form controls over the sheet: 9 for WBS rows, 8 for minute rows and 4 for
    ''' variables. Each control is linked to a D cell, whose earlier value it restores.
    ''' </summary>
    Private Sub CreateCombobox()

        Dim idx As Integer
        Dim ws As IWorksheet = WorkbookView2.ActiveWorksheet
        Dim wsw As IWorksheetWindowInfo = ws.WindowInfo
        WorkbookView2.ActiveWorksheet.Range.Cells("SheetName").Formula = WorkbookView1.ActiveSheet.Name

        'create Label and ComboBox for wbview1
        Dim SourceFields As List(Of Qdv.UserApi.IColumnMapping) = WBS.ColumnMappings
        ' After a VB For loop ends, idx equals the count. With 5 mappings idx is 5, so the fill
        ' ranges built below end at parametersRow + 5, one row past the last name written.
        For idx = 0 To SourceFields.Count - 1
            WorkbookView2.ActiveWorksheet.Cells("B" + (parametersRow + idx).ToString()).Formula = SourceFields(idx).Mnemonic.ToString
            WorkbookView2.ActiveWorksheet.Cells("H" + (parametersRow + idx).ToString()).Formula = SourceFields(idx).DisplayName.ToString
        Next
        For i As Integer = 0 To 8

            ' Each control spans from column position 3 to 4 horizontally. It is two tenths of a
            ' row high, measured from row 4 + i to 4.2 + i.
            Dim TL As Double = wsw.ColumnToPoints(3)
            Dim TT As Double = wsw.RowToPoints(4 + i)

            Dim BR As Double = wsw.ColumnToPoints(4)
            Dim BT As Double = wsw.RowToPoints(4.2 + i)

            Dim w As Double = BR - TL
            Dim h As Double = BT - TT

            Dim shape As IShape = ws.Shapes.AddFormControl(FormControlType.ComboBox, TL, TT, w, h)

            Dim ctrlFmt As IControlFormat = shape.ControlFormat

            Dim combo As Integer = 0
            ' The linked cell is read before the control is linked to it, so the value saved in
            ' the workbook can be restored.
            Dim indexEnteredValue As Integer = WorkbookView2.ActiveWorksheet.Range.Cells("D" + (WBScomboRow + i).ToString()).Value

            ' CheckBox2 picks the display-name column (H) over the mnemonic column (B) as the list
            ' source. Both ranges start at the fixed row 50.
            If CheckBox2.Checked Then
                ctrlFmt.ListFillRange = ("H") + ((50).ToString) + (":H") + ((parametersRow + idx).ToString)
            Else
                ctrlFmt.ListFillRange = ("B") + ((50).ToString) + (":B") + ((parametersRow + idx).ToString)
            End If
            ctrlFmt.LinkedCell = "D" + (WBScomboRow + i).ToString()
            ctrlFmt.DropDownLines = 10
            Select Case i
                Case 0
                    combo = SourceFields.FindIndex(AddressOf CodeComboBox)
                    ' A stored value above 1 wins, so a stored 4 gives ListIndex 3. Otherwise the
                    ' default is the found index plus one: a match at index 2 gives 3, and no
                    ' match (FindIndex returns -1) gives 0.
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case 1
                    combo = SourceFields.FindIndex(AddressOf WbsComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case 2
                    combo = SourceFields.FindIndex(AddressOf ItemNameComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case 3
                    combo = SourceFields.FindIndex(AddressOf ItemDescComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case 8
                    combo = SourceFields.FindIndex(AddressOf QuantityComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                ' Rows without a predicate default to ListIndex 0 unless a value above 1 is
                ' already stored.
                Case Else
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, 0)
            End Select
        Next i

        'create Label and ComboBox for wbview2
        Dim MinuteFields As List(Of Qdv.UserApi.IColumnMapping)
        MinuteFields = es.MinutesColumnMappings
        For idx = 0 To MinuteFields.Count - 1
            WorkbookView2.ActiveWorksheet.Cells("C" + (parametersRow + idx).ToString()).Formula = MinuteFields(idx).Mnemonic.ToString
            WorkbookView2.ActiveWorksheet.Cells("I" + (parametersRow + idx).ToString()).Formula = MinuteFields(idx).DisplayName.ToString
        Next

        For j As Integer = 0 To 7

            Dim TL As Double = wsw.ColumnToPoints(3)
            Dim TT As Double = wsw.RowToPoints(16 + j)

            Dim BR As Double = wsw.ColumnToPoints(4)
            Dim BT As Double = wsw.RowToPoints(16.2 + j)

            Dim w As Double = BR - TL
            Dim h As Double = BT - TT

            Dim shape As IShape = ws.Shapes.AddFormControl(FormControlType.ComboBox, TL, TT, w, h)

            Dim ctrlFmt As IControlFormat = shape.ControlFormat


            Dim combo As Integer = 0
            Dim indexEnteredValue As Integer = WorkbookView2.ActiveWorksheet.Range.Cells("D" + (MinutesComboRow + j).ToString()).Value

            If CheckBox2.Checked Then
                ctrlFmt.ListFillRange = ("I") + ((50).ToString) + (":I") + ((parametersRow + idx).ToString)
            Else
                ctrlFmt.ListFillRange = ("C") + ((50).ToString) + (":C") + ((parametersRow + idx).ToString)
            End If
            ctrlFmt.LinkedCell = "D" + (MinutesComboRow + j).ToString()
            ctrlFmt.DropDownLines = 10
            Select Case j
                Case 0
                    combo = MinuteFields.FindIndex(AddressOf MinuteCodeComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case 1
                    combo = MinuteFields.FindIndex(AddressOf MinuteWbsComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case 2
                    combo = MinuteFields.FindIndex(AddressOf MinuteItemNameComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case 7
                    combo = MinuteFields.FindIndex(AddressOf MinuteQuantityComboBox)
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, combo + 1)
                Case Else
                    ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, 0)
            End Select
        Next j

        'create Label and ComboBox for variable
        Listvariables = GlobalVariable.GetGlobalVariableNames
        For idx = 0 To Listvariables.Count - 1
            WorkbookView2.ActiveWorksheet.Cells("D" + (parametersRow + idx).ToString()).Formula = Listvariables(idx).ToString
        Next
        For j As Integer = 0 To 3

            Dim TL As Double = wsw.ColumnToPoints(3)
            Dim TT As Double = wsw.RowToPoints(33 + j)

            Dim BR As Double = wsw.ColumnToPoints(4)
            Dim BT As Double = wsw.RowToPoints(33.2 + j)

            Dim w As Double = BR - TL
            Dim h As Double = BT - TT

            Dim shape As IShape = ws.Shapes.AddFormControl(FormControlType.ComboBox, TL, TT, w, h)

            Dim ctrlFmt As IControlFormat = shape.ControlFormat

            Dim indexEnteredValue As Integer = WorkbookView2.ActiveWorksheet.Range.Cells("D" + (GLVComboRow + j).ToString()).Value

            ctrlFmt.ListFillRange = ("D") + ((50).ToString) + (":D") + ((parametersRow + idx).ToString)
            ctrlFmt.LinkedCell = "D" + (GLVComboRow + j).ToString()
            ctrlFmt.DropDownLines = 10
            ' No default is searched for variables, so unset controls show list position 0.
            ctrlFmt.ListIndex = If((indexEnteredValue > 1), indexEnteredValue - 1, 0)
        Next j

    End Sub

    ''' <summary>
    ''' Rebuilds OverheadIDItem from the overhead workbook while holding its lock. Only sheets whose
    ''' IV2 cell reads MATERIAL or WORKFORCE, and whose name does not contain "Template", are
    ''' scanned.
    ''' </summary>
    Private Sub RemplirIdItemByOverhead()
        OverheadIDItem.Clear()
        es.CurrentVersion.Overhead.GetLockOnWorkbook()
        Try
            Dim OvHead As IWorkbook = es.CurrentVersion.Overhead.GetWorkbook
            Dim OvHeadPageSheet As New List(Of String)
            Dim NonEmptyRowMaterial As New List(Of Integer)
            Dim NonEmptyRowPerson As New List(Of Integer)

            For Each osheet As IWorksheet In OvHead.Worksheets
                If (osheet.Cells("IV2").Text = "MATERIAL" Or osheet.Cells("IV2").Text = "WORKFORCE") AndAlso Not osheet.Name.Contains("Template") Then
                    OvHeadPageSheet.Add(osheet.Name)
                End If
            Next

            For Each col As String In SetOfField
                ' The placeholders match those in RemplirIdItemByMinute, so both sources offer the
                ' same unassigned entries first.
                OverheadIDItem.Add(col + " non spécifiés|" + col + " non spécifiés")
            Next

            For Each oSheetName In OvHeadPageSheet
                Dim FieldPresence As Integer = 0
                Dim osheet As IWorksheet = OvHead.Worksheets(oSheetName)
                ' Scanning stops at row 250 or at the first row whose IV cell reads "TOTAL CORE
                ' ESTIMATE", whichever comes first.
                For j As Integer = 13 To 250
                    If osheet.Cells("IV" & j).Text = "TOTAL CORE ESTIMATE" Then Exit For
                    ' Row j is kept only when Val of its IV cell is at least Val of the next
                    ' row's, column A is not empty, and the pair is new. For example, IV values 2
                    ' then 3 skip the row, and 3 then 1 keep it. Non-numeric text counts as 0
                    ' under Val.
                    If Val(osheet.Cells("IV" & j).Text) >= Val(osheet.Cells("IV" & j + 1).Text) AndAlso osheet.Cells("A" & j).Text <> "" AndAlso Not OverheadIDItem.Contains(osheet.Cells("A" & j).Text + "|" + osheet.Cells("B" & j).Text) Then
                        OverheadIDItem.Add(osheet.Cells("A" & j).Text + "|" + osheet.Cells("B" & j).Text)
                    End If
                Next
            Next

        Catch ex As Exception
            ' On an error, the entries gathered so far stay in the list, and the Finally block
            ' still releases the workbook lock.
            MsgBox("error: " + ex.ToString)
        Finally
            es.CurrentVersion.Overhead.ReleaseLockOnWorkbook()
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds MinuteIDItem by reading every minute row of each task returned by GetTasksForScope.
    ''' For each row and each prefix, it takes the prefix_KindID and prefix_FullName values.
    ''' </summary>
    Private Sub RemplirIdItemByMinute()
        MinuteIDItem.Clear()
        Dim surname As String = ""
        Dim tasks As List(Of Qdv.UserApi.ITask) = WBS.GetTasksForScope("", True)
        Dim cpt As Integer = 0

        For Each col As String In SetOfField
            MinuteIDItem.Add(col + " non spécifiés|" + col + " non spécifiés")
        Next

        For Each eachtask As Qdv.UserApi.ITask In tasks
            Dim wbsDepth As Integer = eachtask.DepthLevel

            Dim IsaTask As Boolean = eachtask.GetFieldValue("WBS_IsATask", Qdv.UserApi.PositionInWbsBranch.Current)
            Dim IsAnOption As Integer = eachtask.GetFieldValue("WBS_IsOptional", Qdv.UserApi.PositionInWbsBranch.Current)

            ' Only tasks whose WBS_IsATask field is true contribute rows.
            If IsaTask Then
                Dim minuterowscount As Integer = eachtask.Minute.GetRowsCount
                ' Minute rows are read with 1-based indices from 1 up to GetRowsCount.
                For i As Integer = 1 To minuterowscount
                    For Each col As String In SetOfField
                        Dim FieldIDKind As String = col + "_KindID"
                        Dim FieldIDFullName As String = col + "_FullName"

                        Dim KindID As String = eachtask.Minute.GetFieldValue(i, FieldIDKind)
                        Dim FullName As String = eachtask.Minute.GetFieldValue(i, FieldIDFullName)
                        ' A pair is added only when both values are non-empty and the same
                        ' "kind|name" string is not already present. Pairs come out in task order,
                        ' then row order, then field order.
                        If Not KindID = "" And Not FullName = "" AndAlso Not MinuteIDItem.Contains(KindID + "|" + FullName) Then MinuteIDItem.Add(KindID + "|" + FullName)
                    Next

                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs on Click rather than CheckedChanged. MyFirstListView.Clear discards all items, so
    ''' categories set through the menus are lost when the source is switched.
    ''' </summary>
    Private Sub rbtMinutes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtMinutes.Click
        If Isloading Then Exit Sub
        If rbtMinutes.Checked Then
            Isloading = True
            ' The reset runs under Isloading so that ComboBox1's change handler does not redraw
            ' the old list before it is rebuilt.
            ComboBox1.SelectedIndex = 0
            Isloading = False

            Dim Category As Integer = SelectedComboList
            MyFirstListView.Clear()
            RemplirIdItemByMinute()
            For Each Entry As String In MinuteIDItem
                Dim str(1) As String
                str = Entry.Split("|")
                Dim CurItem As New ListViewItem
                Dim CurItemSub As New ListViewItem.ListViewSubItem
                CurItem.Text = str(0)
                CurItem.Tag = Category
                CurItemSub.Text = str(1)
                CurItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {CurItemSub})
                MyFirstListView.Items.Add(CurItem)
            Next
            RefreshListView()
        End If
    End Sub

    ''' <summary>
    ''' Same rebuild as the minutes handler, but the items come from the overhead worksheets.
    ''' </summary>
    Private Sub rbtEnvironnement_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtEnvironnement.Click
        If Isloading Then Exit Sub
        If rbtEnvironnement.Checked Then
            Isloading = True
            ComboBox1.SelectedIndex = 0
            Isloading = False
            Dim Category As Integer = SelectedComboList
            MyFirstListView.Clear()
            RemplirIdItemByOverhead()
            For Each Entry As String In OverheadIDItem
                Dim str(1) As String
                str = Entry.Split("|")
                Dim CurItem As New ListViewItem
                Dim CurItemSub As New ListViewItem.ListViewSubItem
                CurItem.Text = str(0)
                CurItem.Tag = Category
                CurItemSub.Text = str(1)
                CurItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {CurItemSub})
                MyFirstListView.Items.Add(CurItem)
            Next
            RefreshListView()
        End If
    End Sub

    ''' <summary>
    ''' Entry 0 is the unassigned choice, and entries 1 to 6 follow TxtColdecomp. These positions
    ''' must match the numbers the menu handlers pass to TagModified, because RefreshListView
    ''' compares the selected value with item tags.
    ''' </summary>
    Private Sub RefreshItemMenu()
        Salairesetindemnitésdupersonnel.Text = TxtColdecomp(1)
        MatériauxEtDeMatièresConsommablesToolStripMenuItem.Text = TxtColdecomp(2)
        SousTraitanceToolStripMenuItem.Text = TxtColdecomp(3)
        MatérielToolStripMenuItem.Text = TxtColdecomp(4)
        Col5aDecomposer.Text = TxtColdecomp(5)
        Col6aDecomposer.Text = TxtColdecomp(6)
        ComboBox1.Items.Clear()
        ComboBox1.Items.Add("Non attribué")
        ComboBox1.Items.Add(TxtColdecomp(1))
        ComboBox1.Items.Add(TxtColdecomp(2))
        ComboBox1.Items.Add(TxtColdecomp(3))
        ComboBox1.Items.Add(TxtColdecomp(4))
        ComboBox1.Items.Add(TxtColdecomp(5))
        ComboBox1.Items.Add(TxtColdecomp(6))
    End Sub

    ''' <summary>
    ''' Each menu handler passes the ComboBox1 position of its category. The list then shows the
    ''' current filter, so retagged items drop out of view unless their new category is the one
    ''' selected.
    ''' </summary>
    Private Sub NonAttribuéToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NonAttribuéToolStripMenuItem.Click
        'affichage du pattern
        TagModified(0)
        RefreshListView()
    End Sub

    Private Sub Salairesetindemnitésdupersonnel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Salairesetindemnitésdupersonnel.Click
        'affichage du pattern
        TagModified(1)
        RefreshListView()
    End Sub

    Private Sub MatériauxEtDeMatièresConsommablesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MatériauxEtDeMatièresConsommablesToolStripMenuItem.Click
        'affichage du pattern
        TagModified(2)
        RefreshListView()
    End Sub

    Private Sub SousTraitanceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SousTraitanceToolStripMenuItem.Click
        'affichage du pattern
        TagModified(3)
        RefreshListView()
    End Sub

    Private Sub MatérielToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MatérielToolStripMenuItem.Click
        'affichage du pattern
        TagModified(4)
        RefreshListView()
    End Sub
    ''' <summary>
    ''' Columns 5 and 6 follow the same numbering, 5 and 6.
    ''' </summary>
    Private Sub Col5aDecomposer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Col5aDecomposer.Click
        'affichage du pattern
        TagModified(5)
        RefreshListView()
    End Sub

    Private Sub Col6aDecomposer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Col6aDecomposer.Click
        'affichage du pattern
        TagModified(6)
        RefreshListView()
    End Sub

    ''' <summary>
    ''' Changing the filter redraws ListView1 from the master list, except while Isloading is set.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        RefreshListView()
    End Sub

    ''' <summary>
    ''' ListView1 is rebuilt with new item objects rather than the master's items, because a
    ''' ListViewItem can belong to only one ListView at a time.
    ''' </summary>
    Private Sub RefreshListView()
        If Isloading Then Exit Sub
        ListView1.Items.Clear()
        Dim i As Integer = SelectedComboList

        For Each Item As ListViewItem In MyFirstListView.Items
            ' Tag holds an Object, so this comparison of an integer category with
            ' SelectedComboList is resolved at run time.
            If Item.Tag = i Then
                Dim CurItem As New ListViewItem
                Dim CurItemSub As New ListViewItem.ListViewSubItem
                CurItem.Text = Item.Text
                CurItemSub.Text = Item.SubItems(1).Text
                CurItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {CurItemSub})
                ListView1.Items.Add(CurItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Items are matched on both kind and full name, which are unique together in the master list,
    ''' and only the first match is retagged. ListView1 is left unchanged, so callers refresh
    ''' afterwards; with nothing selected, nothing changes.
    ''' </summary>
    Public Sub TagModified(ByVal liste As Integer)
        If ListView1.SelectedItems.Count > 0 Then
            For Each SelectedItem As ListViewItem In ListView1.SelectedItems
                For Each MasterItem As ListViewItem In MyFirstListView.Items
                    If MasterItem.Text = SelectedItem.Text AndAlso MasterItem.SubItems(1).Text = SelectedItem.SubItems(1).Text Then
                        MasterItem.Tag = liste
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

End Class
