' Main window of a tool that copies QDV databases from a local folder into a remote database
' location on a background worker. The form reads and writes its options through My.Settings on
' load and close, and builds a Settings object from the controls when a migrate button is clicked.
' It then hands that object to MigrateQDVDatabases on BackgroundWorker1. Two shared delegates, set
' at load, let the converter write to the log box and poll for cancellation. One lazily created
' QDAPI.Common instance and one waiting bar serve the database picker and the converter.
Imports QDAPI
Imports LorsaTroCommonLib
Imports LorsaTro.Common

Public Class MainForm
    ''' <summary>
    ''' A single waiting bar is shared by the API, the picker dialog and every converter, so its
    ''' logging setup applies to all of them.
    ''' </summary>
    Private _waitBar As QDAPI.INotifyProgress = New Elegant.Ui.QDV.WaitingBar(Nothing, Nothing)
    Private myAPI As QDAPI.Common

    Public Sub New()
        InitializeComponent()
        Elegant.Ui.RibbonLicenser.LicenseKey = "XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX"
    End Sub
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        txtSourcePath.Text = My.Settings.SourcePath
        txtTargetPath.Text = My.Settings.TargetPath
        rbReplaceAllData.Checked = My.Settings.ReplaceAllData
        cmbPublishViewsOn.SelectedIndex = My.Settings.PublishViewsOn
        chkLoadSettingsTable.Checked = My.Settings.ReplaceDatabaseDefinition
        chkLoadFieldNamesTable.Checked = My.Settings.ReplaceColumnsDefinition
        chkLoadTreeTable.Checked = My.Settings.AppendToTreeStructure

        ' The cancel button sits exactly over the article-database migrate button, so
        ' DisplayMigrateButtons can swap them in place.
        btnCancel.Left = btnMigrateArtDbs.Left
        btnCancel.Top = btnMigrateArtDbs.Top

        ' These are shared members of MigrateQDVDatabases, so they are set once here, before any
        ' migration can start, and they reach back into this form from the worker thread.
        MigrateQDVDatabases.LogAction = AddressOf SetStatusLabelText
        MigrateQDVDatabases.IsCancellationPending = AddressOf IsCancellationPending
    End Sub

    Private Sub MainForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        My.Settings.SourcePath = Trim(txtSourcePath.Text)
        My.Settings.TargetPath = Trim(txtTargetPath.Text)
        My.Settings.ReplaceAllData = rbReplaceAllData.Checked
        My.Settings.PublishViewsOn = CByte(cmbPublishViewsOn.SelectedIndex)
        My.Settings.ReplaceDatabaseDefinition = chkLoadSettingsTable.Checked
        My.Settings.ReplaceColumnsDefinition = chkLoadFieldNamesTable.Checked
        My.Settings.AppendToTreeStructure = chkLoadTreeTable.Checked
    End Sub

    Private Sub InitializeConverter(myAPI As QDAPI.Common)
        myAPI.InitializeAPI("", "", "", "", "", "", "", CType(1, QDAPI.Common.Usage), False, False, "")
        myAPI.MainWaitingBar = _waitBar
        myAPI.Mainform = New QDAPI.clGuiWrapper(Nothing, _waitBar)

        ' Logging is switched on only when the API is first created, and it writes to a log file
        ' in the user's temp folder.
        _waitBar.SetLogging(True, IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "MigrateQDVDatabasesToSQLServer.log"), True)
    End Sub

    ''' <summary>
    ''' Called from both the UI thread and the worker thread. Off the UI thread it re-posts itself
    ''' with BeginInvoke and returns without waiting.
    ''' </summary>
    Private Sub SetStatusLabelText(text As String)
        Try
            If Me.InvokeRequired Then
                Dim d As New Action(Of String)(AddressOf SetStatusLabelText)
                Me.BeginInvoke(d, New Object() {text})
            Else
                txtLog.AppendText(text)
                ' A lone "." is appended with no line break, so successive progress dots line up
                ' on one line.
                If text <> "." Then
                    txtLog.AppendText(vbCrLf)
                End If
            End If

        Catch
            'Application shutdown started.
        End Try
    End Sub

    Private Sub PickDirectory_Click(sender As Object, e As EventArgs) Handles PickDirectory.Click
        Dim newDB As Boolean
        Dim dbInfo As QDAPI.QDVDatabaseInfo = selectDatabase(newDB)
        If dbInfo IsNot Nothing Then
            Dim path As String = dbInfo.QdvDbPath.FullPath
            Dim isRemotePath As Boolean = QdvDatabasePath.IsRemotePath(path)
            ' Local picks are cut back to their folder with a trailing backslash, for example
            ' C:\Dbs\A.qdv becomes C:\Dbs\. Remote paths are kept whole, and the open-folder
            ' button is disabled for them.
            If Not isRemotePath Then path = IO.Path.GetDirectoryName(path) & "\"
            txtSourcePath.Text = path
            btnOpenSourceDir.Enabled = Not isRemotePath
        End If
    End Sub
    Private Sub PickDirectoryV7_Click(sender As Object, e As EventArgs) Handles PickDirectoryV7.Click
        Dim newDB As Boolean
        Dim dbInfo As QDAPI.QDVDatabaseInfo = selectDatabase(newDB)
        If dbInfo IsNot Nothing Then
            txtTargetPath.Text = dbInfo.QdvDbPath.FullPath
        End If
    End Sub

    Private Function selectDatabase(ByRef newDb As Boolean) As QDAPI.QDVDatabaseInfo
        Dim allowedDatabaseTypes As frmSelectDatabase.EAllowedDatabaseTypes = 0
        Using f As New frmSelectDatabase(GetQDVApi(), allowedDatabaseTypes, False, True, _waitBar, Nothing)
            f.SelectPathMode = True

            If f.ShowDialog = DialogResult.OK Then
                newDb = f.JustAddedDatabases.Contains(f.SelectedDatabase)
                Return f.SelectedDatabaseInfo
            Else
                Return Nothing
            End If
        End Using
    End Function

    Private Sub btnOpenSourceDir_Click(sender As Object, e As EventArgs) Handles btnOpenSourceDir.Click
        CommonUtility.TryOpenDirectory(txtSourcePath.Text)
    End Sub

    ''' <summary>
    ''' Creates and initializes the API on first use only, so later pickers reuse the same
    ''' configured instance.
    ''' </summary>
    Private Function GetQDVApi() As QDAPI.Common
        If myAPI Is Nothing Then
            myAPI = New QDAPI.Common
            InitializeConverter(myAPI)
        End If
        Return myAPI
    End Function

    ''' <summary>
    ''' Handles both migrate buttons. The button that raised the click decides which database type
    ''' is migrated.
    ''' </summary>
    Private Sub btnMigrateDbs_Click(sender As Object, e As EventArgs) Handles btnMigrateArtDbs.Click, btnMigrateSetDbs.Click
        Try
            Dim migrateFrom As String = txtSourcePath.Text
            Dim migrateTo As String = txtTargetPath.Text
            ' The source must be a non-empty local path to a folder that exists. The target must
            ' be non-empty and a remote path. The first failing check is logged and nothing
            ' starts.
            If String.IsNullOrEmpty(migrateFrom) OrElse QdvDatabasePath.IsRemotePath(migrateFrom) OrElse Not New IO.DirectoryInfo(migrateFrom).Exists Then
                SetStatusLabelText("Source directory must be valid directory.")
                Exit Sub
            ElseIf String.IsNullOrEmpty(migrateTo) OrElse (QdvDatabasePath.IsRemotePath(migrateTo) = False) Then
                SetStatusLabelText("Target directory must be accessible SQL Server.")
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor
            DisplayMigrateButtons(False)
            ' The log is cleared only after validation passes, so a validation message stays
            ' visible next to the earlier log.
            txtLog.Clear()

            Dim migrateSettings = GetSettings()
            migrateSettings.DbType = If(sender Is btnMigrateArtDbs, Common.DatabaseType.Artikelstamm_Datenbank, Common.DatabaseType.Setstruktur_Datenbank)
            BackgroundWorker1.RunWorkerAsync(migrateSettings)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each unchecked table option adds that table's name to the exclusion list passed to the
    ''' converter. With all three boxes checked, the list is empty.
    ''' </summary>
    Private Function GetSettings() As Settings
        Dim exludeTables = New List(Of String)
        If chkLoadFieldNamesTable.Checked = False Then exludeTables.Add("FieldNames")
        If chkLoadSettingsTable.Checked = False Then exludeTables.Add("SettingsTable")
        If chkLoadTreeTable.Checked = False Then exludeTables.Add("TreeTable")
        Return New Settings(txtSourcePath.Text, txtTargetPath.Text, rbReplaceAllData.Checked, exludeTables, CType(cmbPublishViewsOn.SelectedIndex, PublishViewsOn))
    End Function

    ''' <summary>
    ''' Runs on the worker thread. Any exception thrown here, including a cancellation, reaches
    ''' RunWorkerCompleted through e.Error.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim migrateSettings As Settings = CType(e.Argument, Settings)
        Dim converter As New MigrateQDVDatabases(_waitBar)
        converter.MigrateDatabases(migrateSettings)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' A cancellation also arrives as a non-null Error, so it must be tested before the general
        ' error branch.
        If TypeOf e.Error Is OperationCanceledException Then
            SetStatusLabelText(Environment.NewLine & "Canceled")
        ElseIf e.Error IsNot Nothing Then
            SetStatusLabelText(Environment.NewLine & "ERROR: " & e.Error.Message)
        Else
            SetStatusLabelText(Environment.NewLine & "Completed")
        End If
        txtLog.Select()
        DisplayMigrateButtons(True)
        Me.Cursor = Cursors.Default
    End Sub

    Private Function IsCancellationPending() As Boolean
        Return BackgroundWorker1.CancellationPending
    End Function

    ''' <summary>
    ''' Passing True shows both migrate buttons and hides the cancel button. Passing False does the
    ''' reverse, and the cancel button is re-enabled there after an earlier cancel click disabled
    ''' it.
    ''' </summary>
    Private Sub DisplayMigrateButtons(visible As Boolean)
        btnCancel.Visible = Not visible
        btnCancel.Enabled = btnCancel.Visible
        btnMigrateArtDbs.Visible = visible
        btnMigrateSetDbs.Visible = visible
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Cancelling only raises CancellationPending. The work stops when the converter next polls
        ' IsCancellationPending.
        btnCancel.Enabled = False
        BackgroundWorker1.CancelAsync()
    End Sub

    ''' <summary>
    ''' Closing is refused while the worker is busy, so the delegates never target a disposed form
    ''' mid-run.
    ''' </summary>
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If BackgroundWorker1.IsBusy Then
            MessageBox.Show("Import is running, please wait on completion or Cancel it at first.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If
    End Sub

    Private Sub btnSaveLog_Click(sender As Object, e As EventArgs) Handles btnSaveLog.Click
        SaveLog()
    End Sub
    Private Sub SaveLog()
        Try
            Dim svFile As New SaveFileDialog
            svFile.Title = "Save log"
            svFile.Filter = "Log files (*.txt;*.log)|*.txt;*.log"
            svFile.CheckPathExists = True
            svFile.DefaultExt = ".txt"
            Try
                ' The default name uses the last segment of the source folder, for example C:\Dbs\
                ' gives MigrationLog_QDV_Dbs_SQLServer.txt. An invalid source path is ignored, and
                ' the dialog opens with no name.
                svFile.FileName = "MigrationLog_QDV_" & New IO.DirectoryInfo(txtSourcePath.Text).Name & "_SQLServer"
            Catch
            End Try
            If svFile.ShowDialog = DialogResult.OK Then
                IO.File.WriteAllText(svFile.FileName, txtLog.Text)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
