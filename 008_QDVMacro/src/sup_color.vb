' Provides a modal dialog that resets the LineColor field of minute rows to 0 for each colour code
' whose checkbox is ticked. On load it reads the UI language global and switches the labels to
' French when that value is FR; the same LangUI value later chooses the language of the result
' message. Each checkbox change re-runs CheckButtons, so the clear button is enabled only while at
' least one colour is selected. Clearing walks every ID returned for the current scope and every
' minute row under it, then repaints and reports how many rows changed. Both buttons dispose the
' form, which ends the caller's ShowDialog.
Imports QDVUserAPI
Public Class sup_color
    ''' <summary>
    ''' Estimate the dialog works on; it must be set before the form is shown, because Load reads
    ''' from it.
    ''' </summary>
    Public Es As QDVEstimate
    ''' <summary>
    ''' Stays EN until Load overwrites it; any value other than FR, in any letter case, gives
    ''' English labels and messages.
    ''' </summary>
    Dim LangUI As String = "EN"

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub sup_color_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        LangUI = Me.Es.CurrentWBS.GetGlobalVariableValue("SYS_Lang_UI")

        If LangUI.ToUpper = "FR" Then
            Me.checkBoxJaune.Text = "Jaune"
            Me.checkBoxVert.Text = "Vert"
            Me.checkBoxBleu.Text = "Bleu"
            Me.checkBoxRose.Text = "Rose"
            Me.checkBoxOrange.Text = "Orange"
            Me.checkBoxMauve.Text = "Mauve"
            Me.checkBoxRouge.Text = "Rouge"

            Me.buttonEffacer.Text = "&Effacer"
            Me.buttonAnnuler.Text = "&Annuler"

            Me.Text = "Surlignements des minutes..."
        End If

        ' Sets the clear button's starting state from the checkboxes' initial values.
        Me.CheckButtons()
    End Sub

    Private Sub buttonEffacer_Click(sender As System.Object, e As System.EventArgs) Handles buttonEffacer.Click
        ' Both buttons stay disabled for the rest of the run; they are never re-enabled, because
        ' the form is disposed at the end.
        Me.buttonEffacer.Enabled = False
        Me.buttonAnnuler.Enabled = False

        Dim iRows As Integer
        Dim i_Row As Integer
        Dim i_ID As String
        Dim i_Count As Integer

        With Me.Es.CurrentWBS

            'init counter
            iRows = 0
            'loop over selected wbs
            For Each i_ID In .GetHexIDForScope("", False)
                'get RowsCount
                i_Count = .GetMinuteRowsCount(i_ID)

                ' Minute rows are numbered from 1; when an ID has no rows, the inner loop does not
                ' run.
                For i_Row = 1 To i_Count
                    'check color and clean
                    If Me.checkBoxJaune.Checked Then
                        If .GetMinuteFieldValue(i_ID, i_Row, "LineColor") = 1 Then
                            ' SetMinutesFieldValueByProperty is used as an assignable property
                            ' indexed by ID, row and field name.
                            .SetMinutesFieldValueByProperty(i_ID, i_Row, "LineColor") = 0
                            iRows += 1
                        End If
                    End If
                    If Me.checkBoxVert.Checked Then
                        If .GetMinuteFieldValue(i_ID, i_Row, "LineColor") = 2 Then
                            .SetMinutesFieldValueByProperty(i_ID, i_Row, "LineColor") = 0
                            iRows += 1
                        End If
                    End If
                    If Me.checkBoxBleu.Checked Then
                        If .GetMinuteFieldValue(i_ID, i_Row, "LineColor") = 3 Then
                            .SetMinutesFieldValueByProperty(i_ID, i_Row, "LineColor") = 0
                            iRows += 1
                        End If
                    End If
                    If Me.checkBoxRose.Checked Then
                        If .GetMinuteFieldValue(i_ID, i_Row, "LineColor") = 4 Then
                            .SetMinutesFieldValueByProperty(i_ID, i_Row, "LineColor") = 0
                            iRows += 1
                        End If
                    End If
                    If Me.checkBoxOrange.Checked Then
                        If .GetMinuteFieldValue(i_ID, i_Row, "LineColor") = 5 Then
                            .SetMinutesFieldValueByProperty(i_ID, i_Row, "LineColor") = 0
                            iRows += 1
                        End If
                    End If
                    If Me.checkBoxMauve.Checked Then
                        If .GetMinuteFieldValue(i_ID, i_Row, "LineColor") = 6 Then
                            .SetMinutesFieldValueByProperty(i_ID, i_Row, "LineColor") = 0
                            iRows += 1
                        End If
                    End If
                    If Me.checkBoxRouge.Checked Then
                        If .GetMinuteFieldValue(i_ID, i_Row, "LineColor") = 7 Then
                            .SetMinutesFieldValueByProperty(i_ID, i_Row, "LineColor") = 0
                            iRows += 1
                        End If
                    End If
                Next
            Next
        End With
        'refresh view if something where deleted
        If iRows > 0 Then Me.Es.Repaint_Current_View(0, 0)

        'report changes
        If Me.LangUI.ToUpper = "FR" Then
            ' iRows is the number of rows reset to 0; the message is shown even when it is zero.
            MessageBox.Show(String.Format("{0} lignes ont été prises en compte!", iRows.ToString), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        Else
            MessageBox.Show(String.Format("{0} rows where adapted!", iRows.ToString), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End If

        ' Disposing closes the modal form and returns control to EntryMethod.
        Me.Dispose()
    End Sub

    Private Sub buttonAnnuler_Click(sender As System.Object, e As System.EventArgs) Handles buttonAnnuler.Click
        ' Closes the dialog without changing any row.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Each checkbox handler only re-evaluates whether the clear button may be used.
    ''' </summary>
    Private Sub checkBoxJaune_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkBoxJaune.CheckedChanged
        Me.CheckButtons()
    End Sub

    Private Sub checkBoxVert_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkBoxVert.CheckedChanged
        Me.CheckButtons()
    End Sub

    Private Sub checkBoxBleu_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkBoxBleu.CheckedChanged
        Me.CheckButtons()
    End Sub

    Private Sub checkBoxRose_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkBoxRose.CheckedChanged
        Me.CheckButtons()
    End Sub

    Private Sub checkBoxOrange_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkBoxOrange.CheckedChanged
        Me.CheckButtons()
    End Sub

    Private Sub checkBoxMauve_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkBoxMauve.CheckedChanged
        Me.CheckButtons()
    End Sub

    Private Sub checkBoxRouge_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkBoxRouge.CheckedChanged
        Me.CheckButtons()
    End Sub

    Private Sub CheckButtons()
        ' The clear button is enabled when any of the seven boxes is ticked; the cancel button is
        ' left unchanged.
        If Me.checkBoxJaune.Checked OrElse Me.checkBoxVert.Checked OrElse Me.checkBoxBleu.Checked OrElse Me.checkBoxRose.Checked OrElse Me.checkBoxOrange.Checked OrElse Me.checkBoxMauve.Checked OrElse Me.checkBoxRouge.Checked Then
            Me.buttonEffacer.Enabled = True
        Else
            Me.buttonEffacer.Enabled = False
        End If
    End Sub

End Class
