<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StartupForm))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFIEBDCFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenExcelFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QDVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateQDVFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FillinFromQDVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.FormulaBar1 = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.QDVToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1424, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenFIEBDCFileToolStripMenuItem, Me.OpenExcelFileToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.QuitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenFIEBDCFileToolStripMenuItem
        '
        Me.OpenFIEBDCFileToolStripMenuItem.Name = "OpenFIEBDCFileToolStripMenuItem"
        Me.OpenFIEBDCFileToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.OpenFIEBDCFileToolStripMenuItem.Text = "Open FIEBDC file..."
        '
        'OpenExcelFileToolStripMenuItem
        '
        Me.OpenExcelFileToolStripMenuItem.Name = "OpenExcelFileToolStripMenuItem"
        Me.OpenExcelFileToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.OpenExcelFileToolStripMenuItem.Text = "Open Excel file..."
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As..."
        '
        'QuitToolStripMenuItem
        '
        Me.QuitToolStripMenuItem.Name = "QuitToolStripMenuItem"
        Me.QuitToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.QuitToolStripMenuItem.Text = "Quit"
        '
        'QDVToolStripMenuItem
        '
        Me.QDVToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateQDVFileToolStripMenuItem, Me.FillinFromQDVToolStripMenuItem})
        Me.QDVToolStripMenuItem.Name = "QDVToolStripMenuItem"
        Me.QDVToolStripMenuItem.Size = New System.Drawing.Size(43, 20)
        Me.QDVToolStripMenuItem.Text = "QDV"
        '
        'CreateQDVFileToolStripMenuItem
        '
        Me.CreateQDVFileToolStripMenuItem.Name = "CreateQDVFileToolStripMenuItem"
        Me.CreateQDVFileToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.CreateQDVFileToolStripMenuItem.Text = "Create  file for Converter..."
        '
        'FillinFromQDVToolStripMenuItem
        '
        Me.FillinFromQDVToolStripMenuItem.Name = "FillinFromQDVToolStripMenuItem"
        Me.FillinFromQDVToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.FillinFromQDVToolStripMenuItem.Text = "Fill-in from QDV..."
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeView1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.WorkbookView1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.FormulaBar1)
        Me.SplitContainer1.Size = New System.Drawing.Size(1410, 728)
        Me.SplitContainer1.SplitterDistance = 292
        Me.SplitContainer1.TabIndex = 2
        '
        'TreeView1
        '
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.Location = New System.Drawing.Point(0, 0)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(292, 728)
        Me.TreeView1.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 24)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1424, 760)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.SplitContainer1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1416, 734)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "E.D.T."
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ListBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1416, 734)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Raw Data"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(3, 3)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(1410, 728)
        Me.ListBox1.TabIndex = 1
        '
        'WorkbookView1
        '
        Me.WorkbookView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorkbookView1.FormulaBar = Nothing
        Me.WorkbookView1.Location = New System.Drawing.Point(0, 27)
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.Size = New System.Drawing.Size(1114, 701)
        Me.WorkbookView1.TabIndex = 0
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'FormulaBar1
        '
        Me.FormulaBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FormulaBar1.Location = New System.Drawing.Point(0, 0)
        Me.FormulaBar1.Name = "FormulaBar1"
        Me.FormulaBar1.Size = New System.Drawing.Size(1114, 27)
        Me.FormulaBar1.TabIndex = 1
        Me.FormulaBar1.TabStop = False
        '
        'StartupForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1424, 784)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "StartupForm"
        Me.Text = "FIEBDC to QDV file convertor"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenFIEBDCFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenExcelFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents QuitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents QDVToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CreateQDVFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FillinFromQDVToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents FormulaBar1 As SpreadsheetGear.Windows.Forms.FormulaBar
End Class
