Option Strict Off
Option Explicit On

Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Partial Public Class frmSources
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSources))
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnLoad = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.Identifiant = New System.Windows.Forms.ColumnHeader
        Me.Description = New System.Windows.Forms.ColumnHeader
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NonAttribuéToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.Salairesetindemnitésdupersonnel = New System.Windows.Forms.ToolStripMenuItem
        Me.MatériauxEtDeMatièresConsommablesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SousTraitanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MatérielToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Col5aDecomposer = New System.Windows.Forms.ToolStripMenuItem
        Me.Col6aDecomposer = New System.Windows.Forms.ToolStripMenuItem
        Me.ComboBox1 = New Elegant.Ui.ComboBox
        Me.lblPortee = New System.Windows.Forms.Label
        Me.btnSelection = New System.Windows.Forms.Button
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RetirerSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToutSelectionner = New System.Windows.Forms.ToolStripMenuItem
        Me.RienSelectionner = New System.Windows.Forms.ToolStripMenuItem
        Me.PostesSuivants = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ValiderLaSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.btnRun = New System.Windows.Forms.Button
        Me.lblText = New System.Windows.Forms.Label
        Me.btnInfo = New Elegant.Ui.Button
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView
        Me.WorkbookView2 = New SpreadsheetGear.Windows.Forms.WorkbookView
        Me.chkEdit = New System.Windows.Forms.CheckBox
        Me.btnOpen = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rbtEnvironnement = New System.Windows.Forms.RadioButton
        Me.rbtMinutes = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnApropos = New Elegant.Ui.Button
        Me.lblApropos = New System.Windows.Forms.Label
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(1040, 810)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(124, 26)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Fermer"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnLoad
        '
        Me.btnLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLoad.Location = New System.Drawing.Point(873, 810)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(102, 26)
        Me.btnLoad.TabIndex = 9
        Me.btnLoad.Text = "Lire"
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(765, 810)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(102, 26)
        Me.btnSave.TabIndex = 8
        Me.btnSave.Text = "Enregistrer"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.AutoArrange = False
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Identifiant, Me.Description})
        Me.ListView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.ListView1.Location = New System.Drawing.Point(764, 33)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(404, 164)
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 11
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'Identifiant
        '
        Me.Identifiant.Text = "Identifiant"
        Me.Identifiant.Width = 146
        '
        'Description
        '
        Me.Description.Text = "Description"
        Me.Description.Width = 252
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NonAttribuéToolStripMenuItem, Me.ToolStripSeparator3, Me.Salairesetindemnitésdupersonnel, Me.MatériauxEtDeMatièresConsommablesToolStripMenuItem, Me.SousTraitanceToolStripMenuItem, Me.MatérielToolStripMenuItem, Me.Col5aDecomposer, Me.Col6aDecomposer})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.ShowImageMargin = False
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(179, 164)
        '
        'NonAttribuéToolStripMenuItem
        '
        Me.NonAttribuéToolStripMenuItem.Name = "NonAttribuéToolStripMenuItem"
        Me.NonAttribuéToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.NonAttribuéToolStripMenuItem.Tag = "0"
        Me.NonAttribuéToolStripMenuItem.Text = "Non attribué"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(175, 6)
        '
        'Salairesetindemnitésdupersonnel
        '
        Me.Salairesetindemnitésdupersonnel.Name = "Salairesetindemnitésdupersonnel"
        Me.Salairesetindemnitésdupersonnel.Size = New System.Drawing.Size(178, 22)
        Me.Salairesetindemnitésdupersonnel.Tag = "1"
        Me.Salairesetindemnitésdupersonnel.Text = "1ère Col à décomposer"
        '
        'MatériauxEtDeMatièresConsommablesToolStripMenuItem
        '
        Me.MatériauxEtDeMatièresConsommablesToolStripMenuItem.Name = "MatériauxEtDeMatièresConsommablesToolStripMenuItem"
        Me.MatériauxEtDeMatièresConsommablesToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.MatériauxEtDeMatièresConsommablesToolStripMenuItem.Tag = "2"
        Me.MatériauxEtDeMatièresConsommablesToolStripMenuItem.Text = "2ème Col à décomposer"
        '
        'SousTraitanceToolStripMenuItem
        '
        Me.SousTraitanceToolStripMenuItem.Name = "SousTraitanceToolStripMenuItem"
        Me.SousTraitanceToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.SousTraitanceToolStripMenuItem.Tag = "3"
        Me.SousTraitanceToolStripMenuItem.Text = "3ème Col à décomposer"
        '
        'MatérielToolStripMenuItem
        '
        Me.MatérielToolStripMenuItem.Name = "MatérielToolStripMenuItem"
        Me.MatérielToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.MatérielToolStripMenuItem.Tag = "4"
        Me.MatérielToolStripMenuItem.Text = "4ème Col à décomposer"
        '
        'Col5aDecomposer
        '
        Me.Col5aDecomposer.Name = "Col5aDecomposer"
        Me.Col5aDecomposer.Size = New System.Drawing.Size(178, 22)
        Me.Col5aDecomposer.Tag = "5"
        Me.Col5aDecomposer.Text = "5ème Col à Décomposer"
        '
        'Col6aDecomposer
        '
        Me.Col6aDecomposer.Name = "Col6aDecomposer"
        Me.Col6aDecomposer.Size = New System.Drawing.Size(178, 22)
        Me.Col6aDecomposer.Tag = "6"
        Me.Col6aDecomposer.Text = "6ème Col à Décomposer"
        '
        'ComboBox1
        '
        Me.ComboBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox1.Editable = False
        Me.ComboBox1.FormattingEnabled = False
        Me.ComboBox1.Id = "0187adfc-a242-4dac-8bb2-cb6557b43244"
        Me.ComboBox1.Items.AddRange(New Object() {"Non attribué", "1ère colonne à décomposer", "2ème colonne à décomposer", "3ème colonne à décomposer", "4ème colonne à décomposer", "5ème colonne à décomposer", "6ème colonne à décomposer"})
        Me.ComboBox1.Location = New System.Drawing.Point(922, 6)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(246, 21)
        Me.ComboBox1.TabIndex = 10
        Me.ComboBox1.Text = "Non attribué"
        Me.ComboBox1.TextEditorWidth = 227
        '
        'lblPortee
        '
        Me.lblPortee.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPortee.AutoSize = True
        Me.lblPortee.Location = New System.Drawing.Point(924, 204)
        Me.lblPortee.Name = "lblPortee"
        Me.lblPortee.Size = New System.Drawing.Size(68, 13)
        Me.lblPortee.TabIndex = 85
        Me.lblPortee.Text = "Tout le devis"
        '
        'btnSelection
        '
        Me.btnSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelection.Location = New System.Drawing.Point(764, 200)
        Me.btnSelection.Name = "btnSelection"
        Me.btnSelection.Size = New System.Drawing.Size(154, 23)
        Me.btnSelection.TabIndex = 84
        Me.btnSelection.Text = "Sélectionner la portée"
        Me.btnSelection.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RetirerSelection, Me.ToolStripSeparator2, Me.ToutSelectionner, Me.RienSelectionner, Me.PostesSuivants, Me.ToolStripSeparator1, Me.ValiderLaSelection})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip2.ShowImageMargin = False
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(236, 126)
        Me.ContextMenuStrip2.Text = "Sélectionner"
        '
        'RetirerSelection
        '
        Me.RetirerSelection.Name = "RetirerSelection"
        Me.RetirerSelection.Size = New System.Drawing.Size(235, 22)
        Me.RetirerSelection.Text = "Retirer de la sélection"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(232, 6)
        '
        'ToutSelectionner
        '
        Me.ToutSelectionner.Name = "ToutSelectionner"
        Me.ToutSelectionner.Size = New System.Drawing.Size(235, 22)
        Me.ToutSelectionner.Tag = "0"
        Me.ToutSelectionner.Text = "Tout sélectionner"
        '
        'RienSelectionner
        '
        Me.RienSelectionner.Name = "RienSelectionner"
        Me.RienSelectionner.Size = New System.Drawing.Size(235, 22)
        Me.RienSelectionner.Tag = "1"
        Me.RienSelectionner.Text = "Ne rien sélectionner"
        '
        'PostesSuivants
        '
        Me.PostesSuivants.Name = "PostesSuivants"
        Me.PostesSuivants.Size = New System.Drawing.Size(235, 22)
        Me.PostesSuivants.Text = "Sélectionner les 250 postes suivants"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(232, 6)
        '
        'ValiderLaSelection
        '
        Me.ValiderLaSelection.Name = "ValiderLaSelection"
        Me.ValiderLaSelection.Size = New System.Drawing.Size(235, 22)
        Me.ValiderLaSelection.Tag = "2"
        Me.ValiderLaSelection.Text = "Valider la sélection"
        '
        'btnRun
        '
        Me.btnRun.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRun.Location = New System.Drawing.Point(315, 810)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(172, 26)
        Me.btnRun.TabIndex = 86
        Me.btnRun.Text = "Générer fichier"
        Me.btnRun.UseVisualStyleBackColor = True
        '
        'lblText
        '
        Me.lblText.AutoSize = True
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Image = CType(resources.GetObject("lblText.Image"), System.Drawing.Image)
        Me.lblText.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblText.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblText.Location = New System.Drawing.Point(799, 69)
        Me.lblText.MaximumSize = New System.Drawing.Size(300, 100)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(298, 80)
        Me.lblText.TabIndex = 88
        Me.lblText.Text = resources.GetString("lblText.Text")
        Me.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblText.Visible = False
        '
        'btnInfo
        '
        Me.btnInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Control
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "3ebe79e0-c16a-4750-bb7a-44c988c12e4b"
        Me.btnInfo.Location = New System.Drawing.Point(1032, 201)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(22, 22)
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TabIndex = 87
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        Me.WorkbookView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WorkbookView1.BackgroundCalculation = False
        Me.WorkbookView1.FormulaBar = Nothing
        Me.WorkbookView1.Location = New System.Drawing.Point(12, 2)
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.Size = New System.Drawing.Size(746, 802)
        Me.WorkbookView1.TabIndex = 89
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'WorkbookView2
        '
        Me.WorkbookView2.AllowChartExplorer = False
        Me.WorkbookView2.AllowEditCommands = False
        Me.WorkbookView2.AllowRangeExplorer = False
        Me.WorkbookView2.AllowShapeExplorer = False
        Me.WorkbookView2.AllowWorkbookDesigner = False
        Me.WorkbookView2.AllowWorkbookExplorer = False
        Me.WorkbookView2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WorkbookView2.BackgroundCalculation = False
        Me.WorkbookView2.FormulaBar = Nothing
        Me.WorkbookView2.Location = New System.Drawing.Point(765, 227)
        Me.WorkbookView2.Name = "WorkbookView2"
        Me.WorkbookView2.Size = New System.Drawing.Size(403, 577)
        Me.WorkbookView2.TabIndex = 90
        Me.WorkbookView2.WorkbookSetState = resources.GetString("WorkbookView2.WorkbookSetState")
        '
        'chkEdit
        '
        Me.chkEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEdit.AutoSize = True
        Me.chkEdit.BackColor = System.Drawing.SystemColors.Window
        Me.chkEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEdit.ForeColor = System.Drawing.Color.Red
        Me.chkEdit.Location = New System.Drawing.Point(1098, 232)
        Me.chkEdit.Name = "chkEdit"
        Me.chkEdit.Size = New System.Drawing.Size(62, 17)
        Me.chkEdit.TabIndex = 91
        Me.chkEdit.Text = "Edition"
        Me.chkEdit.UseVisualStyleBackColor = False
        '
        'btnOpen
        '
        Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOpen.Location = New System.Drawing.Point(40, 810)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(102, 26)
        Me.btnOpen.TabIndex = 92
        Me.btnOpen.Text = "Ouvrir fichier"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.ForeColor = System.Drawing.Color.SteelBlue
        Me.CheckBox1.Location = New System.Drawing.Point(1060, 197)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(105, 30)
        Me.CheckBox1.TabIndex = 93
        Me.CheckBox1.Text = "Décomposer les prix forcés"
        Me.CheckBox1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'CheckBox2
        '
        Me.CheckBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox2.BackColor = System.Drawing.SystemColors.Window
        Me.CheckBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox2.ForeColor = System.Drawing.Color.Brown
        Me.CheckBox2.Location = New System.Drawing.Point(774, 230)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(128, 17)
        Me.CheckBox2.TabIndex = 94
        Me.CheckBox2.Text = "Description"
        Me.CheckBox2.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.rbtEnvironnement)
        Me.Panel1.Controls.Add(Me.rbtMinutes)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(765, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(153, 32)
        Me.Panel1.TabIndex = 97
        '
        'rbtEnvironnement
        '
        Me.rbtEnvironnement.AutoSize = True
        Me.rbtEnvironnement.Location = New System.Drawing.Point(30, 15)
        Me.rbtEnvironnement.Name = "rbtEnvironnement"
        Me.rbtEnvironnement.Size = New System.Drawing.Size(121, 17)
        Me.rbtEnvironnement.TabIndex = 99
        Me.rbtEnvironnement.Text = "dans environnement"
        Me.rbtEnvironnement.UseVisualStyleBackColor = True
        '
        'rbtMinutes
        '
        Me.rbtMinutes.AutoSize = True
        Me.rbtMinutes.Checked = True
        Me.rbtMinutes.Location = New System.Drawing.Point(30, 0)
        Me.rbtMinutes.Name = "rbtMinutes"
        Me.rbtMinutes.Size = New System.Drawing.Size(87, 17)
        Me.rbtMinutes.TabIndex = 98
        Me.rbtMinutes.TabStop = True
        Me.rbtMinutes.Text = "dans minutes"
        Me.rbtMinutes.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 13)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "ID :"
        '
        'btnApropos
        '
        Me.btnApropos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnApropos.BackColor = System.Drawing.SystemColors.Control
        Me.btnApropos.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnApropos.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnApropos.Id = "2bef1ebf-31df-4240-a5a1-e8022733319b"
        Me.btnApropos.Location = New System.Drawing.Point(12, 810)
        Me.btnApropos.Name = "btnApropos"
        Me.btnApropos.Size = New System.Drawing.Size(25, 25)
        Me.btnApropos.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnApropos.SmallImages.Images"), System.Drawing.Image))})
        Me.btnApropos.TabIndex = 98
        Me.btnApropos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnApropos.UseVisualThemeForBackground = False
        Me.btnApropos.UseVisualThemeForForeground = False
        '
        'lblApropos
        '
        Me.lblApropos.AutoSize = True
        Me.lblApropos.BackColor = System.Drawing.SystemColors.Info
        Me.lblApropos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblApropos.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblApropos.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblApropos.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblApropos.Location = New System.Drawing.Point(52, 685)
        Me.lblApropos.MaximumSize = New System.Drawing.Size(550, 200)
        Me.lblApropos.Name = "lblApropos"
        Me.lblApropos.Size = New System.Drawing.Size(542, 93)
        Me.lblApropos.TabIndex = 99
        Me.lblApropos.Text = resources.GetString("lblApropos.Text")
        Me.lblApropos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblApropos.Visible = False
        '
        'frmSources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1170, 839)
        Me.Controls.Add(Me.lblApropos)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.btnApropos)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.chkEdit)
        Me.Controls.Add(Me.WorkbookView2)
        Me.Controls.Add(Me.WorkbookView1)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnRun)
        Me.Controls.Add(Me.lblPortee)
        Me.Controls.Add(Me.btnSelection)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.btnLoad)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1186, 878)
        Me.Name = "frmSources"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Décomposition"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
