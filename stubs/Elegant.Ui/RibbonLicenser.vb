' Stand-in for the control set's licence holder (Elegant.Ui.RibbonLicenser). It accepts no key: a
' key set here is dropped, and nothing reads one.
Namespace Elegant.Ui

    Public NotInheritable Class RibbonLicenser

        Public Shared Property LicenseKey As String
            Get
                Return Nothing
            End Get
            Set(value As String)
            End Set
        End Property

    End Class

End Namespace
