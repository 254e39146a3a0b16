' Stand-in for the control set's ComboBox: a WinForms combo box; not Editable is a drop-down list.
Namespace Elegant.Ui

    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox

        Public WriteOnly Property Editable As Boolean
            Set(value As Boolean)
                DropDownStyle = If(value, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
            End Set
        End Property

        ''' <summary>The control set's designer identifier; only kept.</summary>
        Public Property Id As String

        ''' <summary>The width of the text part; the plain combo box draws its own, so it is only kept.</summary>
        Public Property TextEditorWidth As Integer
    End Class

End Namespace
