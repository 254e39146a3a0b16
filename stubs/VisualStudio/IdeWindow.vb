' Stand-in for Visual Studio's automation object: its main window (DTE.MainWindow). Members the interface
' forces but nothing calls throw NotImplementedException.
Imports EnvDTE

Public Class IdeWindow
    Implements Window

    ''' <summary>How many times a client brought the window to the front.</summary>
    Public Property Activations As Integer

    ''' <summary>
    ''' Only stored: setting it shows or hides nothing, unlike a real IDE window. Ide.Quit sets it
    ''' to False.
    ''' </summary>
    Public Property Visible As Boolean Implements Window.Visible

    ''' <summary>
    ''' A real Window.Activate brings the window forward and gives it focus; here it only counts the
    ''' call in Activations.
    ''' </summary>
    Public Sub Activate() Implements Window.Activate
        Activations += 1
    End Sub

    Public Sub SetFocus() Implements Window.SetFocus
        Throw New NotImplementedException()
    End Sub
    Public Sub SetKind(eKind As vsWindowType) Implements Window.SetKind
        Throw New NotImplementedException()
    End Sub
    Public Sub Detach() Implements Window.Detach
        Throw New NotImplementedException()
    End Sub
    Public Sub Attach(lWindowHandle As System.IntPtr) Implements Window.Attach
        Throw New NotImplementedException()
    End Sub
    Public Sub Close(Optional SaveChanges As vsSaveChanges = vsSaveChanges.vsSaveChangesNo) Implements Window.Close
        Throw New NotImplementedException()
    End Sub
    Public Sub SetSelectionContainer(ByRef Objects As Object()) Implements Window.SetSelectionContainer
        Throw New NotImplementedException()
    End Sub
    Public Sub SetTabPicture(Picture As Object) Implements Window.SetTabPicture
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property Collection As Windows Implements Window.Collection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Left As Integer Implements Window.Left
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Top As Integer Implements Window.Top
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Width As Integer Implements Window.Width
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Height As Integer Implements Window.Height
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Integer)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property WindowState As vsWindowState Implements Window.WindowState
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsWindowState)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Type As vsWindowType Implements Window.Type
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LinkedWindows As LinkedWindows Implements Window.LinkedWindows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LinkedWindowFrame As Window Implements Window.LinkedWindowFrame
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property HWnd As System.IntPtr Implements Window.HWnd
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Kind As String Implements Window.Kind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ObjectKind As String Implements Window.ObjectKind
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property [Object] As Object Implements Window.Object
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DocumentData(Optional bstrWhichData As String = "") As Object Implements Window.DocumentData
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ProjectItem As ProjectItem Implements Window.ProjectItem
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Project As Project Implements Window.Project
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements Window.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Document As Document Implements Window.Document
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Selection As Object Implements Window.Selection
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Linkable As Boolean Implements Window.Linkable
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property Caption As String Implements Window.Caption
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As String)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property IsFloating As Boolean Implements Window.IsFloating
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public Property AutoHides As Boolean Implements Window.AutoHides
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property ContextAttributes As ContextAttributes Implements Window.ContextAttributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class
