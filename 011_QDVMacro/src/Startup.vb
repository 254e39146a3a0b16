' Acts as the macro's entry point: given the estimate and calling context, it may first check a
' version file, then asks the user for an .xlsx workbook. Only if a file is chosen does it open
' frmSources modally, passing the estimate, the context, the file path and the version label. A
' failure in the version check shows the error and cancels through the context.
Imports system.IO
Imports Qdv.UserApi


Public Class Startup
    ''' <summary>
    ''' Suffix appended to the file dialog title and handed to frmSources, so both show the same
    ''' label.
    ''' </summary>
    Private Shared version As String = " - V3.14"

    Public Shared Sub EntryMethod(ByVal Es As IEstimate, ByVal Context As ICallingContext)

        Dim Entreprise As String = "Entreprise"
        If Entreprise = "Ultimate" Then

            Try
                Dim strFilePath As String = Application.StartupPath & "\QDVVersionNew.inf"

                Dim strVersion As String = ""

                Using oReader As StreamReader = New StreamReader(strFilePath)
                    strVersion = oReader.ReadLine()
                End Using
                If Not strVersion.Contains("ULTIMATE") Then
                    MessageBox.Show("Cette macro n'est utilisable que pour la version Ultimate", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Context.MustCancel = True
                    Exit Sub
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Context.MustCancel = True
                Exit Sub
            End Try

        End If


        'vérification des informations de la Macro

        Dim MyColExist As List(Of IColumnMapping) = Es.CurrentVersion.Wbs.ColumnMappings
        If MyColExist.Exists(Function(ColExist) ColExist.Mnemonic = "WBS_SellingPriceBeforeCoeffPerUnit") Then
        End If

        Dim Fichier As New OpenFileDialog
        Fichier.Filter = "Excel files |*.xlsx"
        Fichier.Title = "Décomposition " & version

        ' Cancelling the dialog skips the form entirely, and the dialog is disposed on both paths.
        If Fichier.ShowDialog() = DialogResult.OK Then
            Dim formsourcesui = New frmSources(Es, Context, Fichier.FileName)
            ' Set before ShowDialog because the modal call does not return until the form closes.
            formsourcesui.version = version
            formsourcesui.ShowDialog()
            formsourcesui.Dispose()
        End If
        Fichier.Dispose()

    End Sub

End Class
