' Stand-in for the control set's FlatStyle.
Namespace Elegant.Ui

    Public Enum FlatStyle
        Standard
        Flat
    End Enum

End Namespace
