' Drives a form that lets the user pick a scope of WBS rows, map cells of a loaded workbook into a
' parameters sheet, and save or reload that parameters file. The scope list alternates between a
' normal mode and a selection mode. The button caption and the Porte flag hold the current mode,
' and MyTaskList holds the chosen rows as row index to hex index. WorkbookView1 shows the source
' workbook and WorkbookView2 the parameters sheet. range1 and range2 keep the last selection in
' each view and are read by the edit handlers. Every workbook access takes the view locks and
' releases them in Finally.
Imports Qdv
Imports Qdv.UserApi
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections.Generic

Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Shapes

Imports System.ComponentModel
Imports System.Diagnostics


Partial Public Class frmSources

  Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

  ' --- Process Variable


  '--- Others Variables

#Region "Partie Liste de sélection"

  ''' <summary>
  ''' The caption of btnSelection chooses the branch. "Sélectionner la portée" enters selection mode
  ''' and fills the list. Any other caption validates the current selection and returns to normal
  ''' mode.
  ''' </summary>
  Private Sub btnSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelection.Click, ValiderLaSelection.Click

    Dim WBSDir As List(Of ITask)

    Dim Name As String
    Dim Depth As Integer
    Dim spaceText As String
    Dim ItemNumber As String
    Dim IsTask As Boolean

    Dim RowItem As ListViewItem
    Dim DescriptionSubItem As ListViewItem.ListViewSubItem
    Dim HexSubItem As ListViewItem.ListViewSubItem
    Dim Hexa As String
    Dim SelectedIndices As ListView.SelectedIndexCollection
    Dim Number As Integer = 0


    If btnSelection.Text = "Sélectionner la portée" Then
      Porte = True
      AllTree = False

      ' ListEnabled(False) turns sorting off, so row indexes follow the WBS order and the keys in
      ' MyTaskList point at the right rows.
      ListEnabled(False)
      WBSDir = WBS.GetTasksForScope("", True)
      '''''' User - Selection des postes 
      SelectedIndices = New ListView.SelectedIndexCollection(ListView1)
      Number = 0
      ListView1.Items.Clear()
      For Each mTask As ITask In WBSDir
        Depth = mTask.DepthLevel
        spaceText = Space((Depth - 1) * 4)
        ItemNumber = CStr(mTask.GetFieldValue("WBS_Item"))
        Name = CStr(mTask.GetFieldValue("WBS_Description"))
        Hexa = CStr(mTask.GetFieldValue("WBS_HexIndex"))
        IsTask = CBool(mTask.GetFieldValue("WBS_IsATask"))
        RowItem = New ListViewItem()
        DescriptionSubItem = New ListViewItem.ListViewSubItem()
        HexSubItem = New ListViewItem.ListViewSubItem()
        ' An empty item number is shown as "-".
        RowItem.Text = If(ItemNumber = "", "-", ItemNumber)
        If Not IsTask Then
          ' Bold marks chapter rows. The selection handlers test the bold style to keep chapters
          ' out of MyTaskList.
          RowItem.Font = New Font(ListView1.Font.Name, ListView1.Font.Size, FontStyle.Bold)
        End If
        ' The count at the validation step looks for the "Minute" tag to find the task rows.
        RowItem.Tag = If(IsTask, "Minute", "Chapter")
        ' A description of "0" is shown as an empty cell.
        DescriptionSubItem.Text = If(Name = "0", "", Name)
        HexSubItem.Text = Hexa
        RowItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {DescriptionSubItem, HexSubItem})
        ListView1.Items.Add(RowItem)
        ' Rows whose hex index is already in MyTaskList are selected again, so an earlier choice
        ' survives a rebuild of the list.
        If (MyTaskList.Count > 0) Then
          If MyTaskList.ContainsValue(Hexa) Then
            SelectedIndices.Add(Number)
          End If
        End If
        Number += 1
      Next
      ' If every row, or no row, was chosen before, all selectable rows are chosen again. This is
      ' limited to the first 251 rows by ToutSelectionner_Click.
      If (MyTaskList.Count = ListView1.Items.Count Or MyTaskList.Count = 0) Then
        ToutSelectionner_Click(sender, e)
      End If
      ListView1.Focus()
    Else
      ' With nothing chosen, the form stays in selection mode: Porte stays True and the buttons
      ' stay disabled.
      If (MyTaskList.Count = 0) Then
        lblPortee.Text = "Aucun poste de sélectionné"
      Else
        ' Fewer chosen rows than "Minute" rows gives a partial label. Example: 3 chosen out of 10
        ' task rows shows "Un ou plusieurs postes", and 10 out of 10 shows "Tout le devis".
        If (MyTaskList.Count < ListView1.Items.Cast(Of ListViewItem)().Count(Function(i) i.Tag = "Minute")) Then
          lblPortee.Text = "Un ou plusieurs postes"
        Else
          lblPortee.Text = "Tout le devis"
        End If
        ListEnabled(True)
        RefreshListView()
        Porte = False
      End If

    End If

  End Sub

  ''' <summary>
  ''' True restores normal mode, with the buttons enabled, the first context menu and ascending
  ''' sort. False gives selection mode, with the buttons disabled, the second menu and no sort. The
  ''' caption set here is what btnSelection_Click tests.
  ''' </summary>
  Public Sub ListEnabled(ByVal Value As Boolean)
    btnLoad.Enabled = Value
    btnSave.Enabled = Value
    btnRun.Enabled = Value
    ListView1.ContextMenuStrip = If(Value, ContextMenuStrip1, ContextMenuStrip2)
    ListView1.Sorting = If(Value, SortOrder.Ascending, SortOrder.None)
    btnSelection.Text = If(Value, "Sélectionner la portée", "Valider la sélection")
  End Sub

  ''' <summary>
  ''' Adds at most 251 rows, indexes 0 to 250, and skips bold chapter rows and indexes already
  ''' present. Example: 100 rows gives Max = 99, so all 100 rows are scanned.
  ''' </summary>
  Private Sub ToutSelectionner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToutSelectionner.Click
    Dim i, Max As Integer
    Max = 250
    Max = If((ListView1.Items.Count - 1) < Max, (ListView1.Items.Count - 1), Max)
    For i = 0 To Max
      If Not MyTaskList.ContainsKey(i) Then
        If (ListView1.Items(i).Font.Style <> FontStyle.Bold) Then
          MyTaskList.Add(i, ListView1.Items(i).SubItems(2).Text)
        End If
      End If
    Next
    ShowSelected()
  End Sub

  Private Sub RienSelectionner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RienSelectionner.Click
    MyTaskList.Clear()
    ListView1.SelectedItems.Clear()
    ShowSelected()
  End Sub

  ''' <summary>
  ''' Restarts the selection from the first selected row, or row 0 when none is selected. It then
  ''' adds up to 251 non-chapter rows from there. Example: start 300 with 400 rows gives Max =
  ''' min(399, 550) = 399.
  ''' </summary>
  Private Sub PostesSuivants_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PostesSuivants.Click
    Dim i, Max, StartI As Integer
    StartI = 0
    If ListView1.SelectedItems.Count > 0 Then
      StartI = ListView1.Items.IndexOf(ListView1.SelectedItems(0))
      ' The start index is read before the selection is cleared, because clearing would lose it.
      RienSelectionner_Click(sender, e)
    Else
      StartI = 0
    End If
    Max = StartI + 250
    Max = If((ListView1.Items.Count - 1) < Max, (ListView1.Items.Count - 1), Max)
    For i = StartI To Max
      If Not MyTaskList.ContainsKey(i) Then
        If (ListView1.Items(i).Font.Style <> FontStyle.Bold) Then
          MyTaskList.Add(i, ListView1.Items(i).SubItems(2).Text)
        End If
      End If
    Next
    ShowSelected()
  End Sub

  ''' <summary>
  ''' Removes only the focused row, both from MyTaskList and from the visible selection.
  ''' </summary>
  Private Sub RetirerSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RetirerSelection.Click
    Dim item As Integer
    item = ListView1.FocusedItem.Index

    If MyTaskList.ContainsKey(item) Then
      MyTaskList.Remove(item)
    End If
    ListView1.Items(item).Selected = False
    ShowSelected()
  End Sub

  ''' <summary>
  ''' Selects on screen every row whose index is a key of MyTaskList. Rows already selected stay
  ''' selected. Handlers that drop rows clear them themselves first.
  ''' </summary>
  Private Sub ShowSelected()
    Dim mySelsctedIndices As ListView.SelectedIndexCollection
    Dim MyIndex As Integer


    mySelsctedIndices = New ListView.SelectedIndexCollection(ListView1)
    For Each MyIndex In MyTaskList.Keys
      mySelsctedIndices.Add(MyIndex)
    Next
  End Sub

  Private Sub ListView1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
    Dim lvi As ListViewItem
    Dim Index As Integer

    ' A Shift+left click adds every selected task row. A plain left click toggles the focused row
    ' in or out, once, however many rows are selected.
    If ((Control.ModifierKeys And Keys.Shift) = Keys.Shift) And (e.Button = MouseButtons.Left) And Porte Then
      For Each lvi In ListView1.SelectedItems
        Index = lvi.Index
        If Not MyTaskList.ContainsKey(Index) Then
          If (ListView1.Items(Index).Font.Style <> FontStyle.Bold) Then
            MyTaskList.Add(Index, ListView1.Items(Index).SubItems(2).Text)
          End If
        End If
      Next
      ShowSelected()

    ElseIf (e.Button = MouseButtons.Left) And Porte Then
      For Each lvi In ListView1.SelectedItems
        ' The focused row is used instead of lvi. The loop only guarantees that at least one row
        ' is selected.
        Index = ListView1.FocusedItem.Index
        If Not MyTaskList.ContainsKey(Index) Then
          If (ListView1.Items(Index).Font.Style <> FontStyle.Bold) Then
            MyTaskList.Add(Index, ListView1.Items(Index).SubItems(2).Text)
          End If
        Else
          ' A row that is already chosen is toggled out and deselected on screen.
          MyTaskList.Remove(Index)
          ListView1.Items(Index).Selected = False
        End If
        Exit For
      Next
      ShowSelected()

    End If
  End Sub

