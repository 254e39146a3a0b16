Imports System.Threading
Imports MigrateQDVDatabasesToSQLServer

' The jobs that MainForm itself holds, through its buttons.
Partial Public Class MigrationTests

    ' The form as the program shows it, with the UI thread's context that its worker reports through.
    Shared Function ShowForm() As MainForm
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim f As New MainForm()
        f.Show()
        Return f
    End Function

    Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls(name), T)
    End Function

    ' Clicks the button (then Cancel, if asked), waits until the run is over and returns the log.
    Shared Function Click(f As Form, button As String, Optional cancel As Boolean = False) As String
        Ctl(Of Button)(f, button).PerformClick()
        If cancel Then Ctl(Of Button)(f, "btnCancel").PerformClick()
        Dim until = Now.AddSeconds(60)
        While Ctl(Of Button)(f, "btnCancel").Visible AndAlso Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Application.DoEvents()
        Return Ctl(Of TextBox)(f, "txtLog").Text
    End Function

    Function Run(target As String, Optional cancel As Boolean = False, Optional uncheck As String() = Nothing) As String
        Using f = ShowForm()
            Ctl(Of TextBox)(f, "txtSourcePath").Text = folder
            Ctl(Of TextBox)(f, "txtTargetPath").Text = target
            Ctl(Of RadioButton)(f, "rbAppendData").Checked = True
            Ctl(Of ComboBox)(f, "cmbPublishViewsOn").SelectedIndex = 0
            For Each box In {"chkLoadSettingsTable", "chkLoadFieldNamesTable", "chkLoadTreeTable"}
                Ctl(Of CheckBox)(f, box).Checked = uncheck Is Nothing OrElse Not uncheck.Contains(box)
            Next
            Return Click(f, "btnMigrateArtDbs", cancel)
        End Using
    End Function

    <Fact>
    Public Sub MigrateButtonAppendsAndLeavesUncheckedTablesAlone()
        Dim target = MigrationTests.Target("Articles", "INSERT INTO Articles (Reference) VALUES ('OLD'); INSERT INTO FieldNames (FieldName) VALUES ('KEEP');
            INSERT INTO SettingsTable (SettingName) VALUES ('OLD'); INSERT INTO TreeTable (NodePath) VALUES ('KEEP');")
        Source("A.artdb", Articles("AquaFlow", "A1", "A2") & "INSERT INTO FieldNames (FieldName) VALUES ('F'); INSERT INTO SettingsTable (SettingName) VALUES ('S');")

        Assert.EndsWith("Completed" & vbCrLf, Run(target, uncheck:={"chkLoadFieldNamesTable", "chkLoadTreeTable"}))

        Assert.Equal({"A1", "A2", "OLD"}, Query(target, "select Reference from Articles order by 1"))
        Assert.Equal({"KEEP|S|KEEP"}, Query(target, "select (select group_concat(FieldName) from FieldNames), (select group_concat(SettingName) from SettingsTable), (select group_concat(NodePath) from TreeTable)"))
    End Sub

    <Fact>
    Public Sub MissingChildTableFailsTheRunWithAnErrorAndCommitsNothing()
        Dim target = MigrationTests.Target("Articles")
        Source("A.artdb", Articles("AquaFlow", "A1") & "DROP TABLE ColumnsDataWF;")

        Dim text = Run(target)

        Assert.Matches("(?s)\nERROR: .*ColumnsDataWF", text)
        Assert.DoesNotContain("Completed", text)
        Assert.Empty(Query(target, "select RowID from Articles union all select RowID from ColumnsDataMT"))
    End Sub

    <Fact>
    Public Sub CancelEndsTheRunAndCommitsNothing()
        Dim target = MigrationTests.Target("Articles", "INSERT INTO Articles (Reference) VALUES ('OLD');")
        Source("A.artdb", Articles("AquaFlow", "A1"))

        Assert.EndsWith("Canceled" & vbCrLf, Run(target, cancel:=True))

        Assert.Equal({"OLD"}, Query(target, "select Reference from Articles"))
    End Sub

    <Fact>
    Public Sub RefusesASourceThatIsNoFolderAndATargetThatIsNoServer()
        Dim target = MigrationTests.Target("Articles")
        Using f = ShowForm()
            Ctl(Of TextBox)(f, "txtSourcePath").Text = Path.Combine(folder, "missing")
            Ctl(Of TextBox)(f, "txtTargetPath").Text = target
            Click(f, "btnMigrateArtDbs")
            Ctl(Of TextBox)(f, "txtSourcePath").Text = folder
            Ctl(Of TextBox)(f, "txtTargetPath").Text = Source("A.artdb", Articles("AquaFlow", "A1"))

            Assert.Equal("Source directory must be valid directory." & vbCrLf & "Target directory must be accessible SQL Server." & vbCrLf, Click(f, "btnMigrateSetDbs"))
        End Using
        Assert.Empty(Query(target, "select RowID from Articles"))
    End Sub

    <Fact>
    Public Sub SaveLogWritesTheLogToTheChosenFile()
        Dim saved = Path.Combine(folder, "saved.txt"), proposed = ""
        Using f = ShowForm()
            Ctl(Of TextBox)(f, "txtSourcePath").Text = folder
            Ctl(Of TextBox)(f, "txtTargetPath").Text = ""
            Dim text = Click(f, "btnMigrateArtDbs")
            ' Mono's file dialog opens in the folder it last used (kept in its config, shared by every
            ' program), and refuses to save while that folder is missing: it starts in the test folder.
            Dim config = GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")
            config.GetMethod("SetValue").Invoke(Nothing, {"FileDialog", "LastFolder", folder})
            ' The dialog proposes a name after the source folder; the test types its own and saves
            ' (after the tick, so that a message box on the way is closed by the next; the dialog is
            ' cancelled after two tries).
            Dim dialogs As New Windows.Forms.Timer With {.Interval = 200}, tries = 0
            AddHandler dialogs.Tick, Sub()
                                         Dim open = Application.OpenForms.Cast(Of Form)().ToList()
                                         Dim box = open.FirstOrDefault(Function(d) d.GetType().Name = "MessageBoxForm")
                                         Dim dialog = open.FirstOrDefault(Function(d) d.Text = "Save log")
                                         If box IsNot Nothing Then box.Close() : Return
                                         If dialog Is Nothing Then Return
                                         tries += 1
                                         Dim name = dialog.Controls.OfType(Of ComboBox)().First(Function(c) Not c.Text.StartsWith("Log files"))
                                         If tries = 1 Then proposed = name.Text
                                         name.Text = saved
                                         dialog.BeginInvoke(New Action(AddressOf dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = If(tries < 3, "Save", "Cancel")).PerformClick))
                                     End Sub
            dialogs.Start()
            Try
                Ctl(Of Button)(f, "btnSaveLog").PerformClick()
            Finally
                dialogs.Dispose()
                config.GetMethod("SetValue").Invoke(Nothing, {"FileDialog", "LastFolder", Path.GetTempPath()})
            End Try

            Assert.Equal("MigrationLog_QDV_" & Path.GetFileName(folder) & "_SQLServer", proposed)
            Assert.Equal(text, File.ReadAllText(saved))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsComeBackAtTheNextStart()
        Using f = ShowForm()
            Ctl(Of TextBox)(f, "txtSourcePath").Text = " " & folder & " "
            Ctl(Of TextBox)(f, "txtTargetPath").Text = "mariadb://u:p@127.0.0.1/db"
            Ctl(Of RadioButton)(f, "rbReplaceAllData").Checked = True
            Ctl(Of ComboBox)(f, "cmbPublishViewsOn").SelectedIndex = 3
            Ctl(Of CheckBox)(f, "chkLoadSettingsTable").Checked = False
            Ctl(Of CheckBox)(f, "chkLoadFieldNamesTable").Checked = True
            Ctl(Of CheckBox)(f, "chkLoadTreeTable").Checked = False
            f.Close()
        End Using
        ' What the application framework does at the end of the program, and the next start's read.
        Dim settings As Object = GetType(MainForm).Assembly.GetType("MigrateQDVDatabasesToSQLServer.My.MySettings").GetProperty("Default").GetValue(Nothing)
        settings.Save()
        settings.Reload()

        Using f = ShowForm()
            Assert.Equal({folder, "mariadb://u:p@127.0.0.1/db", "True", "Family", "False", "True", "False"},
                         {Ctl(Of TextBox)(f, "txtSourcePath").Text, Ctl(Of TextBox)(f, "txtTargetPath").Text, Ctl(Of RadioButton)(f, "rbReplaceAllData").Checked.ToString(),
                          Ctl(Of ComboBox)(f, "cmbPublishViewsOn").Text, Ctl(Of CheckBox)(f, "chkLoadSettingsTable").Checked.ToString(),
                          Ctl(Of CheckBox)(f, "chkLoadFieldNamesTable").Checked.ToString(), Ctl(Of CheckBox)(f, "chkLoadTreeTable").Checked.ToString()})
        End Using
    End Sub

End Class
