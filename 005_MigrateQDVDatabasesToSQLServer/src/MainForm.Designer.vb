<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSourcePath = New System.Windows.Forms.TextBox()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PickDirectory = New System.Windows.Forms.Button()
        Me.PickDirectoryV7 = New System.Windows.Forms.Button()
        Me.txtTargetPath = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnOpenSourceDir = New System.Windows.Forms.Button()
        Me.btnMigrateArtDbs = New System.Windows.Forms.Button()
        Me.btnMigrateSetDbs = New System.Windows.Forms.Button()
        Me.rbReplaceAllData = New System.Windows.Forms.RadioButton()
        Me.rbAppendData = New System.Windows.Forms.RadioButton()
        Me.chkLoadSettingsTable = New System.Windows.Forms.CheckBox()
        Me.chkLoadFieldNamesTable = New System.Windows.Forms.CheckBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkLoadTreeTable = New System.Windows.Forms.CheckBox()
        Me.btnSaveLog = New System.Windows.Forms.Button()
        Me.cmbPublishViewsOn = New System.Windows.Forms.ComboBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Name = "Label1"
        '
        'txtSourcePath
        '
        resources.ApplyResources(Me.txtSourcePath, "txtSourcePath")
        Me.txtSourcePath.Name = "txtSourcePath"
        '
        'txtLog
        '
        resources.ApplyResources(Me.txtLog, "txtLog")
        Me.txtLog.BackColor = System.Drawing.SystemColors.Info
        Me.txtLog.Name = "txtLog"
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'PickDirectory
        '
        resources.ApplyResources(Me.PickDirectory, "PickDirectory")
        Me.PickDirectory.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PickDirectory.Name = "PickDirectory"
        Me.PickDirectory.UseVisualStyleBackColor = True
        '
        'PickDirectoryV7
        '
        resources.ApplyResources(Me.PickDirectoryV7, "PickDirectoryV7")
        Me.PickDirectoryV7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PickDirectoryV7.Name = "PickDirectoryV7"
        Me.PickDirectoryV7.UseVisualStyleBackColor = True
        '
        'txtTargetPath
        '
        resources.ApplyResources(Me.txtTargetPath, "txtTargetPath")
        Me.txtTargetPath.Name = "txtTargetPath"
        Me.txtTargetPath.ReadOnly = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Name = "Label8"
        '
        'btnOpenSourceDir
        '
        resources.ApplyResources(Me.btnOpenSourceDir, "btnOpenSourceDir")
        Me.btnOpenSourceDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOpenSourceDir.Image = My.Resources.Resources.imgFolder
        Me.btnOpenSourceDir.Name = "btnOpenSourceDir"
        Me.btnOpenSourceDir.UseVisualStyleBackColor = True
        '
        'btnMigrateArtDbs
        '
        resources.ApplyResources(Me.btnMigrateArtDbs, "btnMigrateArtDbs")
        Me.btnMigrateArtDbs.Name = "btnMigrateArtDbs"
        Me.btnMigrateArtDbs.UseVisualStyleBackColor = True
        '
        'btnMigrateSetDbs
        '
        resources.ApplyResources(Me.btnMigrateSetDbs, "btnMigrateSetDbs")
        Me.btnMigrateSetDbs.Name = "btnMigrateSetDbs"
        Me.btnMigrateSetDbs.UseVisualStyleBackColor = True
        '
        'rbReplaceAllData
        '
        resources.ApplyResources(Me.rbReplaceAllData, "rbReplaceAllData")
        Me.rbReplaceAllData.Name = "rbReplaceAllData"
        Me.rbReplaceAllData.UseVisualStyleBackColor = True
        '
        'rbAppendData
        '
        resources.ApplyResources(Me.rbAppendData, "rbAppendData")
        Me.rbAppendData.Checked = True
        Me.rbAppendData.Name = "rbAppendData"
        Me.rbAppendData.TabStop = True
        Me.rbAppendData.UseVisualStyleBackColor = True
        '
        'chkLoadSettingsTable
        '
        resources.ApplyResources(Me.chkLoadSettingsTable, "chkLoadSettingsTable")
        Me.chkLoadSettingsTable.Name = "chkLoadSettingsTable"
        Me.chkLoadSettingsTable.UseVisualStyleBackColor = True
        '
        'chkLoadFieldNamesTable
        '
        resources.ApplyResources(Me.chkLoadFieldNamesTable, "chkLoadFieldNamesTable")
        Me.chkLoadFieldNamesTable.Name = "chkLoadFieldNamesTable"
        Me.chkLoadFieldNamesTable.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkLoadTreeTable
        '
        resources.ApplyResources(Me.chkLoadTreeTable, "chkLoadTreeTable")
        Me.chkLoadTreeTable.Name = "chkLoadTreeTable"
        Me.chkLoadTreeTable.UseVisualStyleBackColor = True
        '
        'btnSaveLog
        '
        resources.ApplyResources(Me.btnSaveLog, "btnSaveLog")
        Me.btnSaveLog.Name = "btnSaveLog"
        Me.btnSaveLog.UseVisualStyleBackColor = True
        '
        'cmbPublishViewsOn
        '
        Me.cmbPublishViewsOn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPublishViewsOn.FormattingEnabled = True
        Me.cmbPublishViewsOn.Items.AddRange(New Object() {resources.GetString("cmbPublishViewsOn.Items"), resources.GetString("cmbPublishViewsOn.Items1"), resources.GetString("cmbPublishViewsOn.Items2"), resources.GetString("cmbPublishViewsOn.Items3")})
        resources.ApplyResources(Me.cmbPublishViewsOn, "cmbPublishViewsOn")
        Me.cmbPublishViewsOn.Name = "cmbPublishViewsOn"
        '
        'MainForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmbPublishViewsOn)
        Me.Controls.Add(Me.btnSaveLog)
        Me.Controls.Add(Me.chkLoadTreeTable)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.chkLoadFieldNamesTable)
        Me.Controls.Add(Me.chkLoadSettingsTable)
        Me.Controls.Add(Me.rbAppendData)
        Me.Controls.Add(Me.rbReplaceAllData)
        Me.Controls.Add(Me.btnMigrateSetDbs)
        Me.Controls.Add(Me.btnMigrateArtDbs)
        Me.Controls.Add(Me.btnOpenSourceDir)
        Me.Controls.Add(Me.PickDirectoryV7)
        Me.Controls.Add(Me.txtTargetPath)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.PickDirectory)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.txtSourcePath)
        Me.Controls.Add(Me.Label1)
        Me.Name = "MainForm"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSourcePath As System.Windows.Forms.TextBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PickDirectory As System.Windows.Forms.Button
    Friend WithEvents PickDirectoryV7 As System.Windows.Forms.Button
    Friend WithEvents txtTargetPath As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnOpenSourceDir As System.Windows.Forms.Button
    Friend WithEvents btnMigrateArtDbs As System.Windows.Forms.Button
    Friend WithEvents btnMigrateSetDbs As System.Windows.Forms.Button
    Friend WithEvents rbReplaceAllData As System.Windows.Forms.RadioButton
    Friend WithEvents rbAppendData As System.Windows.Forms.RadioButton
    Friend WithEvents chkLoadSettingsTable As System.Windows.Forms.CheckBox
    Friend WithEvents chkLoadFieldNamesTable As System.Windows.Forms.CheckBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkLoadTreeTable As System.Windows.Forms.CheckBox
    Friend WithEvents btnSaveLog As System.Windows.Forms.Button
    Friend WithEvents cmbPublishViewsOn As System.Windows.Forms.ComboBox
End Class