#End Region


#Region "Partie Portée d'action"

  Private Sub btnInfo_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.MouseHover
    Dim p As Point
    ' Places lblText to the left of btnInfo with a 3-pixel gap, 16 pixels higher. Example: button
    ' X 500 and label width 120 give label X 377.
    p.X = btnInfo.Location.X - lblText.Width - 3
    p.Y = btnInfo.Location.Y - 16
    lblText.Location = p
    lblText.Visible = True
  End Sub

  Private Sub btnInfo_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.MouseLeave
    lblText.Visible = False
  End Sub

  Private Sub btnApropo_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApropos.MouseHover
    Dim p As Point
    p.X = btnApropos.Location.X + btnApropos.Width
    ' Places lblApropos just right of btnApropos and above it by the button height plus the label
    ' height.
    p.Y = btnApropos.Location.Y - btnApropos.Height - lblApropos.Height
    lblApropos.Location = p
    lblApropos.Visible = True
  End Sub

  Private Sub btnApropos_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApropos.MouseLeave
    lblApropos.Visible = False
  End Sub

#End Region

#Region "Partie Edition Workbook"

  ''' <summary>
  ''' In edit mode, clicking a range in WorkbookView1 writes that range's address into the cell last
  ''' selected in WorkbookView2. This builds the source mapping. Opening suppresses it while a
  ''' workbook is being attached.
  ''' </summary>
  Private Sub WorkbookView1_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged
    WorkbookView1.GetLock()
    WorkbookView2.GetLock()

    Try
      range1 = e.RangeSelection
      If Not IsNothing(range2) And chkEdit.Checked And Not Opening Then
        ' The target must be one unlocked cell with column index 2, and must not be the SheetName
        ' cell, which the tab handler fills.
        If Not WorkbookView2.ActiveWorksheet.Range.Cells(range2.Address).Locked And
            range2.Column = 2 And range2.CellCount = 1 And _
            range2.Address <> WorkbookView2.ActiveWorksheet.Range.Cells("SheetName").Address Then
          WorkbookView2.ActiveWorksheet.Range.Cells(range2.Address).Formula = range1.Address
          modif = True
        End If
      End If
    Finally
      WorkbookView1.ReleaseLock()
      WorkbookView2.ReleaseLock()
    End Try

  End Sub

  ''' <summary>
  ''' Delete clears the last selected cell of WorkbookView2.
  ''' </summary>
  Private Sub WorkbookView2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WorkbookView2.KeyDown
    WorkbookView2.GetLock()
    ' Delete clears the last selected cell of WorkbookView2. range2 must already be set; Finally
    ' releases the lock even if it is not.
    Try
      If e.KeyCode = Keys.Delete Then
        range2.Value = ""
      End If
    Finally
      WorkbookView2.ReleaseLock()
    End Try
  End Sub

  ''' <summary>
  ''' An edit of one of the six TxtColNdecomp cells stores its text in TxtColdecomp(N) and rebuilds
  ''' the item menu. Example: TxtCol3decomp goes to TxtColdecomp(3). Other cells leave without a
  ''' refresh, and Finally still releases the lock.
  ''' </summary>
  Private Sub WorkbookView2_CellEndEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles WorkbookView2.CellEndEdit
    WorkbookView2.GetLock()
    Try
      If range2.Name.ToString() = "TxtCol1decomp" Then
        TxtColdecomp(1) = e.Entry
      ElseIf range2.Name.ToString() = "TxtCol2decomp" Then
        TxtColdecomp(2) = e.Entry
      ElseIf range2.Name.ToString() = "TxtCol3decomp" Then
        TxtColdecomp(3) = e.Entry
      ElseIf range2.Name.ToString() = "TxtCol4decomp" Then
        TxtColdecomp(4) = e.Entry
      ElseIf range2.Name.ToString() = "TxtCol5decomp" Then
        TxtColdecomp(5) = e.Entry
      ElseIf range2.Name.ToString() = "TxtCol6decomp" Then
        TxtColdecomp(6) = e.Entry
      Else
        Exit Sub
      End If
      RefreshItemMenu()
    Finally
      WorkbookView2.ReleaseLock()
    End Try
  End Sub

  Private Sub WorkbookView2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles WorkbookView2.Validated

  End Sub

  Private Sub WorkbookView2_CellBeginEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles WorkbookView2.CellBeginEdit
    WorkbookView2.GetLock()

    Try
      ' The six ColNComp cells act as a toggle instead of free text. e.Cancel stops the in-cell
      ' editor, and the value is written directly.
      If range2.Name.ToString() = "Col1Comp" Or range2.Name.ToString() = "Col2Comp" Or _
          range2.Name.ToString() = "Col3Comp" Or range2.Name.ToString() = "Col4Comp" Or _
          range2.Name.ToString() = "Col5Comp" Or range2.Name.ToString() = "Col6Comp" Then
        ' A cell already holding "X" becomes "XX", and the explanation appears only the first
        ' time, while OneMore is True.
        If range2.Value = "X" Then
          e.Entry = "XX"
          range2.Value = "XX"
          e.Cancel = True
          modif = True
          If OneMore Then
            MsgBox("L'emploi du double 'X' permet de calculer un coefficient entre le PV à atteindre et le PV calculé." & ControlChars.NewLine & _
                   "Il est ensuite appliquer sur toutes les colonnes de coût à décomposer puis, si besoin une compensation se fera sur cette colonne.",
                   MsgBoxStyle.Information, "Information")
            OneMore = False
          End If
        Else
          ' Otherwise all six cells are cleared before this one gets "X", so the other five cells
          ' are always left empty.
          EraseAll()
          e.Entry = "X"
          range2.Value = "X"
          e.Cancel = True
          modif = True
        End If
      ElseIf range2.Name.ToString() = "Coeff1Val" Or range2.Name.ToString() = "Coeff2Val" Or _
            range2.Name.ToString() = "Coeff3Val" Or range2.Name.ToString() = "Coeff4Val" Or _
            range2.Name.ToString() = "Coeff5Val" Or range2.Name.ToString() = "Coeff6Val" Then
        ' Coefficient cells get fresh decimal validation from -100 to 100 each time editing
        ' starts. Earlier validation is deleted first, so rules do not pile up.
        With range2.Validation
          .Delete()
          .Add(SpreadsheetGear.ValidationType.Decimal, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "-100", "100")
          .ErrorMessage = "Vous pouvez entrer une valeur décimale comprise entre -100 et +100"
          .InputMessage = "Entrer une valeur comprise entre -100 et +100."
        End With
        range2.Select()
      Else

        ' Any cell outside this list of named text cells cannot be edited.
        If Not (range2.Name.ToString() = "TxtCol1decomp" Or range2.Name.ToString() = "TxtCol2decomp" Or _
           range2.Name.ToString() = "TxtCol3decomp" Or range2.Name.ToString() = "TxtCol4decomp" Or _
           range2.Name.ToString() = "TxtCol5decomp" Or range2.Name.ToString() = "TxtCol6decomp" Or _
            range2.Name.ToString() = "TxtDon1" Or range2.Name.ToString() = "TxtDon2" Or _
           range2.Name.ToString() = "TxtDon3" Or range2.Name.ToString() = "TxtDon4" Or _
           range2.Name.ToString() = "TxtParam1" Or range2.Name.ToString() = "TxtParam2" Or _
           range2.Name.ToString() = "TxtParam3" Or range2.Name.ToString() = "TxtParam4" Or _
           range2.Name.ToString() = "TxtCoef1" Or range2.Name.ToString() = "TxtCoef2" Or _
           range2.Name.ToString() = "TxtCoef3" Or range2.Name.ToString() = "TxtCoef4" Or _
           range2.Name.ToString() = "TxtCoef5" Or range2.Name.ToString() = "TxtCoef6") Then
          e.Entry = Nothing
          e.Cancel = True
        End If

      End If
    Finally
      WorkbookView2.ReleaseLock()
    End Try


  End Sub

  ''' <summary>
  ''' Clears the marks of the six column cells. The name lookups here are written with a lowercase
  ''' "comp".
  ''' </summary>
  Private Sub EraseAll()
    WorkbookView2.ActiveWorksheet.Range.Cells("Col1comp").Value = ""
    WorkbookView2.ActiveWorksheet.Range.Cells("Col2comp").Value = ""
    WorkbookView2.ActiveWorksheet.Range.Cells("Col3comp").Value = ""
    WorkbookView2.ActiveWorksheet.Range.Cells("Col4comp").Value = ""
    WorkbookView2.ActiveWorksheet.Range.Cells("Col5comp").Value = ""
    WorkbookView2.ActiveWorksheet.Range.Cells("Col6comp").Value = ""
  End Sub

  ''' <summary>
  ''' Records the selection that the other WorkbookView2 handlers act on.
  ''' </summary>
  Private Sub WorkbookView2_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WorkbookView2.RangeSelectionChanged
    WorkbookView2.GetLock()
    Try
      range2 = e.RangeSelection
    Finally
      WorkbookView2.ReleaseLock()
    End Try
  End Sub

