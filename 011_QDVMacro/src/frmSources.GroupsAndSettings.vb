' Two steps of a sheet-processing form share class fields. CoeffVerified reads the settings sheet
' shown in WorkbookView2 into those fields and checks them. It stops at the first bad entry,
' returning True with a message. LignesGroupees then uses the decomposition columns (Coldecomp,
' IdxColdecomp) and ColTotal to collapse one group of detail rows into its header row. It
' goal-seeks one decomposition cell so the header's own total formula matches the detail total,
' and adds any failure to ErrorGoal. CoeffVerified must therefore run and return False before
' LignesGroupees is called.
#Region "Imports"
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports Microsoft.Office.Interop

Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Windows.Forms

Imports Qdv.UserApi
#End Region

Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

    ''' <summary>
    ''' Sums each decomposition column's detail rows into the header row as fixed values. It then
    ''' goal-seeks one of those header cells until the header total matches the summed detail total.
    ''' Last, it deletes the detail rows, so the header row alone keeps the group's figures.
    ''' </summary>
    Private Sub LignesGroupees(ByRef Worksheet As SpreadsheetGear.IWorksheet, ByRef Row1Group As Integer, ByVal RowEndGroup As Integer)

        ' RowEndGroup comes in as the number of detail rows and becomes the last detail row here.
        ' For example, Row1Group 10 and 5 rows give rows 11 to 15.
        RowEndGroup = Row1Group + RowEndGroup

        Dim Ratio As New List(Of Double)

        ' The leading 0 shifts the list so that Ratio(i) is the sum of Coldecomp(i), 0 for a
        ' column left empty.
        Ratio.Add(0)  'Retire -1 à IdxColdecomp pour être juste

        'Set les ratios pour les colonnes à décomposer
        For i As Integer = 1 To 6
            ' An empty column still gets a 0 entry so Ratio indexes stay in step with Coldecomp
            ' and IdxColdecomp; no formula is written for it.
            If Coldecomp(i) = "" Then Ratio.Add(0) : Continue For
            ' Writes the detail sum into the header cell, e.g. =SUM over rows 11 to 15 for a group
            ' headed at row 10. The value copy that follows replaces this formula with its result.
            ' GoalSeek can then vary the cell, and deleting the detail rows later cannot disturb
            ' it.
            Worksheet.Cells(Coldecomp(i) & Row1Group).Formula = "=SUM(" & Coldecomp(i) & (Row1Group + 1) & ":" & Coldecomp(i) & RowEndGroup & ")"

            '***************Reset ratio à 0 au cas où***************
            Worksheet.Cells(Coldecomp(i) & Row1Group).Copy(Worksheet.Cells(Coldecomp(i) & Row1Group), PasteType.Values, PasteOperation.None, False, False)
            '*******************************************************
            Ratio.Add(Worksheet.Cells(Coldecomp(i) & Row1Group).Value)

            'Set en rouge si negatif
            If Worksheet.Cells(Coldecomp(i) & Row1Group).Value < 0 Then
                ' The red fill stays on the header cell after the detail rows are removed, so a
                ' negative column sum remains visible.
                Dim CellInterior As SpreadsheetGear.IInterior = Worksheet.Cells(Coldecomp(i) & Row1Group).Interior
                CellInterior.Color = Colors.Red
            End If
        Next


        'GoalSeek
        Dim Total As Double
        ' The total cell's own formula is kept aside because the SUM written next is only
        ' temporary.
        Dim StoreTotalCellFormula As String
        StoreTotalCellFormula = Worksheet.Cells(ColTotal & Row1Group).Formula

        ' The detail total must be read now, while the detail rows still exist; it becomes the
        ' GoalSeek target.
        Worksheet.Cells(ColTotal & Row1Group).Formula = "=SUM(" & ColTotal & (Row1Group + 1) & ":" & ColTotal & RowEndGroup & ")"
        Total = Worksheet.Cells(ColTotal & Row1Group).Value

        ' After the restore, the header total is again computed by its own formula. GoalSeek then
        ' has to move the decomposition cell until that formula reaches the summed detail total.
        Worksheet.Cells(ColTotal & Row1Group).Formula = StoreTotalCellFormula
        ' Ratio(0) is always 0, so Pos is either -1 (no column sums to 1 or more) or a real column
        ' index. For example, Ratio = 0, 0, 0.4, 3 gives Pos 3.
        Dim Pos As Integer = Ratio.FindIndex(Function(p) p >= 1) 'Find first index with value >=1
        Dim GoalFound As Boolean
        ' When no column reaches 1, no search runs and no error is recorded; the detail rows are
        ' still deleted below.
        If Pos > 0 Then 'Strictement positif dans le cas où toutes les autres colonnes seraient négatives
            Dim PosCell As Integer = 0
            Dim CelltoGoal As IRange

            ' When the main column sums to less than 1, the search works on the column found at
            ' Pos, the first one summing to 1 or more, instead of the main column.
            If Ratio(IdxColdecomp) < 1 Then 'Si colonne à décomposer < à 1
                ' With the ratios 0, 0, 0.4, 3 and IdxColdecomp 2, the main column's 0.4 is below
                ' 1, so the search moves to column 3.
                PosCell = Pos  'on cherche à obtenir positif dans une colonne positive
            Else
                PosCell = IdxColdecomp  'on cherche le résultat dans la colonne à décomposer principale
            End If
            ' The header-row total cell is both the GoalSeek target and the value checked against
            ' Total afterwards.
            Dim TotalRangeCell As IRange = Worksheet.Cells(ColTotal & Row1Group)
            CelltoGoal = If(Coldecomp(PosCell) <> "", Worksheet.Cells(Coldecomp(PosCell) & Row1Group), 0)

            ' GoalSeek changes CelltoGoal until the total cell equals Total, and its result is
            ' kept in GoalFound.
            GoalFound = TotalRangeCell.GoalSeek(Total, CelltoGoal)

            ' A negative result triggers a second attempt. The main column's header cell gets back
            ' its frozen sum from Ratio, and the search reruns on the column at Pos. If PosCell
            ' was already Pos, the same cell is searched again.
            If CelltoGoal.Value < 0 Then

                'replace initial value
                Worksheet.Cells(Coldecomp(IdxColdecomp) & Row1Group).Value = Ratio(IdxColdecomp)

                'changement de cellule à décomposer
                CelltoGoal = Worksheet.Cells(Coldecomp(Pos) & Row1Group)

                'Changement de colonne de décomposition
                GoalFound = TotalRangeCell.GoalSeek(Total, CelltoGoal)
            End If

            ' A gap above 0.01 counts as a miss. For example, with Total 1000, reaching 999.995
            ' passes, but 999.9 fails, as does any negative changing cell.
            If (Math.Abs(Total - TotalRangeCell.Value) > 0.01) Or CelltoGoal.Value < 0 Then
                With CelltoGoal.Interior
                    .Color = Colors.Red
                End With
                ' ErrorGoal is only appended to, so it gathers one sheet-and-row entry for each
                ' failed group across calls.
                ErrorGoal = ErrorGoal & Worksheet.Name & " - | Ligne " & Row1Group & " ; " & vbNewLine
            End If

        End If

        ' Removes detail rows Row1Group+1 to RowEndGroup, e.g. 11 to 15, whatever the outcome of
        ' the search. The header row keeps the frozen sums and the sought value.
        Worksheet.Cells("A" & (Row1Group + 1) & ":A" & RowEndGroup).EntireRow.Delete()

    End Sub

    ''' <summary>
    ''' Loads every setting from named cells on WorkbookView2's active sheet into class fields. It
    ''' returns True as soon as one check fails, with the reason in Param, and False only when every
    ''' check passes.
    ''' </summary>
    Private Function CoeffVerified(ByRef Param As String) As Boolean
        ' Protection is put back only just before the final Return False. Every early Return True
        ' leaves the active sheet of WorkbookView1 unprotected.
        WorkbookView1.ActiveWorkbook.ActiveWorksheet.Unprotect("a")

        ' SheetName is the only setting rejected for being empty outright.
        SheetName = WorkbookView2.ActiveWorksheet.Cells("SheetName").Text
        If SheetName = "" Then
            Param = "Le nom de la feuille à dupliquer n'est pas renseigné"
            Return True
        End If

        EraseArea = WorkbookView2.ActiveWorksheet.Cells("EraseArea").Text
        ' EraseArea may be left empty; a non-empty value must contain a colon.
        If EraseArea <> "" And Not EraseArea.Contains(":") Then
            Param = "La ou les colonnes à effacer lors de la copie sont mal renseignées"
            Return True
        End If

        '------------WBS Item-------------------
        WBSItem = WorkbookView2.ActiveWorksheet.Cells("WBSItem").Text
        WBSItemVal = WorkbookView2.ActiveWorksheet.Cells("WBSItemVal").Text
        ' Pattern for the WBS, extra-data and general-parameter checks: when the numeric companion
        ' cell exceeds 1, the reference text must contain "$". CDbl raises an exception rather
        ' than returning a message if the companion text is empty or not a number.
        If CDbl(WBSItemVal) > 1 And Not WBSItem.Contains("$") Then
            Param = "L'Item du WBS n'est pas renseigné"
            Return True
        End If

        '------------WBS Description-------------------
        WBSDescription = WorkbookView2.ActiveWorksheet.Cells("WBSDescription").Text
        WBSDescriptionVal = WorkbookView2.ActiveWorksheet.Cells("WBSDescriptionVal").Text()
        If CDbl(WBSDescriptionVal) > 1 And Not WBSDescription.Contains("$") Then
            Param = "La Description du WBS n'est pas renseignée"
            Return True
        End If

        '------------WBS Unity-------------------
        WBSUnity = WorkbookView2.ActiveWorksheet.Cells("WBSUnity").Text
        WBSUnityVal = WorkbookView2.ActiveWorksheet.Cells("WBSUnityVal").Text()
        If CDbl(WBSUnityVal) > 1 And Not WBSUnity.Contains("$") Then
            Param = "L'Unité du WBS n'est pas renseignée"
            Return True
        End If

        '------------WBS Quantity-------------------
        WBSQuantity = WorkbookView2.ActiveWorksheet.Cells("WBSQuantity").Text
        WBSQuantityVal = WorkbookView2.ActiveWorksheet.Cells("WBSQuantityVal").Text()
        If CDbl(WBSQuantityVal) > 1 And Not WBSQuantity.Contains("$") Then
            Param = "La Quantité du WBS n'est pas renseignée"
            Return True
        End If

        '------------Donnée supp 1---------------------
        Donnee1Cell = WorkbookView2.ActiveWorksheet.Cells("Donnee1Cell").Text
        Donnee1Val = WorkbookView2.ActiveWorksheet.Cells("Donnee1Val").Text
        If CDbl(Donnee1Val) > 1 And Not Donnee1Cell.Contains("$") Then
            Param = "La 1ère donnée supplémentaire n'est pas renseignée"
            Return True
        End If

        '------------Donnée supp 2---------------------
        Donnee2Cell = WorkbookView2.ActiveWorksheet.Cells("Donnee2Cell").Text
        Donnee2Val = WorkbookView2.ActiveWorksheet.Cells("Donnee2Val").Text
        If CDbl(Donnee2Val) > 1 And Not Donnee2Cell.Contains("$") Then
            Param = "La 2ème donnée supplémentaire n'est pas renseignée"
            Return True
        End If

        '------------Donnée supp 3---------------------
        Donnee3Cell = WorkbookView2.ActiveWorksheet.Cells("Donnee3Cell").Text
        Donnee3Val = WorkbookView2.ActiveWorksheet.Cells("Donnee3Val").Text
        If CDbl(Donnee3Val) > 1 And Not Donnee3Cell.Contains("$") Then
            Param = "La 3ème donnée supplémentaire n'est pas renseignée"
            Return True
        End If

        '------------Donnée supp 4---------------------
        Donnee4Cell = WorkbookView2.ActiveWorksheet.Cells("Donnee4Cell").Text
        Donnee4Val = WorkbookView2.ActiveWorksheet.Cells("Donnee4Val").Text
        If CDbl(Donnee4Val) > 1 And Not Donnee4Cell.Contains("$") Then
            Param = "La 4ème donnée supplémentaire n'est pas renseignée"
            Return True
        End If

        '------------WBS PV-------------------
        WBSPV = WorkbookView2.ActiveWorksheet.Cells("WBSPV").Text
        WBSPVVal = WorkbookView2.ActiveWorksheet.Cells("WBSPVVal").Text
        If CDbl(WBSPVVal) > 1 And Not WBSPV.Contains("$") Then
            Param = "Le PV Unitaire du WBS n'est pas renseigné"
            Return True
        End If

        '-------------------------------
        '-----ligne à dupliquer-----------
        DuplicateRow = WorkbookView2.ActiveWorksheet.Cells("DuplicateRow").Text
        ' The row to duplicate must contain a colon in every case, with no companion value to
        ' switch the check off.
        If Not DuplicateRow.Contains(":") Then
            Param = ("La ligne a dupliquer n'est pas renseignée")
            Return True
        End If

        '-----colonne Description-------------
        ColDescription = WorkbookView2.ActiveWorksheet.Cells("ColDescription").Text
        ColDescriptionVal = WorkbookView2.ActiveWorksheet.Cells("ColDescriptionVal").Text
        ' Column settings follow the same companion-value rule as the WBS ones, but require a
        ' colon instead of "$".
        If CDbl(ColDescriptionVal) > 1 And Not ColDescription.Contains(":") Then
            Param = ("La colonne pour inscrire la Description des minutes n'est pas renseignée")
            Return True
        End If

        '-----colonne Unity-------------
        ColUnity = WorkbookView2.ActiveWorksheet.Cells("ColUnity").Text
        ColUnityVal = WorkbookView2.ActiveWorksheet.Cells("ColUnityVal").Text
        If CDbl(ColUnityVal) > 1 And Not ColUnity.Contains(":") Then
            Param = ("La colonne pour inscrire l'Unité des minutes n'est pas renseignée")
            Return True
        End If

        '-----colonne Quantity-------------
        ColQuantity = WorkbookView2.ActiveWorksheet.Cells("ColQuantity").Text
        ColQuantityVal = WorkbookView2.ActiveWorksheet.Cells("ColQuantityVal").Text
        If CDbl(ColQuantityVal) > 1 And Not ColQuantity.Contains(":") Then
            Param = ("La colonne pour inscrire la Quantité des minutes n'est pas renseignée")
            Return True
        End If

        '--------------Colonne sup 1--------------
        MinutesCol1Sup = WorkbookView2.ActiveWorksheet.Cells("MinutesCol1Sup").Text
        MinutesCol1SupVal = WorkbookView2.ActiveWorksheet.Cells("MinutesCol1SupVal").Text
        If CDbl(MinutesCol1SupVal) > 1 And Not MinutesCol1Sup.Contains(":") Then
            Param = "La 1ère colonne supplémentaire n'est pas renseignée"
            Return True
        End If

        '--------------Colonne sup 2--------------
        MinutesCol2Sup = WorkbookView2.ActiveWorksheet.Cells("MinutesCol2Sup").Text
        MinutesCol2SupVal = WorkbookView2.ActiveWorksheet.Cells("MinutesCol2SupVal").Text
        If CDbl(MinutesCol2SupVal) > 1 And Not MinutesCol2Sup.Contains(":") Then
            Param = "La 2ème colonne supplémentaire n'est pas renseignée"
            Return True
        End If

        '--------------Colonne sup 3--------------
        MinutesCol3Sup = WorkbookView2.ActiveWorksheet.Cells("MinutesCol3Sup").Text
        MinutesCol3SupVal = WorkbookView2.ActiveWorksheet.Cells("MinutesCol3SupVal").Text
        If CDbl(MinutesCol3SupVal) > 1 And Not MinutesCol3Sup.Contains(":") Then
            Param = "La 3ème colonne supplémentaire n'est pas renseignée"
            Return True
        End If

        '--------------Colonne sup 4--------------
        MinutesCol4Sup = WorkbookView2.ActiveWorksheet.Cells("MinutesCol4Sup").Text
        MinutesCol4SupVal = WorkbookView2.ActiveWorksheet.Cells("MinutesCol4SupVal").Text
        If CDbl(MinutesCol4SupVal) > 1 And Not MinutesCol4Sup.Contains(":") Then
            Param = "La 4ème colonne supplémentaire n'est pas renseignée"
            Return True
        End If

        '--------------Colonne PV Minutes--------------
        MinutePV = WorkbookView2.ActiveWorksheet.Cells("MinutePV").Text
        ' MinutePV and its companion value are read but not checked.
        MinutePVVal = WorkbookView2.ActiveWorksheet.Cells("MinutePVVal").Text
        '--------------Colonnes à décomposer--------------
        Coldecomp(1) = WorkbookView2.ActiveWorksheet.Cells("Col1decomp").Text
        Coldecomp(2) = WorkbookView2.ActiveWorksheet.Cells("Col2decomp").Text
        Coldecomp(3) = WorkbookView2.ActiveWorksheet.Cells("Col3decomp").Text
        Coldecomp(4) = WorkbookView2.ActiveWorksheet.Cells("Col4decomp").Text
        Coldecomp(5) = WorkbookView2.ActiveWorksheet.Cells("Col5decomp").Text
        Coldecomp(6) = WorkbookView2.ActiveWorksheet.Cells("Col6decomp").Text

        'Set boolean UseRatio
        UseRatio = False
        'Test colonnes à decomposer
        If WorkbookView2.ActiveWorksheet.Cells("Col1Comp").Text.ToUpper.Contains("X") Then
            If Not Coldecomp(1).Contains(":") Then
                Param = "La 1ere colonne à décomposer n'est pas renseignée"
                Return True
            ElseIf WorkbookView2.ActiveWorksheet.Cells("Col1Comp").Text.ToUpper.Contains("XX") Then
                UseRatio = True
            End If
            IdxColdecomp = 1
        End If
        If WorkbookView2.ActiveWorksheet.Cells("Col2Comp").Text.ToUpper.Contains("X") Then
            If Not Coldecomp(2).Contains(":") Then
                Param = "La 2ème colonne à décomposer n'est pas renseignée"
                Return True
            ElseIf WorkbookView2.ActiveWorksheet.Cells("Col2Comp").Text.ToUpper.Contains("XX") Then
                UseRatio = True
            End If
            IdxColdecomp = 2
        End If
        If WorkbookView2.ActiveWorksheet.Cells("Col3Comp").Text.ToUpper.Contains("X") Then
            If Not Coldecomp(3).Contains(":") Then
                Param = "La 3ème colonne à décomposer n'est pas renseignée"
                Return True
            ElseIf WorkbookView2.ActiveWorksheet.Cells("Col3Comp").Text.ToUpper.Contains("XX") Then
                UseRatio = True
            End If
            IdxColdecomp = 3
        End If
        If WorkbookView2.ActiveWorksheet.Cells("Col4Comp").Text.ToUpper.Contains("X") Then
            If Not Coldecomp(4).Contains(":") Then
                Param = "La 4ème colonne à décomposer n'est pas renseignée"
                Return True
            ElseIf WorkbookView2.ActiveWorksheet.Cells("Col4Comp").Text.ToUpper.Contains("XX") Then
                UseRatio = True
            End If
            IdxColdecomp = 4
        End If
        If WorkbookView2.ActiveWorksheet.Cells("Col5Comp").Text.ToUpper.Contains("X") Then
            If Not Coldecomp(5).Contains(":") Then
                Param = "La 5ème colonne à décomposer n'est pas renseignée"
                Return True
            ElseIf WorkbookView2.ActiveWorksheet.Cells("Col5Comp").Text.ToUpper.Contains("XX") Then
                UseRatio = True
            End If
            IdxColdecomp = 5
        End If
        If WorkbookView2.ActiveWorksheet.Cells("Col6Comp").Text.ToUpper.Contains("X") Then
            If Not Coldecomp(6).Contains(":") Then
                Param = "La 6ème colonne à décomposer n'est pas renseignée"
                Return True
            ElseIf WorkbookView2.ActiveWorksheet.Cells("Col6Comp").Text.ToUpper.Contains("XX") Then
                UseRatio = True
            End If
            IdxColdecomp = 6
        End If

        ' IdxColdecomp is assigned here only when some marker is found, so this check catches a
        ' sheet with no flagged column only if the field is still 0.
        If IdxColdecomp = 0 Then
            Param = "Aucune colonne à décomposer n'est renseignée"
            Return True
        End If

        ' ColTotal is required unconditionally and must contain a colon; LignesGroupees uses it
        ' for the header total cell.
        ColTotal = WorkbookView2.ActiveWorksheet.Cells("ColTotal").Text
        If Not ColTotal.Contains(":") Then
            Param = ("Le colonne Total Général n'est pas renseignée")
            Return True
        End If

        '---Suivi Paramètres Généraux-------------
        Param1Cell = WorkbookView2.ActiveWorksheet.Cells("Param1Cell").Text
        Param1Val = WorkbookView2.ActiveWorksheet.Cells("Param1Val").Text
        ' General parameters 1 to 4 use the same rule as the WBS settings: companion above 1
        ' requires "$" in the reference.
        If CDbl(Param1Val) > 1 And Not Param1Cell.Contains("$") Then
            Param = "Le 1er paramètre général n'est pas renseigné"
            Return True
        End If

        Param2Cell = WorkbookView2.ActiveWorksheet.Cells("Param2Cell").Text
        Param2Val = WorkbookView2.ActiveWorksheet.Cells("Param2Val").Text
        If CDbl(Param2Val) > 1 And Not Param2Cell.Contains("$") Then
            Param = "Le 2ème paramètre général n'est pas renseigné"
            Return True
        End If

        Param3Cell = WorkbookView2.ActiveWorksheet.Cells("Param3Cell").Text
        Param3Val = WorkbookView2.ActiveWorksheet.Cells("Param3Val").Text
        If CDbl(Param3Val) > 1 And Not Param3Cell.Contains("$") Then
            Param = "Le 3ème paramètre général n'est pas renseigné"
            Return True
        End If

        Param4Cell = WorkbookView2.ActiveWorksheet.Cells("Param4Cell").Text
        Param4Val = WorkbookView2.ActiveWorksheet.Cells("Param4Val").Text
        If CDbl(Param4Val) > 1 And Not Param4Cell.Contains("$") Then
            Param = "Le 4ème paramètre général n'est pas renseigné"
            Return True
        End If

        '---Suivi Coefficients-------------
        Coeff1Val = WorkbookView2.ActiveWorksheet.Cells("Coeff1Val").Value
        Coeff2Val = WorkbookView2.ActiveWorksheet.Cells("Coeff2Val").Value
        Coeff3Val = WorkbookView2.ActiveWorksheet.Cells("Coeff3Val").Value
        Coeff4Val = WorkbookView2.ActiveWorksheet.Cells("Coeff4Val").Value
        Coeff5Val = WorkbookView2.ActiveWorksheet.Cells("Coeff5Val").Value
        Coeff6Val = WorkbookView2.ActiveWorksheet.Cells("Coeff6Val").Value

        ' The accepted range is 0 to 100 inclusive. For example, 100 passes, while 100.5 or -0.1
        ' is rejected.
        If Coeff1Val < 0 Or Coeff1Val > 100 Then
            Param = "Le 1er coefficient n'a pas une valeur comprise entre 0 et 100"
            Return True
        End If
        If Coeff2Val < 0 Or Coeff2Val > 100 Then
            Param = "Le 2ème coefficient n'a pas une valeur comprise entre 0 et 100"
            Return True
        End If
        If Coeff3Val < 0 Or Coeff3Val > 100 Then
            Param = "Le 3ème coefficient n'a pas une valeur comprise entre 0 et 100"
            Return True
        End If
        If Coeff4Val < 0 Or Coeff4Val > 100 Then
            Param = "Le 4ème coefficient n'a pas une valeur comprise entre 0 et 100"
            Return True
        End If
        If Coeff5Val < 0 Or Coeff5Val > 100 Then
            Param = "Le 5ème coefficient n'a pas une valeur comprise entre 0 et 100"
            Return True
        End If
        If Coeff6Val < 0 Or Coeff6Val > 100 Then
            Param = "Le 6ème coefficient n'a pas une valeur comprise entre 0 et 100"
            Return True
        End If

        Coeff1Cell = WorkbookView2.ActiveWorksheet.Cells("Coeff1Cell").Text
        Coeff2Cell = WorkbookView2.ActiveWorksheet.Cells("Coeff2Cell").Text
        Coeff3Cell = WorkbookView2.ActiveWorksheet.Cells("Coeff3Cell").Text
        Coeff4Cell = WorkbookView2.ActiveWorksheet.Cells("Coeff4Cell").Text
        Coeff5Cell = WorkbookView2.ActiveWorksheet.Cells("Coeff5Cell").Text
        Coeff6Cell = WorkbookView2.ActiveWorksheet.Cells("Coeff6Cell").Text

        ' A destination cell containing "$" is required only for a strictly positive coefficient,
        ' so a coefficient of 0 may leave its destination blank.
        If Coeff1Val > 0 And Not Coeff1Cell.Contains("$") Then
            Param = "La cellule de destination du 1er coefficient n'est pas renseignée"
            Return True
        End If
        If Coeff2Val > 0 And Not Coeff2Cell.Contains("$") Then
            Param = "La cellule de destination du 2ème coefficient n'est pas renseignée"
            Return True
        End If
        If Coeff3Val > 0 And Not Coeff3Cell.Contains("$") Then
            Param = "La cellule de destination du 3ème coefficient n'est pas renseignée"
            Return True
        End If
        If Coeff4Val > 0 And Not Coeff4Cell.Contains("$") Then
            Param = "La cellule de destination du 4ème coefficient n'est pas renseignée"
            Return True
        End If
        If Coeff5Val > 0 And Not Coeff5Cell.Contains("$") Then
            Param = "La cellule de destination du 5ème coefficient n'est pas renseignée"
            Return True
        End If
        If Coeff6Val > 0 And Not Coeff6Cell.Contains("$") Then
            Param = "La cellule de destination du 6ème coefficient n'est pas renseignée"
            Return True
        End If

        ' Reached only when every check has passed; the sheet is protected again before the False
        ' result signals success.
        WorkbookView1.ActiveWorkbook.ActiveWorksheet.Protect("a")

        Return False
    End Function

End Class
