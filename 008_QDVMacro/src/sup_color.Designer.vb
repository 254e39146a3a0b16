Partial Class sup_color
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer = Nothing

    Private Sub InitializeComponent()

        Me.checkBoxJaune = New System.Windows.Forms.CheckBox()
        Me.buttonEffacer = New System.Windows.Forms.Button()
        Me.checkBoxVert = New System.Windows.Forms.CheckBox()
        Me.checkBoxBleu = New System.Windows.Forms.CheckBox()
        Me.checkBoxRose = New System.Windows.Forms.CheckBox()
        Me.checkBoxOrange = New System.Windows.Forms.CheckBox()
        Me.checkBoxMauve = New System.Windows.Forms.CheckBox()
        Me.checkBoxRouge = New System.Windows.Forms.CheckBox()
        Me.buttonAnnuler = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'checkBoxJaune
        '
        Me.checkBoxJaune.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.checkBoxJaune.Location = New System.Drawing.Point(34, 10)
        Me.checkBoxJaune.Name = "checkBoxJaune"
        Me.checkBoxJaune.Size = New System.Drawing.Size(154, 16)
        Me.checkBoxJaune.TabIndex = 0
        Me.checkBoxJaune.Text = "Yellow"
        Me.checkBoxJaune.UseVisualStyleBackColor = False
        '
        'buttonEffacer
        '
        Me.buttonEffacer.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonEffacer.Location = New System.Drawing.Point(6, 170)
        Me.buttonEffacer.Name = "buttonEffacer"
        Me.buttonEffacer.Size = New System.Drawing.Size(101, 22)
        Me.buttonEffacer.TabIndex = 1
        Me.buttonEffacer.Text = "&Erase"
        Me.buttonEffacer.UseVisualStyleBackColor = True
        '
        'checkBoxVert
        '
        Me.checkBoxVert.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.checkBoxVert.Location = New System.Drawing.Point(34, 32)
        Me.checkBoxVert.Name = "checkBoxVert"
        Me.checkBoxVert.Size = New System.Drawing.Size(154, 16)
        Me.checkBoxVert.TabIndex = 2
        Me.checkBoxVert.Text = "Green"
        Me.checkBoxVert.UseVisualStyleBackColor = False
        '
        'checkBoxBleu
        '
        Me.checkBoxBleu.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.checkBoxBleu.Location = New System.Drawing.Point(34, 54)
        Me.checkBoxBleu.Name = "checkBoxBleu"
        Me.checkBoxBleu.Size = New System.Drawing.Size(154, 16)
        Me.checkBoxBleu.TabIndex = 3
        Me.checkBoxBleu.Text = "Blue"
        Me.checkBoxBleu.UseVisualStyleBackColor = False
        '
        'checkBoxRose
        '
        Me.checkBoxRose.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.checkBoxRose.Location = New System.Drawing.Point(34, 75)
        Me.checkBoxRose.Name = "checkBoxRose"
        Me.checkBoxRose.Size = New System.Drawing.Size(154, 16)
        Me.checkBoxRose.TabIndex = 4
        Me.checkBoxRose.Text = "Pink"
        Me.checkBoxRose.UseVisualStyleBackColor = False
        '
        'checkBoxOrange
        '
        Me.checkBoxOrange.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.checkBoxOrange.Location = New System.Drawing.Point(34, 97)
        Me.checkBoxOrange.Name = "checkBoxOrange"
        Me.checkBoxOrange.Size = New System.Drawing.Size(154, 16)
        Me.checkBoxOrange.TabIndex = 5
        Me.checkBoxOrange.Text = "Orange"
        Me.checkBoxOrange.UseVisualStyleBackColor = False
        '
        'checkBoxMauve
        '
        Me.checkBoxMauve.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.checkBoxMauve.Location = New System.Drawing.Point(34, 117)
        Me.checkBoxMauve.Name = "checkBoxMauve"
        Me.checkBoxMauve.Size = New System.Drawing.Size(154, 16)
        Me.checkBoxMauve.TabIndex = 6
        Me.checkBoxMauve.Text = "Purple"
        Me.checkBoxMauve.UseVisualStyleBackColor = False
        '
        'checkBoxRouge
        '
        Me.checkBoxRouge.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.checkBoxRouge.Location = New System.Drawing.Point(34, 137)
        Me.checkBoxRouge.Name = "checkBoxRouge"
        Me.checkBoxRouge.Size = New System.Drawing.Size(154, 16)
        Me.checkBoxRouge.TabIndex = 7
        Me.checkBoxRouge.Text = "Red"
        Me.checkBoxRouge.UseVisualStyleBackColor = False
        '
        'buttonAnnuler
        '
        Me.buttonAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonAnnuler.Location = New System.Drawing.Point(113, 170)
        Me.buttonAnnuler.Name = "buttonAnnuler"
        Me.buttonAnnuler.Size = New System.Drawing.Size(101, 22)
        Me.buttonAnnuler.TabIndex = 8
        Me.buttonAnnuler.Text = "&Cancel"
        Me.buttonAnnuler.UseVisualStyleBackColor = True
        '
        'sup_color
        '
        Me.AcceptButton = Me.buttonEffacer
        Me.CancelButton = Me.buttonAnnuler
        Me.ClientSize = New System.Drawing.Size(221, 198)
        Me.Controls.Add(Me.buttonAnnuler)
        Me.Controls.Add(Me.checkBoxRouge)
        Me.Controls.Add(Me.checkBoxMauve)
        Me.Controls.Add(Me.checkBoxOrange)
        Me.Controls.Add(Me.checkBoxRose)
        Me.Controls.Add(Me.checkBoxBleu)
        Me.Controls.Add(Me.checkBoxVert)
        Me.Controls.Add(Me.buttonEffacer)
        Me.Controls.Add(Me.checkBoxJaune)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "sup_color"
        Me.Text = "Highlighting in minutes..."
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents checkBoxJaune As System.Windows.Forms.CheckBox
    Public WithEvents buttonEffacer As System.Windows.Forms.Button
    Public WithEvents checkBoxVert As System.Windows.Forms.CheckBox
    Public WithEvents checkBoxBleu As System.Windows.Forms.CheckBox
    Public WithEvents checkBoxRose As System.Windows.Forms.CheckBox
    Public WithEvents checkBoxOrange As System.Windows.Forms.CheckBox
    Public WithEvents checkBoxMauve As System.Windows.Forms.CheckBox
    Public WithEvents checkBoxRouge As System.Windows.Forms.CheckBox
    Public WithEvents buttonAnnuler As System.Windows.Forms.Button
End Class