#End Region

#Region "Partie Gestion fichier"

  ''' <summary>
  ''' In edit mode, copies the name of the active source sheet into the SheetName cell of the
  ''' parameters sheet.
  ''' </summary>
  Private Sub WorkbookView1_ActiveTabChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles WorkbookView1.ActiveTabChanged
    WorkbookView1.GetLock()
    WorkbookView2.GetLock()
    Try
      If chkEdit.Checked Then
        WorkbookView2.ActiveWorksheet.Range.Cells("SheetName").Formula = WorkbookView1.ActiveSheet.Name
      End If
    Finally
      WorkbookView1.ReleaseLock()
      WorkbookView2.ReleaseLock()
    End Try
  End Sub

  Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
    Dim filename As String

    ' The extension of NameUsed is dropped. For example, "Devis.abc" gives "Devis-param".
    filename = IO.Path.GetFileNameWithoutExtension(NameUsed) & "-param"
    WorkbookView2.GetLock()
    Try
      Dim File As String
      ' The list is written into the sheet before the dialog opens, so the saved file holds the
      ' current list.
      WriteListView()
      Dim FileDialog As New SaveFileDialog()
      FileDialog.Title = "Sauvegarde du fichier paramètres"
      FileDialog.Filter = " (*.xlsx)|*.xlsx"
      FileDialog.InitialDirectory = PathUsed
      FileDialog.FileName = filename
      ' On cancel, File stays Nothing, which VB compares equal to "", so nothing is saved.
      If FileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then File = FileDialog.FileName
      FileDialog.Dispose()

      If File <> "" Then
        With WorkbookView2.ActiveWorkbook
          .SaveAs(File, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        End With
      End If
    Catch ex As Exception
      MessageBox.Show("Erreur dans l'enregistrement du fichier : " & PathUsed & "\" & _
                      filename & ControlChars.NewLine & ControlChars.NewLine & ex.Message, "Erreur", _
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
      ' On failure, the error is shown and the shared context is flagged to cancel.
      context.MustCancel = True
    Finally
      WorkbookView2.ReleaseLock()
    End Try
  End Sub

  ''' <summary>
  ''' Writes one row per item of MyFirstListView, starting at parametersRow: text in E, the first
  ''' sub-item in F and the tag in G. Old contents from parametersRow to MaxRow are cleared first.
  ''' </summary>
  Private Sub WriteListView()
    Dim item As ListViewItem
    Dim count As Integer
    WorkbookView2.GetLock()
    Try
      WorkbookView2.ActiveWorksheet.Range.Cells("E" & parametersRow & ":G" & MaxRow).ClearContents()
      count = 0
      For Each item In MyFirstListView.Items
        ' Texts that Val reads as a positive number get a leading apostrophe so they stay text.
        ' "12" becomes "'12", while "-" and "0" are unchanged.
        WorkbookView2.ActiveWorksheet.Range.Cells("E" & (parametersRow + count).ToString()).Value = If(Val(item.Text) > 0, "'" & item.Text, item.Text)
        WorkbookView2.ActiveWorksheet.Range.Cells("F" & (parametersRow + count).ToString()).Formula = item.SubItems(1).Text
        WorkbookView2.ActiveWorksheet.Range.Cells("G" & (parametersRow + count).ToString()).Formula = CStr(item.Tag)
        count += 1
      Next
      ' "ENDEND" marks the row after the last item. Example: parametersRow 10 with three items
      ' fills rows 10 to 12 and puts ENDEND in E13.
      WorkbookView2.ActiveWorksheet.Range.Cells("E" & (parametersRow + count).ToString()).Formula = "ENDEND"
      ' The state of CheckBox1 goes into column A, one row below parametersRow.
      WorkbookView2.ActiveWorksheet.Range.Cells("A" & (parametersRow + 1).ToString()).Formula = If(CheckBox1.Checked, "Checked", "NoChecked")
    Finally
      WorkbookView2.ReleaseLock()
    End Try
  End Sub

  Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
    WorkbookView1.GetLock()
    WorkbookView2.GetLock()
    Dim WBLoaded As IWorkbook
    Try
      ' While Opening is True, WorkbookView1_RangeSelectionChanged writes no addresses. This
      ' covers any selection change raised while the new workbook is attached.
      Opening = True
      Dim Loader As New OpenFileDialog()
      Loader.Filter = "Excel files |*.xlsx"
      If Loader.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        WBLoaded = Factory.GetWorkbook(Loader.FileName, System.Globalization.CultureInfo.CurrentCulture)
        ' Edit mode and WorkbookView2 are switched on only while the sheets are protected, then
        ' switched off again.
        chkEdit.Checked = True
        WorkbookView2.Enabled = True
        WorkbookView1.ActiveWorkbook = WBLoaded
        Dim Sheet As IWorksheet
        For Each Sheet In WorkbookView1.ActiveWorkbook.Worksheets
          Sheet.Protect("a")
        Next
        chkEdit.Checked = False
        WorkbookView2.Enabled = False
      End If
    Catch ex As Exception
      MessageBox.Show("Erreur dans l'utilisation du fichier : " & Me.Name & ControlChars.NewLine & ControlChars.NewLine & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
      context.MustCancel = True
    Finally
      Opening = False
      ' Loading a new source resets the run button caption to "Générer fichier".
      If btnRun.Text = "Enregistrer fichier sous ..." Then   'If the button is on Save, change it to Run
        btnRun.Text = "Générer fichier"
      End If
      WorkbookView1.ReleaseLock()
      WorkbookView2.ReleaseLock()

    End Try
  End Sub

  Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
    WorkbookView1.GetLock()
    WorkbookView2.GetLock()

    Dim WBLoaded As IWorkbook
    Try
      Dim Loader As New OpenFileDialog()
      Loader.Filter = "Excel files |*.xlsx"
      If Loader.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        WBLoaded = Factory.GetWorkbook(Loader.FileName, System.Globalization.CultureInfo.CurrentCulture)
        Dim Sheet As IWorksheet
        ' This loop protects the sheets of the workbook already shown in WorkbookView1, not those
        ' of WBLoaded.
        For Each Sheet In WorkbookView1.ActiveWorkbook.Worksheets
          Sheet.Protect("a")
        Next

        ' A parameters file must hold "Parameters" in column A of parametersRow. Otherwise loading
        ' stops here, and Finally still releases both locks.
        If WBLoaded.ActiveWorksheet.Range.Cells("A" & parametersRow).Value <> "Parameters" Then
          MessageBox.Show("Le fichier " & Loader.FileName & " n'est pas un fichier de paramètres." & ControlChars.NewLine & ControlChars.NewLine & _
                          "Vérifiez svp.", "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
          Exit Sub
        End If
        WorkbookView2.ActiveWorkbook = WBLoaded

        LoadFile()
        CreateCombobox()
        RefreshListView()
        ' The six column labels are read from the loaded sheet before RefreshItemMenu, as in the
        ' CellEndEdit handler, so the menu shows the loaded labels.
        TxtColdecomp(1) = WorkbookView2.ActiveWorksheet.Cells("TxtCol1decomp").Text
        TxtColdecomp(2) = WorkbookView2.ActiveWorksheet.Cells("TxtCol2decomp").Text
        TxtColdecomp(3) = WorkbookView2.ActiveWorksheet.Cells("TxtCol3decomp").Text
        TxtColdecomp(4) = WorkbookView2.ActiveWorksheet.Cells("TxtCol4decomp").Text
        TxtColdecomp(5) = WorkbookView2.ActiveWorksheet.Cells("TxtCol5decomp").Text
        TxtColdecomp(6) = WorkbookView2.ActiveWorksheet.Cells("TxtCol6decomp").Text
        RefreshItemMenu()
        ComboBox1.SelectedIndex = 0
        chkEdit.Checked = False
        WorkbookView2.Enabled = False
        MessageBox.Show("Le fichier " & Loader.FileName & " a été lu correctement." & ControlChars.NewLine & ControlChars.NewLine & _
                        "Vérifiez vos variables globales, elles peuvent avoir été changées.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If

    Catch ex As Exception
      MessageBox.Show("Erreur dans l'utilisation du fichier : " & Me.Name & ControlChars.NewLine & ControlChars.NewLine & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
      context.MustCancel = True
    Finally
      WorkbookView1.ReleaseLock()
      WorkbookView2.ReleaseLock()
    End Try
  End Sub


#End Region

End Class
