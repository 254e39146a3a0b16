' Holds the checking, pricing and event code of frmSources. ParamVerified runs a fixed sequence of
' cell, row and column checks over the mapping. For the general parameters and coefficients that
' pass, it writes their values into the active sheet of WorkbookView1. ParamVerified and
' ListVerified both return True when something is wrong. SellingPrice adds up, for one minute row
' of a task, the unit prices of the fields whose kind maps to a given column. The handlers close
' the form after an unsaved-changes prompt, toggle editing of WorkbookView2, warn about forced
' prices and switch the list sources of the shapes in WorkbookView2.
Imports SpreadsheetGear

Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

#Region "Déclaration"


#End Region

#Region "Méthodes"


    ''' <summary>
    ''' The result is inverted: True means a check failed, and Param then holds the French label of
    ''' the first failing setting. False, with Param set to "", means every check passed. Checks
    ''' stop at the first failure. Parameters and coefficients earlier in the order have already
    ''' been written to the sheet by then; later ones are not written.
    ''' </summary>
    Private Function ParamVerified(ByRef Param As String) As Boolean

        ' The sheet is unprotected first because the parameter and coefficient cells further down
        ' are written into it.
        WorkbookView1.ActiveWorkbook.ActiveWorksheet.Unprotect("a")

        Dim Cell As String = ""

        'parametres 1 ieme partie
        If Not CellIsCorrect(WBSItem) Then
            ' The order of these checks decides which label is reported when several settings are
            ' wrong.
            Param = "Item du WBS"
            Return True
        End If
        If Not CellIsCorrect(WBSDescription) Then
            Param = "Description du WBS"
            Return True
        End If
        If Not CellIsCorrect(WBSUnity) Then
            Param = "Unité du WBS"
            Return True
        End If
        If Not CellIsCorrect(WBSQuantity) Then
            Param = "Quantité du WBS"
            Return True
        End If
        If Not CellIsCorrect(Donnee1Cell) Then
            Param = "1ere donnée supplémentaire"
            Return True
        End If
        If Not CellIsCorrect(Donnee2Cell) Then
            Param = "2ème donnée supplémentaire"
            Return True
        End If
        If Not CellIsCorrect(Donnee3Cell) Then
            Param = "3ème donnée supplémentaire"
            Return True
        End If
        If Not CellIsCorrect(Donnee4Cell) Then
            Param = "4ème donnée supplémentaire"
            Return True
        End If
        If Not CellIsCorrect(WBSPV) Then
            Param = "PV unitaire du WBS"
            Return True
        End If
        ' The duplicated row goes through RowIsCorrect, and the minute columns through
        ' ColIsCorrect. The WBS cells above use CellIsCorrect instead.
        If Not RowIsCorrect(DuplicateRow) Then
            Param = "Ligne à dupliquer"
            Return True
        End If
        If Not ColIsCorrect(ColDescription) Then
            Param = "Description des minutes"
            Return True
        End If
        If Not ColIsCorrect(ColUnity) Then
            Param = "Unité des minutes"
            Return True
        End If
        If Not ColIsCorrect(ColQuantity) Then
            Param = "Quantité des minutes"
            Return True
        End If
        If Not ColIsCorrect(MinutesCol1Sup) Then
            Param = "1ere colonne supplémentaire"
            Return True
        End If
        If Not ColIsCorrect(MinutesCol2Sup) Then
            Param = "2ème colonne supplémentaire"
            Return True
        End If
        If Not ColIsCorrect(MinutesCol3Sup) Then
            Param = "3ème colonne supplémentaire"
            Return True
        End If
        If Not ColIsCorrect(MinutesCol4Sup) Then
            Param = "4ème colonne supplémentaire"
            Return True
        End If
        If Not ColIsCorrect(MinutePV) Then
            Param = "PV unitaire des minutes"
            Return True
        End If
        If Not ColIsCorrect(ColTotal) Then
            Param = "Colonne Total général"
            Return True
        End If


        ' on vérifie les paramètres de décomposition
        If Not ColIsCorrect(Coldecomp(1)) Then
            ' Only decomposition entries 1 to 6 are checked here; index 0 of Coldecomp is not
            ' read.
            Param = "Décomposition 1"
            Return True
        End If
        If Not ColIsCorrect(Coldecomp(2)) Then
            Param = "Décomposition 2"
            Return True
        End If
        If Not ColIsCorrect(Coldecomp(3)) Then
            Param = "Décomposition 3"
            Return True
        End If
        If Not ColIsCorrect(Coldecomp(4)) Then
            Param = "Décomposition 4"
            Return True
        End If
        If Not ColIsCorrect(Coldecomp(5)) Then
            Param = "Décomposition 5"
            Return True
        End If
        If Not ColIsCorrect(Coldecomp(6)) Then
            Param = "Décomposition 6"
            Return True
        End If
        If Not CellIsCorrect(Param1Cell) Then
            Param = "1er paramètre général"
            Return True
        Else
            ' An empty address means the parameter is not mapped, so nothing is written. The
            ' chosen value is shifted by 2 to index Listvariables; for example Param1Val 2 reads
            ' Listvariables(0) and 5 reads Listvariables(3).
            If Param1Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Param1Cell).Formula = GlobalVariable.GetVariableValue(Listvariables(Param1Val - 2)) ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Param2Cell) Then
            Param = "2ème paramètre général"
            Return True
        Else
            If Param2Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Param2Cell).Formula = GlobalVariable.GetVariableValue(Listvariables(Param2Val - 2)) ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Param3Cell) Then
            Param = "3ème paramètre général"
            Return True
        Else
            If Param3Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Param3Cell).Formula = GlobalVariable.GetVariableValue(Listvariables(Param3Val - 2)) ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Param4Cell) Then
            Param = "4ème paramètre général"
            Return True
        Else
            If Param4Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Param4Cell).Formula = GlobalVariable.GetVariableValue(Listvariables(Param4Val - 2)) ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Coeff1Cell) Then
            Param = "1er coefficient"
            Return True
        Else
            If Coeff1Cell <> "" Then
                ' Coefficients are written as stored in Coeff1Val to Coeff6Val, with no
                ' GlobalVariable lookup as the parameters above have.
                WorkbookView1.ActiveWorksheet.Range.Cells(Coeff1Cell).Formula = Coeff1Val ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Coeff2Cell) Then
            Param = "2ème coefficient"
            Return True
        Else
            If Coeff2Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Coeff2Cell).Formula = Coeff2Val ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Coeff3Cell) Then
            Param = "3ème coefficient"
            Return True
        Else
            If Coeff3Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Coeff3Cell).Formula = Coeff3Val ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Coeff4Cell) Then
            Param = "4ème coefficient"
            Return True
        Else
            If Coeff4Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Coeff4Cell).Formula = Coeff4Val ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Coeff5Cell) Then
            Param = "5ème coefficient"
            Return True
        Else
            If Coeff5Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Coeff5Cell).Formula = Coeff5Val ' On affecte sa valeur à la cellule 
            End If
        End If
        If Not CellIsCorrect(Coeff6Cell) Then
            Param = "6ème coefficient"
            Return True
        Else
            If Coeff6Cell <> "" Then
                WorkbookView1.ActiveWorksheet.Range.Cells(Coeff6Cell).Formula = Coeff6Val ' On affecte sa valeur à la cellule 
            End If
        End If

        ' Reached only when every check above passed.
        Param = ""
        Return False


    End Function


    ''' <summary>
    ''' Same inverted sense as ParamVerified: True as soon as one item in MyFirstListView has Tag 0.
    ''' False when no item does, including when the list is empty.
    ''' </summary>
    Private Function ListVerified() As Boolean
        For Each item As ListViewItem In MyFirstListView.Items
            If item.Tag = 0 Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Sums the calculated unit selling price of every field in SetOfField whose kind, passed
    ''' through ReturnTag, equals Mycol, for minute row Row. For example, two matching fields at 10
    ''' and 2.5 give 12.5; no match gives 0.
    ''' </summary>
    Public Function SellingPrice(ByVal Mycol As Integer, ByVal Task As Qdv.UserApi.ITask, ByVal Row As String) As Double
        Dim TempColk As Integer
        Dim PriceSum As Double
        Dim PrixParKind As Double

        For Each Kind In SetOfField

            ' Row is converted with CInt, so it must hold a whole row number.
            TempColk = ReturnTag(Task.Minute.GetFieldValue(CInt(Row), Kind & "_KindID"))

            ' Fields whose kind maps to another column are skipped. Several fields can map to the
            ' same column, and their prices add up.
            If Mycol = TempColk Then
                PrixParKind = Task.Minute.GetFieldValue(CInt(Row), Kind & "_CalculatedSellingPricePerUnit")
                PriceSum += Val(PrixParKind)
            End If
        Next
        'L'utilisation de Val enlève l'erreur de casting mais implique d'autres erreurs ex:"1e-05"
        SellingPrice = PriceSum
    End Function

#End Region

#Region " Evènements "

    ''' <summary>
    ''' With modif set, the user must confirm; Cancel leaves the form open and the context
    ''' untouched. MessageBox.Show returns a DialogResult whose OK value equals vbOK (1), so the
    ''' comparison holds. Both closing paths set MustCancel before Close.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        If modif = True Then
            Dim result As Integer = MessageBox.Show("Vous n'avez pas enregistré vos dernières modifications." & vbCrLf & vbCrLf & "Etes-vous sûr de vouloir quitter ?", "Attention", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

            If result = vbOK Then
                context.MustCancel = True
                Me.Close()
            End If
        Else
            context.MustCancel = True
            Me.Close()

        End If


    End Sub

    Private Sub chkEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEdit.Click

        ' WorkbookView2 accepts input only while chkEdit is checked.
        WorkbookView2.Enabled = chkEdit.Checked

    End Sub

    Private Sub CheckBox1_Click(sender As Object, e As EventArgs) Handles CheckBox1.Click
        ' Click is raised after the check state has changed, so the warning shows only when the
        ' box becomes checked. Unchecking shows nothing.
        If CheckBox1.Checked Then
            MessageBox.Show("En validant cette case nous allons tenter de décomposer également les prix forcés." & vbCrLf & vbCrLf & "Attention : cela risque d'induire des différences de prix pour les articles ayant la même référence." & vbCrLf & vbCrLf & _
                            "Dans le cas inverse, une ligne supplémentaire en bas de tableau surlignée en rouge vous indiquera le montant à redistribuer.", _
                             "Attention", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End If

    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox2.CheckedChanged

        Dim MyActiveSheet As IWorksheet = WorkbookView2.ActiveWorksheet

        Try
            ' The lock is held while the shapes change and is released on both the normal and the
            ' exception path.
            WorkbookView2.GetLock()

            ' The layout expects at least 17 shapes. Shapes 0 to 8 switch their list source
            ' between columns B and H, shapes 9 to 16 between C and I. A file with fewer shapes
            ' throws on the index and ends in the old-version message.
            If MyActiveSheet.Shapes.Count > 0 Then
                For i As Integer = 0 To 8

                    If CheckBox2.Checked Then
                        ' Each list range has its letter swapped by a plain text replace. For
                        ' example $B$2:$B$20 becomes $H$2:$H$20 when checking, and the reverse
                        ' when unchecking.
                        MyActiveSheet.Shapes(i).ControlFormat.ListFillRange = _
                                MyActiveSheet.Shapes(i).ControlFormat.ListFillRange.Replace("B", "H")

                    Else
                        MyActiveSheet.Shapes(i).ControlFormat.ListFillRange = _
                                MyActiveSheet.Shapes(i).ControlFormat.ListFillRange.Replace("H", "B")
                    End If

                Next
                For j As Integer = 9 To 16
                    If CheckBox2.Checked Then
                        MyActiveSheet.Shapes(j).ControlFormat.ListFillRange = _
                                MyActiveSheet.Shapes(j).ControlFormat.ListFillRange.Replace("C", "I")

                    Else
                        MyActiveSheet.Shapes(j).ControlFormat.ListFillRange = _
                                MyActiveSheet.Shapes(j).ControlFormat.ListFillRange.Replace("I", "C")
                    End If

                Next
            End If


            WorkbookView2.ReleaseLock()

        Catch ex As Exception
            ' Released before the message so WorkbookView2 is not left locked while the user reads
            ' it.
            WorkbookView2.ReleaseLock()
            MsgBox("Votre fichier parametre est une ancienne version. Afin de pouvoir bénéficier de cette fonctionnalité, refaite votre mapping en partant d'un fichier mapping vide")
        End Try


    End Sub

#End Region

#Region " Pour compatibilité QDV "

    ''' <summary>
    ''' Members take 0 to 4 in declaration order, Textesimple being 0 and Pourcent 4.
    ''' </summary>
    Private Enum Formate
        Textesimple
        DeuxZero
        TroisZero
        Monnaie
        Pourcent
    End Enum
#End Region

End Class
