' Builds an export workbook from the estimate. For each processed WBS task, the handler copies a
' template sheet, fills its header cells from task fields, and writes one sheet row per minute
' row. Each row's price is split over up to six component columns, then goal-sought so the row
' total matches the minute's price. When scaling is on, a closing balance row takes up any gap to
' the task price. Rows that miss their target are colored red and added to ErrorGoal, which is
' shown once all tasks are done. The button caption picks the path: the generate caption runs
' checks, generation and the save dialog, any other caption only saves, and cancelling the first
' save dialog switches the caption so the next click saves without regenerating.
Imports SpreadsheetGear
Imports Qdv.UserApi

Partial Public Class frmSources
    Inherits Form

    ''' <summary>
    ''' Every Exit Sub inside the first Try still passes through its Finally block, so the cursor
    ''' and both view locks are restored on validation failures and on errors alike.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        If btnRun.Text = "Générer fichier" Then
            chkEdit.Checked = False
            WorkbookView2.Enabled = False
            WriteListView()
            ' Both views stay locked for the whole generation; the matching releases sit in the
            ' Finally block below.
            WorkbookView1.GetLock()
            WorkbookView2.GetLock()
            Cursor.Current = Cursors.WaitCursor
            Try
                Dim VerifMessage As String = ""

                ' Each check returns True when something is wrong, and the first two fill
                ' VerifMessage with the detail. On a failure the active sheet is protected again
                ' and the handler leaves before any sheet is copied.
                If CoeffVerified(VerifMessage) = True Then
                    MessageBox.Show(VerifMessage & vbCrLf & vbCrLf & "Vérifier s'il vous plait", "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    WorkbookView1.ActiveWorkbook.ActiveWorksheet.Protect("a")
                    Exit Sub
                End If
                If ParamVerified(VerifMessage) = True Then
                    MessageBox.Show("Il reste " & VerifMessage & " non attribué" & vbCrLf & vbCrLf & "Vérifier s'il vous plait", "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    WorkbookView1.ActiveWorkbook.ActiveWorksheet.Protect("a")
                    Exit Sub
                End If
                If ListVerified() = True Then
                    MessageBox.Show("Il reste des Items non attribués à une liste" & vbCrLf & vbCrLf & "Vérifier s'il vous plait", "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    WorkbookView1.ActiveWorkbook.ActiveWorksheet.Protect("a")
                    Exit Sub
                End If

                ' Runs before the task loop, so every task and minute field below is read after
                ' this recomputation.
                es.CurrentVersion.ComputeAll(False, False)
                Dim SheetPath As String = ""
                Dim Tasks As List(Of ITask) = WBS.GetTasksForScope("", True)
                Dim posit As Integer = 0
                ' posImportSheet is one less than the template's index, so posImportSheet + posit
                ' is the template itself for the first task and the previous copy after that. Each
                ' copy therefore lands at posImportSheet + 1 + posit, in task order right after
                ' the template.
                Dim posImportSheet = WorkbookView1.ActiveWorkbook.Worksheets(SheetName).Index - 1

                For Each Task As ITask In Tasks
                    Dim Depth As Integer = Task.DepthLevel
                    Dim IsAtask As Boolean = Task.GetFieldValue("WBS_IsATask")
                    Dim IsOptional As Integer = Task.GetFieldValue("WBS_IsOptional")
                    Dim ByTotal As Integer = Task.GetFieldValue("WBS_ByTotal")
                    ' A task is processed when AllTree is set, or when its HexID is among
                    ' MyTaskList's values; with AllTree off and an empty list, no sheet is
                    ' generated.
                    If (MyTaskList.Count > 0 Or AllTree) AndAlso (MyTaskList.ContainsValue(Task.HexID) Or AllTree) Then
                        ' Only tasks flagged WBS_IsATask get a sheet, so posit counts generated
                        ' sheets, not tasks.
                        If IsAtask = True Then
                            posit = posit + 1
                            ' NameSheet keeps the uncleaned text, which is what goes into the
                            ' WBSItem cell; only the sheet name is cleaned below.
                            Dim NameSheet As String = Verified(Task.GetFieldValue(Me("B", WBSItemVal)), Formate.Textesimple)
                            WorkbookView1.ActiveWorkbook.Worksheets(SheetName).CopyAfter(WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + posit))
                            Dim exciste As Boolean = False
                            ' Removes the characters a sheet name cannot hold (\ * / : ? [ ]) and
                            ' cuts the name to 31 characters. An empty result falls back to the
                            ' position number.
                            Dim sheetClean As String = NameSheet.Replace("\", "")
                            sheetClean = sheetClean.Replace("*", "").Replace("/", "").Replace(":", "").Replace("?", "").Replace("[", "").Replace("]", "")
                            If Len(sheetClean) < 1 Then sheetClean = posit.ToString
                            If Len(sheetClean) > 31 Then sheetClean = sheetClean.Substring(0, 31)
                            ' Runs after the copy, so the new copy's own default name is among the
                            ' names compared, in any letter case. On a clash, "(posit)" is appended,
                            ' the name cut so that it stays within 31 characters.
                            For Each Sheet As IWorksheet In WorkbookView1.ActiveWorkbook.Worksheets
                                If UCase(Sheet.Name) = UCase(sheetClean) Then
                                    exciste = True
                                End If
                            Next

                            ' CurrentSheet is the copy just made, at the position worked out from
                            ' posImportSheet and posit.
                            Dim CurrentSheet As IWorksheet = WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit)
                            CurrentSheet.Name = If(exciste = True, Strings.Left(sheetClean, 29 - Len(posit.ToString)) & "(" & posit.ToString & ")", sheetClean)

                            ' Every header cell is written only when its address is configured; an
                            ' empty address skips that cell.
                            If WBSItem <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(WBSItem).Value = NameSheet
                            If WBSDescription <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(WBSDescription).Value = Verified(Task.GetFieldValue(Me("B", WBSDescriptionVal)).Replace(vbCrLf, " "), Formate.Textesimple)
                            ' Quantity comes from the configured field when a quantity cell is
                            ' set, else from WBS_Quantity. It is needed later to divide row
                            ' quantities for by-total tasks, even when it is not written to the
                            ' sheet.
                            Dim Quantity As Double = If(WBSQuantity <> "", Verified(Task.GetFieldValue(Me("B", WBSQuantityVal)), Formate.DeuxZero), Verified(Task.GetFieldValue("WBS_Quantity"), Formate.DeuxZero))
                            If WBSQuantity <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(WBSQuantity).Value = Quantity
                            If WBSUnity <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(WBSUnity).Value = Verified(Task.GetFieldValue(Me("B", WBSUnityVal)), Formate.Textesimple)
                            If Donnee1Cell <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(Donnee1Cell).Value = Verified(Task.GetFieldValue(Me("B", Donnee1Val)), Formate.Textesimple)
                            If Donnee2Cell <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(Donnee2Cell).Value = Verified(Task.GetFieldValue(Me("B", Donnee2Val)), Formate.Textesimple)
                            If Donnee3Cell <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(Donnee3Cell).Value = Verified(Task.GetFieldValue(Me("B", Donnee3Val)), Formate.Textesimple)
                            If Donnee4Cell <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(Donnee4Cell).Value = Verified(Task.GetFieldValue(Me("B", Donnee4Val)), Formate.Textesimple)
                            ' TotalPV follows the same rule: the configured field when a price
                            ' cell is set, else the per-unit selling price before coefficient.
                            Dim TotalPV As Double = If(WBSPV <> "", Task.GetFieldValue(Me("B", WBSPVVal)), Task.GetFieldValue("WBS_SellingPriceBeforeCoeffPerUnit"))
                            Dim TotalTask As Double = Task.GetFieldValue("LineSellingTotalPrice")
                            ' With CheckBox1 checked, every row target is scaled by TotalPV /
                            ' TotalTask. For example, 1200 / 1000 gives a scale of 1.2. Otherwise,
                            ' or when TotalTask is 0, the scale is 1, and the balancing row is never
                            ' added.
                            Dim RatioTotal As Double = If(CheckBox1.Checked = True And TotalTask <> 0, TotalPV / TotalTask, 1)
                            Dim ForcePV As Double = TotalPV
                            ' Format returns a string, so this cell receives formatted text rather
                            ' than a number.
                            If WBSPV <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(WBSPV).Value = Format(ForcePV, "# ##0.00 €")

                            ' MNcnt is the number of minute rows; each one becomes a sheet row
                            ' starting at DuplicateRow.
                            Dim MNcnt As Integer = Task.Minute.GetRowsCount

                            Dim ActiveRow As Integer = 0
                            Dim Dtype As Integer
                            Dim GroupRow As Integer = 0
                            Dim GroupQty As Integer = 0

                            ' ActiveRow is the offset from DuplicateRow of the row being written.
                            ' It grows by one per minute row and can move back when a group is
                            ' closed below.
                            For RwCnt As Integer = 1 To MNcnt

                                ActiveRow = ActiveRow + 1
                                ' Dtype 1 opens a group (it sets GroupRow below) and each Dtype 2
                                ' row adds one to GroupQty; the unit and quantity defaults below
                                ' also key on Dtype 1.
                                Dtype = Task.Minute.GetFieldValue(RwCnt, "IsGroupHeader")
                                ' With DuplicateRow "10" and ActiveRow 1, NumRowA is "10" and
                                ' NumRowB is "11".
                                Dim NumRowA As String = Val(CDbl(DuplicateRow) - 1 + ActiveRow).ToString
                                Dim NumRowB As String = Val(CDbl(DuplicateRow) + ActiveRow).ToString
                                ' Inserting at NumRowA pushes the template row down to NumRowB,
                                ' and copying it back up gives the new row the template's formats
                                ' and formulas. The template row therefore always sits just below
                                ' the last written row.
                                CurrentSheet.Cells("A" & NumRowA).EntireRow.Insert()
                                CurrentSheet.Cells("A" & NumRowB).EntireRow.Copy(CurrentSheet.Cells("A" & NumRowA), PasteType.All, PasteOperation.None, False, False)

                                If ColDescription <> "" Then CurrentSheet.Cells(ColDescription & NumRowA).Value = Task.Minute.GetFieldValue(RwCnt, Me("C", ColDescriptionVal))
                                If MinutesCol1Sup <> "" Then CurrentSheet.Cells(MinutesCol1Sup & NumRowA).Value = Task.Minute.GetFieldValue(RwCnt, Me("C", MinutesCol1SupVal))
                                If MinutesCol2Sup <> "" Then CurrentSheet.Cells(MinutesCol2Sup & NumRowA).Value = Task.Minute.GetFieldValue(RwCnt, Me("C", MinutesCol2SupVal))
                                If MinutesCol3Sup <> "" Then CurrentSheet.Cells(MinutesCol3Sup & NumRowA).Value = Task.Minute.GetFieldValue(RwCnt, Me("C", MinutesCol3SupVal))
                                If MinutesCol4Sup <> "" Then CurrentSheet.Cells(MinutesCol4Sup & NumRowA).Value = Task.Minute.GetFieldValue(RwCnt, Me("C", MinutesCol4SupVal))
                                If MinutePV <> "" Then CurrentSheet.Cells(MinutePV & NumRowA).Value = Task.Minute.GetFieldValue(RwCnt, Me("C", MinutePVVal))

                                ' The unit is read even when no unit column is set. A Dtype 1 row
                                ' with an empty unit shows "Ens" instead.
                                Dim UnityValue As String = Task.Minute.GetFieldValue(RwCnt, Me("C", ColUnityVal))
                                If ColUnity <> "" Then CurrentSheet.Cells(ColUnity & NumRowA).Value = (UnityValue)
                                If ColUnity <> "" And Dtype = 1 And UnityValue = "" Then
                                    CurrentSheet.Cells(ColUnity & NumRowA).Value = "Ens"
                                End If

                                ' A Dtype 1 row with a quantity of 0 shows 1. That value is kept
                                ' when quantities are rewritten after goal seeking.
                                Dim ColQty As Double = Task.Minute.GetFieldValue(RwCnt, Me("C", ColQuantityVal))
                                If ColQuantity <> "" Then CurrentSheet.Cells(ColQuantity & NumRowA).Value = ColQty
                                If ColQuantity <> "" And Dtype = 1 And ColQty = 0 Then
                                    CurrentSheet.Cells(ColQuantity & NumRowA).Value = 1
                                End If


                                ' Index 0 holds a placeholder 0, so indices 1 to 6 line up with
                                ' Coldecomp(1) to Coldecomp(6).
                                Dim Lprices As List(Of Double)
                                Lprices = New List(Of Double)
                                Lprices.Add(0)
                                Lprices.Add(SellingPrice(1, Task, RwCnt))
                                Lprices.Add(SellingPrice(2, Task, RwCnt))
                                Lprices.Add(SellingPrice(3, Task, RwCnt))
                                Lprices.Add(SellingPrice(4, Task, RwCnt))
                                Lprices.Add(SellingPrice(5, Task, RwCnt))
                                Lprices.Add(SellingPrice(6, Task, RwCnt))


                                If Coldecomp(1) <> "" Then CurrentSheet.Cells(Coldecomp(1) & NumRowA).Value = Lprices(1)
                                If Coldecomp(2) <> "" Then CurrentSheet.Cells(Coldecomp(2) & NumRowA).Value = Lprices(2)
                                If Coldecomp(3) <> "" Then CurrentSheet.Cells(Coldecomp(3) & NumRowA).Value = Lprices(3)
                                If Coldecomp(4) <> "" Then CurrentSheet.Cells(Coldecomp(4) & NumRowA).Value = Lprices(4)
                                If Coldecomp(5) <> "" Then CurrentSheet.Cells(Coldecomp(5) & NumRowA).Value = Lprices(5)
                                If Coldecomp(6) <> "" Then CurrentSheet.Cells(Coldecomp(6) & NumRowA).Value = Lprices(6)

                                ' FindIndex returns the first index holding the maximum. For
                                ' example, {0, 50, 200, 200, 0, 0, 0} gives 2. If no price is
                                ' above 0, the maximum is the placeholder and the index is 0.
                                Dim IdxColdecomp0 As Integer = Lprices.FindIndex(Function(Price) Price = Lprices.Max())

                                ' Rows with no positive component price are left as written, with
                                ' no goal seeking and no error check.
                                If IdxColdecomp0 > 0 Then
                                    Dim IdxColdecomp = 0
                                    ' The form's preferred component is adjusted unless its price
                                    ' is below 1. In that case the largest component is adjusted
                                    ' instead, when it has a column.
                                    If Lprices(Me.IdxColdecomp) < 1 And Coldecomp(IdxColdecomp0) <> "" Then
                                        IdxColdecomp = IdxColdecomp0
                                    Else
                                        IdxColdecomp = Me.IdxColdecomp
                                    End If

                                    ' TargetGoal1 is the row's total cell, the cell whose value
                                    ' goal seeking drives.
                                    Dim TargetGoal1 As IRange = CurrentSheet.Cells(ColTotal & NumRowA)
                                    Dim CashRange As IRange = If(Coldecomp(IdxColdecomp) <> "", CurrentSheet.Cells(Coldecomp(IdxColdecomp) & NumRowA), 0)
                                    Dim CashPV As Object
                                    CashPV = Task.Minute.GetFieldValue(RwCnt, Me("C", MinutePVVal))
                                    Dim Ratio As Double = 1
                                    ' Ratio rescales every component by CashPV over the current
                                    ' total. For example, a total of 80 with CashPV 100 gives
                                    ' 1.25, and each component price is multiplied by 1.25 before
                                    ' the seek.
                                    If TargetGoal1.Value <> 0 And UseRatio = True Then Ratio = CashPV / TargetGoal1.Value
                                    If Coldecomp(1) <> "" Then CurrentSheet.Cells(Coldecomp(1) & NumRowA).Value = Lprices(1) * Ratio
                                    If Coldecomp(2) <> "" Then CurrentSheet.Cells(Coldecomp(2) & NumRowA).Value = Lprices(2) * Ratio
                                    If Coldecomp(3) <> "" Then CurrentSheet.Cells(Coldecomp(3) & NumRowA).Value = Lprices(3) * Ratio
                                    If Coldecomp(4) <> "" Then CurrentSheet.Cells(Coldecomp(4) & NumRowA).Value = Lprices(4) * Ratio
                                    If Coldecomp(5) <> "" Then CurrentSheet.Cells(Coldecomp(5) & NumRowA).Value = Lprices(5) * Ratio
                                    If Coldecomp(6) <> "" Then CurrentSheet.Cells(Coldecomp(6) & NumRowA).Value = Lprices(6) * Ratio
                                    Dim GoalSeekCash As Double
                                    ' For example, CashPV 100 with RatioTotal 1.2 gives a target
                                    ' of 120. A CashPV that is not a Double gives a target of 0.
                                    If TypeOf CashPV Is Double Then
                                        GoalSeekCash = CashPV * RatioTotal
                                    Else
                                        GoalSeekCash = 0
                                    End If
                                    ' GoalSeek changes CashRange until TargetGoal1 reaches
                                    ' GoalSeekCash. The outcome is judged by the distance check
                                    ' below.
                                    Dim GoalSeek1 As Boolean = TargetGoal1.GoalSeek(GoalSeekCash, CashRange)
                                    ' If goal seeking drove the preferred cell negative, that cell
                                    ' is restored to its original price and the seek is retried on
                                    ' the largest component, when that is another one with a column.
                                    If CashRange.Value < 0 And IdxColdecomp <> IdxColdecomp0 And Coldecomp(IdxColdecomp0) <> "" Then
                                        ' Here IdxColdecomp must equal Me.IdxColdecomp, since its
                                        ' only other possible value is IdxColdecomp0. So this
                                        ' restores the preferred cell before the seek moves to the
                                        ' largest component.
                                        CurrentSheet.Cells(Coldecomp(Me.IdxColdecomp) & NumRowA).Value = Lprices(Me.IdxColdecomp)
                                        CashRange = CurrentSheet.Cells(Coldecomp(IdxColdecomp0) & NumRowA)
                                        GoalSeek1 = TargetGoal1.GoalSeek(GoalSeekCash, CashRange)
                                    End If


                                    ' A row is flagged when the total ends more than 0.01 from the
                                    ' target, or when the changed cell is negative on a row with
                                    ' positive quantity. For example, a target of 120 reached as
                                    ' 119.98 is flagged.
                                    If Math.Abs(GoalSeekCash - TargetGoal1.Value) > 0.01 Or (CashRange.Value < 0 And ColQty > 0) Then
                                        CashRange.Interior.Color = Colors.Red
                                        ' ErrorGoal accumulates across all tasks and is shown in
                                        ' one message after the loop.
                                        ErrorGoal = ErrorGoal & CurrentSheet.Name & " - | Ligne " & NumRowA & " ; " & vbCrLf
                                    End If
                                End If
                                ' Runs after goal seeking, so the seek works on the full quantity.
                                ' By-total tasks then show quantity per task unit. For example, a
                                ' row quantity of 20 with a task quantity of 4 shows 5. A group
                                ' header's default quantity of 1 is kept.
                                If ColQuantity <> "" And Not (Dtype = 1 And ColQty = 0) Then CurrentSheet.Cells(ColQuantity & NumRowA).Value = If(ByTotal <> 1, ColQty, ColQty / Quantity)


                                ' Each Dtype 2 row extends the open group by one row.
                                If Dtype = 2 Then GroupQty = GroupQty + 1
                                Dim ErrorGoal1 As Double
                                ' On the last minute row, Dtype is reset to 0 so that a group
                                ' still open is closed by the check below.
                                If RwCnt = MNcnt Then
                                    Dtype = 0

                                    ' The balance row is inserted with the same insert-and-copy
                                    ' step, right after the last minute row.
                                    ActiveRow = ActiveRow + 1
                                    NumRowA = Val(CDbl(DuplicateRow) - 1 + ActiveRow).ToString
                                    NumRowB = Val(CDbl(DuplicateRow) + ActiveRow).ToString
                                    CurrentSheet.Cells("A" & NumRowA).EntireRow.Insert()
                                    CurrentSheet.Cells("A" & NumRowB).EntireRow.Copy(CurrentSheet.Cells("A" & NumRowA), PasteType.All, PasteOperation.None, False, False)

                                    ' The template's total formula is saved so it can be put back
                                    ' once the temporary SUM has been read.
                                    Dim TotalFormula As String = CurrentSheet.Cells(ColTotal & NumRowA).Formula

                                    ' With DuplicateRow "10" and the balance row at 15, this reads
                                    ' SUM over rows 10 to 14 of ColTotal.
                                    CurrentSheet.Cells(ColTotal & NumRowA).Formula = "=SUM(" & ColTotal & DuplicateRow & ":" & ColTotal & CStr(CDbl(NumRowA) - 1) & ")"

                                    Dim TotCalcule As Double = CurrentSheet.Cells(ColTotal & NumRowA).Value
                                    CurrentSheet.Cells(ColTotal & NumRowA).Formula = TotalFormula
                                    ' The gap counts only when RatioTotal is not 1, that is, when
                                    ' CheckBox1 is checked, TotalTask is not 0 and the ratio
                                    ' differs from 1.
                                    ErrorGoal1 = If(RatioTotal <> 1, Math.Abs(TotCalcule - ForcePV), 0)
                                    ' For example, ForcePV 1200 and TotCalcule 1199.50 give a gap
                                    ' of 0.50. The balance row's total is then sought to 0.50 and
                                    ' the whole row is painted red.
                                    If ErrorGoal1 > 0.005 Then
                                        If ColDescription <> "" Then CurrentSheet.Cells(ColDescription & NumRowA).Value = "Indiquer une description"
                                        If ColUnity <> "" Then CurrentSheet.Cells(ColUnity & NumRowA).Value = "Ens"
                                        If ColQuantity <> "" Then CurrentSheet.Cells(ColQuantity & NumRowA).Value = 1
                                        Dim TargetGoal1 As IRange = CurrentSheet.Cells(ColTotal & NumRowA)
                                        ' The local IdxColdecomp of the goal-seek block is out of
                                        ' scope here, so this is the form's IdxColdecomp field.
                                        Dim CashRange As IRange = CurrentSheet.Cells(Coldecomp(IdxColdecomp) & NumRowA)
                                        Dim GoalSeek1 As Boolean = TargetGoal1.GoalSeek(ForcePV - TotCalcule, CashRange)
                                        CurrentSheet.Cells("A" & NumRowA).EntireRow.Interior.Color = Colors.Red
                                    End If

                                End If
                                ' A group closes when a row that is not Dtype 2 follows one or
                                ' more Dtype 2 rows. The group is handed to LignesGroupees with
                                ' its header row and size.
                                If Dtype < 2 And GroupQty > 0 Then
                                    LignesGroupees(CurrentSheet, GroupRow, GroupQty)
                                    ' ActiveRow is pulled back by the group's size, so later rows
                                    ' start GroupQty rows higher.
                                    ActiveRow = ActiveRow - GroupQty
                                    GroupQty = 0
                                End If
                                ' GroupRow holds the header's sheet row number. For example,
                                ' DuplicateRow "10" with ActiveRow 3 gives 12.
                                If Dtype = 1 Then GroupRow = CInt(CDbl(DuplicateRow) - 1 + ActiveRow) : GroupQty = 0
                                If RwCnt = MNcnt And ErrorGoal1 > 0.005 Then
                                    ' NumRowA is recomputed after a possible group pull-back, so
                                    ' the reported row matches ActiveRow as it stands after
                                    ' grouping.
                                    NumRowA = Val(CDbl(DuplicateRow) - 1 + ActiveRow).ToString
                                    ErrorGoal = ErrorGoal & CurrentSheet.Name & " - | Ligne " & NumRowA & " ; " & vbCrLf
                                End If
                            Next
                            ' EraseArea is deleted on each generated sheet once all its rows are
                            ' written.
                            If EraseArea <> "" Then WorkbookView1.ActiveWorkbook.Worksheets(posImportSheet + 1 + posit).Cells(EraseArea).Delete()
                        End If
                    End If
                Next

            Catch ex As Exception
                ' An error stops generation for all remaining tasks and skips the save step.
                ' MustCancel is set on context before leaving.
                MessageBox.Show("Une erreur est apparue." & vbCrLf & vbCrLf & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                context.MustCancel = True
                Exit Sub
            Finally
                Cursor.Current = Cursors.Default
                WorkbookView1.ReleaseLock()
                WorkbookView2.ReleaseLock()
            End Try
            ' ErrorGoal is cleared after it is shown, so the next generation starts with an empty
            ' list.
            If Len(ErrorGoal) > 0 Then
                MessageBox.Show("Le fichier généré comporte peut être des erreurs de calcul (Valeurs négatives, valeurs forcées, problème d'arrondi...)" & vbCrLf & vbCrLf & "Regardez les postes : " & vbCrLf & ErrorGoal, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ErrorGoal = ""
            End If
            ' Drops the extension of NameUsed and appends a number from 0 to 9999. For example,
            ' "Devis.xls" becomes something like "Devis4821.xlsx".
            Dim SaveWorkbookName As String = IO.Path.GetFileNameWithoutExtension(NameUsed)
            SaveWorkbookName = SaveWorkbookName & Int(Rnd() * 10000).ToString & ".xlsx"

            Try
                Dim saveDialogueBox As New SaveFileDialog
                saveDialogueBox.Title = "Nom du fichier final"
                saveDialogueBox.Filter = "Excel files |*.xlsx"
                saveDialogueBox.InitialDirectory = PathUsed
                saveDialogueBox.FileName = SaveWorkbookName
                Dim dr As Integer
                ' The proposed name sits in PathUsed, and only .xlsx is offered as a filter.
                dr = saveDialogueBox.ShowDialog()
                If dr = DialogResult.OK Then
                    ' The view is locked again only for the save, because the earlier locks were
                    ' released in the Finally block above.
                    WorkbookView1.GetLock()
                    Try
                        WorkbookView1.ActiveWorkbook.SaveAs(saveDialogueBox.FileName, FileFormat.OpenXMLWorkbook)
                    Finally
                        WorkbookView1.ReleaseLock()
                    End Try
                    Dim OpenAnswer As Integer = MessageBox.Show("Le fichier " & saveDialogueBox.FileName & " a été enregistré correctement" & vbCrLf & "Voulez vous l'ouvrir ?", "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    ' On Yes, the saved file is opened in a visible Excel instance,
                    ' and that instance is quit if opening fails.
                    If OpenAnswer = DialogResult.Yes Then
                        Dim ExcelSim = New Microsoft.Office.Interop.Excel.Application
                        Try
                            ExcelSim.Visible = 1
                            ExcelSim.Workbooks.Open(saveDialogueBox.FileName)
                        Catch ex As Exception
                            ExcelSim.Quit()
                            MessageBox.Show("Erreur à l'ouverture : " & saveDialogueBox.FileName & vbCrLf & vbCrLf & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            context.MustCancel = True
                            Exit Sub
                        End Try

                    End If
                Else
                    ' Cancelling changes the caption, so the next click takes the save-only branch
                    ' and saves the sheets already generated without copying them again.
                    context.MustCancel = True
                    btnRun.Text = "Enregistrer fichier sous ..."
                    Exit Sub
                End If

            Catch ex As Exception
                MessageBox.Show("Une erreur est apparue." & vbCrLf & vbCrLf & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                context.MustCancel = True
            End Try
        Else
            ' Save-only branch: the same naming and dialog as above, but no checks, no generation
            ' and no offer to open the file.
            Dim SaveWorkbookName As String = IO.Path.GetFileNameWithoutExtension(NameUsed)
            SaveWorkbookName = SaveWorkbookName & Int(Rnd() * 10000).ToString & ".xlsx"

            Try
                Dim saveDialogueBox As New SaveFileDialog
                saveDialogueBox.Title = "Nom du fichier final"
                saveDialogueBox.Filter = "Excel files |*.xlsx"
                saveDialogueBox.InitialDirectory = PathUsed
                saveDialogueBox.FileName = SaveWorkbookName
                Dim dr As Integer
                dr = saveDialogueBox.ShowDialog()
                ' Cancelling here leaves the caption and MustCancel unchanged.
                If dr = DialogResult.OK Then
                    WorkbookView1.GetLock()
                    Try
                        WorkbookView1.ActiveWorkbook.SaveAs(saveDialogueBox.FileName, FileFormat.OpenXMLWorkbook)
                    Finally
                        WorkbookView1.ReleaseLock()
                    End Try
                    MessageBox.Show("Le fichier " & saveDialogueBox.FileName & " a été enregistré correctement", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show("Une erreur est apparue." & vbCrLf & vbCrLf & ex.Message, "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Error)
                context.MustCancel = True
            End Try
        End If
    End Sub
End Class
