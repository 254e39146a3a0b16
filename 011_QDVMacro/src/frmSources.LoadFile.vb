' Builds MyFirstListView from the MinuteIDItem entries and gives them default tag values read from
' the active worksheet of WorkbookView2. LoadFile first reads label, text and value rows from
' columns E, F and G, starting at parametersRow, into a temporary list. It then sets CheckBox1
' from cell A52, rebuilds the list view and calls RefreshListView. Last, it copies non-zero
' defaults onto items whose text matches a column E label.
Imports System.Math
Imports Microsoft.Office.Interop
Imports SpreadsheetGear.Advanced.Cells
Imports System.Drawing.Printing

Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

#Region " Loading Sources "

    Private Sub LoadFile()
        Dim DefaultItems As New ListView
        Dim DefaultItemsLabels As New List(Of String)

        Dim counter As Integer = 0

        ' Reading stops at the first column E cell that is empty or equals "ENDEND". Otherwise it
        ' stops after 501 rows, because counter runs from 0 to 500.
        Do
            Dim item1 As New ListViewItem
            Dim Col1Item1 As New ListViewItem.ListViewSubItem


            If (WorkbookView2.ActiveWorksheet.Range.Cells("E" & parametersRow + counter).Formula = "" Or WorkbookView2.ActiveWorksheet.Range.Cells("E" & parametersRow + counter).Formula = "ENDEND") Then
                Exit Do
            End If

            item1.Text = WorkbookView2.ActiveWorksheet.Range.Cells("E" & parametersRow + counter).Formula
            Col1Item1.Text = WorkbookView2.ActiveWorksheet.Range.Cells("F" & parametersRow + counter).Formula
            item1.Tag = Val(WorkbookView2.ActiveWorksheet.Range.Cells("G" & parametersRow + counter).Formula)

            item1.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {Col1Item1})

            DefaultItems.Items.Add(item1)

            DefaultItemsLabels.Add(item1.Text)
            counter = counter + 1
        Loop Until counter > 500

        If WorkbookView2.ActiveWorksheet.Range.Cells("A52").Formula = "Checked" Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If
        MyFirstListView.Clear()
        For Each pID As String In MinuteIDItem
            Dim newItem(1) As String
            ' Each entry is split on "|". The first part becomes the item text and the second part
            ' its subitem, so "A|B" gives text A and subitem B.
            newItem = pID.Split("|"c)
            Dim item1 As New ListViewItem
            Dim Col1Item1 As New ListViewItem.ListViewSubItem

            item1.Text = newItem(0)
            item1.Tag = 0
            Col1Item1.Text = newItem(1)

            item1.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {Col1Item1})

            MyFirstListView.Items.Add(item1)
        Next
        RefreshListView()

        For Each item1 As ListViewItem In MyFirstListView.Items
            ' Matching is done by exact label text. When a label appears twice, IndexOf picks the
            ' row read first.
            If DefaultItemsLabels.Contains(item1.Text) Then

                Dim indexof As Integer = DefaultItemsLabels.IndexOf(item1.Text)
                ' Items keep the Tag of 0 unless the sheet gives a non-zero value; Val reads an
                ' empty or non-numeric cell as 0.
                If DefaultItems.Items(indexof).Tag <> 0 Then
                    item1.Tag = DefaultItems.Items(indexof).Tag

                End If


            End If

        Next
    End Sub

#End Region

End Class
