<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Macro2ExtendedFunction
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxComment = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBoxMenuName = New System.Windows.Forms.TextBox()
        Me.TextBoxMenuToolTip = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxInsideControl = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxAfterControl = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CheckBoxAddSeparatorBefore = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAddSeparatorAfter = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBoxMessageAfterInsertion = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.PictureBoxSmallImage = New System.Windows.Forms.PictureBox()
        Me.PictureBoxLargeImage = New System.Windows.Forms.PictureBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBoxMacroSource = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.ButtonOpenProject = New System.Windows.Forms.Button()
        Me.ButtonSaveProject = New System.Windows.Forms.Button()
        Me.TextBoxDescription = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxPublisher = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        CType(Me.PictureBoxSmallImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxLargeImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(98, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Comment"
        '
        'TextBoxComment
        '
        Me.TextBoxComment.Location = New System.Drawing.Point(155, 70)
        Me.TextBoxComment.Multiline = True
        Me.TextBoxComment.Name = "TextBoxComment"
        Me.TextBoxComment.Size = New System.Drawing.Size(771, 52)
        Me.TextBoxComment.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(84, 132)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Menu Name"
        '
        'TextBoxMenuName
        '
        Me.TextBoxMenuName.Location = New System.Drawing.Point(155, 129)
        Me.TextBoxMenuName.Multiline = True
        Me.TextBoxMenuName.Name = "TextBoxMenuName"
        Me.TextBoxMenuName.Size = New System.Drawing.Size(771, 39)
        Me.TextBoxMenuName.TabIndex = 5
        '
        'TextBoxMenuToolTip
        '
        Me.TextBoxMenuToolTip.Location = New System.Drawing.Point(155, 174)
        Me.TextBoxMenuToolTip.Multiline = True
        Me.TextBoxMenuToolTip.Name = "TextBoxMenuToolTip"
        Me.TextBoxMenuToolTip.Size = New System.Drawing.Size(771, 43)
        Me.TextBoxMenuToolTip.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(85, 177)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Menu tooltip"
        '
        'TextBoxInsideControl
        '
        Me.TextBoxInsideControl.Location = New System.Drawing.Point(155, 225)
        Me.TextBoxInsideControl.Name = "TextBoxInsideControl"
        Me.TextBoxInsideControl.Size = New System.Drawing.Size(277, 20)
        Me.TextBoxInsideControl.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(78, 228)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Inside Control"
        '
        'TextBoxAfterControl
        '
        Me.TextBoxAfterControl.Location = New System.Drawing.Point(155, 251)
        Me.TextBoxAfterControl.Name = "TextBoxAfterControl"
        Me.TextBoxAfterControl.Size = New System.Drawing.Size(277, 20)
        Me.TextBoxAfterControl.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(84, 254)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "After Control"
        '
        'CheckBoxAddSeparatorBefore
        '
        Me.CheckBoxAddSeparatorBefore.AutoSize = True
        Me.CheckBoxAddSeparatorBefore.Location = New System.Drawing.Point(548, 228)
        Me.CheckBoxAddSeparatorBefore.Name = "CheckBoxAddSeparatorBefore"
        Me.CheckBoxAddSeparatorBefore.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBoxAddSeparatorBefore.Size = New System.Drawing.Size(128, 17)
        Me.CheckBoxAddSeparatorBefore.TabIndex = 12
        Me.CheckBoxAddSeparatorBefore.Text = "Add Separator Before"
        Me.CheckBoxAddSeparatorBefore.UseVisualStyleBackColor = True
        '
        'CheckBoxAddSeparatorAfter
        '
        Me.CheckBoxAddSeparatorAfter.AutoSize = True
        Me.CheckBoxAddSeparatorAfter.Location = New System.Drawing.Point(557, 258)
        Me.CheckBoxAddSeparatorAfter.Name = "CheckBoxAddSeparatorAfter"
        Me.CheckBoxAddSeparatorAfter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBoxAddSeparatorAfter.Size = New System.Drawing.Size(119, 17)
        Me.CheckBoxAddSeparatorAfter.TabIndex = 13
        Me.CheckBoxAddSeparatorAfter.Text = "Add Separator After"
        Me.CheckBoxAddSeparatorAfter.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(32, 303)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(118, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Message After Insertion"
        '
        'TextBoxMessageAfterInsertion
        '
        Me.TextBoxMessageAfterInsertion.Location = New System.Drawing.Point(155, 303)
        Me.TextBoxMessageAfterInsertion.Multiline = True
        Me.TextBoxMessageAfterInsertion.Name = "TextBoxMessageAfterInsertion"
        Me.TextBoxMessageAfterInsertion.Size = New System.Drawing.Size(624, 102)
        Me.TextBoxMessageAfterInsertion.TabIndex = 14
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(712, 225)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(172, 23)
        Me.Button1.TabIndex = 16
        Me.Button1.Text = "Import Small Image"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(712, 254)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(172, 23)
        Me.Button2.TabIndex = 17
        Me.Button2.Text = "Import Large Image"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'PictureBoxSmallImage
        '
        Me.PictureBoxSmallImage.Location = New System.Drawing.Point(898, 229)
        Me.PictureBoxSmallImage.Name = "PictureBoxSmallImage"
        Me.PictureBoxSmallImage.Size = New System.Drawing.Size(16, 16)
        Me.PictureBoxSmallImage.TabIndex = 18
        Me.PictureBoxSmallImage.TabStop = False
        '
        'PictureBoxLargeImage
        '
        Me.PictureBoxLargeImage.Location = New System.Drawing.Point(890, 251)
        Me.PictureBoxLargeImage.Name = "PictureBoxLargeImage"
        Me.PictureBoxLargeImage.Size = New System.Drawing.Size(32, 32)
        Me.PictureBoxLargeImage.TabIndex = 19
        Me.PictureBoxLargeImage.TabStop = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(785, 382)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(141, 23)
        Me.Button3.TabIndex = 20
        Me.Button3.Text = "Create Function..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(75, 9)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 13)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Macro Source"
        '
        'TextBoxMacroSource
        '
        Me.TextBoxMacroSource.Location = New System.Drawing.Point(155, 6)
        Me.TextBoxMacroSource.Name = "TextBoxMacroSource"
        Me.TextBoxMacroSource.Size = New System.Drawing.Size(683, 20)
        Me.TextBoxMacroSource.TabIndex = 22
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(844, 4)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(82, 23)
        Me.Button5.TabIndex = 24
        Me.Button5.Text = "Browse..."
        Me.Button5.UseVisualStyleBackColor = True
        '
        'ButtonOpenProject
        '
        Me.ButtonOpenProject.Location = New System.Drawing.Point(785, 329)
        Me.ButtonOpenProject.Name = "ButtonOpenProject"
        Me.ButtonOpenProject.Size = New System.Drawing.Size(141, 23)
        Me.ButtonOpenProject.TabIndex = 25
        Me.ButtonOpenProject.Text = "Open Project..."
        Me.ButtonOpenProject.UseVisualStyleBackColor = True
        '
        'ButtonSaveProject
        '
        Me.ButtonSaveProject.Location = New System.Drawing.Point(785, 355)
        Me.ButtonSaveProject.Name = "ButtonSaveProject"
        Me.ButtonSaveProject.Size = New System.Drawing.Size(141, 23)
        Me.ButtonSaveProject.TabIndex = 26
        Me.ButtonSaveProject.Text = "Save Project..."
        Me.ButtonSaveProject.UseVisualStyleBackColor = True
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Location = New System.Drawing.Point(155, 31)
        Me.TextBoxDescription.Multiline = True
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(771, 33)
        Me.TextBoxDescription.TabIndex = 27
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(90, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Description"
        '
        'TextBoxPublisher
        '
        Me.TextBoxPublisher.Location = New System.Drawing.Point(155, 277)
        Me.TextBoxPublisher.Name = "TextBoxPublisher"
        Me.TextBoxPublisher.Size = New System.Drawing.Size(277, 20)
        Me.TextBoxPublisher.TabIndex = 29
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(99, 280)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(50, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Publisher"
        '
        'Macro2ExtendedFunction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(933, 411)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TextBoxPublisher)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxDescription)
        Me.Controls.Add(Me.ButtonSaveProject)
        Me.Controls.Add(Me.ButtonOpenProject)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TextBoxMacroSource)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.PictureBoxLargeImage)
        Me.Controls.Add(Me.PictureBoxSmallImage)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TextBoxMessageAfterInsertion)
        Me.Controls.Add(Me.CheckBoxAddSeparatorAfter)
        Me.Controls.Add(Me.CheckBoxAddSeparatorBefore)
        Me.Controls.Add(Me.TextBoxAfterControl)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextBoxInsideControl)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxMenuToolTip)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBoxMenuName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBoxComment)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Macro2ExtendedFunction"
        Me.Text = "IXDAZA 7 - Macro to Extended Function converter"
        CType(Me.PictureBoxSmallImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxLargeImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As Label
    Friend WithEvents TextBoxComment As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBoxMenuName As TextBox
    Friend WithEvents TextBoxMenuToolTip As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBoxInsideControl As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBoxAfterControl As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents CheckBoxAddSeparatorBefore As CheckBox
    Friend WithEvents CheckBoxAddSeparatorAfter As CheckBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TextBoxMessageAfterInsertion As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents PictureBoxSmallImage As PictureBox
    Friend WithEvents PictureBoxLargeImage As PictureBox
    Friend WithEvents Button3 As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents TextBoxMacroSource As TextBox
    Friend WithEvents Button5 As Button
    Friend WithEvents ButtonOpenProject As Button
    Friend WithEvents ButtonSaveProject As Button
    Friend WithEvents TextBoxDescription As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBoxPublisher As TextBox
    Friend WithEvents Label9 As Label
End Class
