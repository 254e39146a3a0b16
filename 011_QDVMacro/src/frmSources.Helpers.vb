' Gives the form's callers read access to its controls: the combo box selection, the first list
' item's selection, worksheet cells from row 50 down, and list item tags looked up by text.
' Verified turns raw text into two- or three-decimal numbers, euro amounts or percentages. Three
' validators check absolute references such as "$B$7"; each passes back the whole reference, its
' column or its row through its ByRef argument.
Imports Microsoft.VisualBasic.FileIO
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports QDV
Imports Microsoft.Office.Interop.Excel
Imports Elegant.Ui

Imports SpreadsheetGear.Drawing.Printing
Imports SpreadsheetGear.Advanced.Cells


Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

    Public ReadOnly Property SelectedComboList As Integer
        Get
            ' Gives -1 when nothing is selected.
            Return ComboBox1.SelectedIndex
        End Get
    End Property

    Public ReadOnly Property SelectedListview()
        Get
            ' Reads only the first item, so the list must hold at least one item.
            Return ListView1.Items(0).Selected()
        End Get
    End Property
    Default Public ReadOnly Property SelectText(ByVal Column As String, ByVal idx As Integer) As String
        Get
            ' Row is 50 + idx - 1, so ("C", 3) reads "C52" and idx 1 maps to row 50.
            Return WorkbookView2.ActiveWorksheet.Range.Cells(Column & (50 + idx - 1).ToString()).Value
        End Get

    End Property
    Public ReadOnly Property Verified(ByVal Texte As String, Optional ByVal Format As Integer = 0) As String
        Get

            ' A lone "0" becomes empty, and Val("") is 0 for the numeric formats below.
            Texte = If(Texte = "0", "", Trim(Texte))


            ' NOMBRE 
            If Format = Formate.DeuxZero Then
                ' Val reads only the leading number and always takes "." as the decimal separator.
                Dim valeur = Val(Texte)
                Texte = String.Format("{0:F2}", valeur)
            End If

            If Format = Formate.TroisZero Then
                Dim valeur = Val(Texte)
                Texte = String.Format("{0:F3}", valeur)
            End If


            ' EXCEL

            If Format = Formate.Monnaie Then
                Dim valeur = Val(Texte)
                Texte = String.Format("{0:#,## €}", valeur)
            End If

            If Format = Formate.Pourcent Then
                ' The "P" format multiplies by 100 again, so text "12.5" gives 0.125, shown as
                ' 12.50 % in the culture's layout.
                Dim valeur As Double = Val(Texte) / 100
                Texte = String.Format("{0:P}", valeur)
            End If

            Return Texte
        End Get
    End Property
    Public ReadOnly Property ReturnTag(ByVal MyID As String) As Integer
        Get
            Dim maListViewItem As ListViewItem
            ' FindItemWithText matches on item text, so MyID finds the first item whose text
            ' begins with it.
            maListViewItem = MyFirstListView.FindItemWithText(MyID)
            If IsNothing(maListViewItem) Then
                Return 0
            End If
            ' The Tag object is converted to Integer when returned.
            Return maListViewItem.Tag()
        End Get
    End Property


    ''' <summary>
    ''' Expects an absolute reference such as "$B$7", which splits on "$" into "", "B" and "7".
    ''' Empty input passes unchanged. Input not starting with "$" is cleared through the ByRef
    ''' argument and fails; input with a single "$", such as "$B7", fails.
    ''' </summary>
    Public Function CellIsCorrect(ByRef Cell As String) As Boolean
        If Cell = "" Then
            CellIsCorrect = True
            Exit Function
        End If

        CellIsCorrect = False

        Dim ListInfo = Cell.Split("$")


        If Not ListInfo(0) = "" Then
            Cell = ""
            Exit Function
        End If

        ' Char.IsLetter and Char.IsNumber get strings here, so only each part's first character is
        ' tested: "$AB$12" checks 'A' and '1'.
        If ListInfo.Length > 2 AndAlso Char.IsLetter(ListInfo(1).Trim(":")) AndAlso Char.IsNumber(ListInfo(2)) Then
            Cell = Cell
            CellIsCorrect = True
        End If

    End Function
    Public Function ColIsCorrect(ByRef Cell As String) As Boolean
        If Cell = "" Then
            ColIsCorrect = True
            Exit Function
        End If

        ColIsCorrect = False

        Dim ListInfo = Cell.Split("$")


        If Not ListInfo(0) = "" Then
            Cell = ""
            Exit Function
        End If

        If Char.IsLetter(ListInfo(1).Trim(":")) Then
            ' "$B$7" passes back "B".
            Cell = ListInfo(1).Trim(":")
            ColIsCorrect = True
        End If

    End Function
    Public Function RowIsCorrect(ByRef Cell As String) As Boolean
        If Cell = "" Then
            RowIsCorrect = True
            Exit Function
        End If

        RowIsCorrect = False

        Dim ListInfo = Cell.Split("$")


        If Not ListInfo(0) = "" Then
            Cell = ""
            Exit Function
        End If

        If ListInfo.Length > 2 AndAlso Char.IsNumber(ListInfo(2)) Then
            ' "$B$7" passes back "7".
            Cell = ListInfo(2)
            RowIsCorrect = True
        End If

    End Function


    Private Sub frmSources_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Appends the value of version to the title.
        Me.Text = "Décomposition" & version
    End Sub
End Class
