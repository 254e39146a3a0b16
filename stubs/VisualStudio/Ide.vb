' Stand-in for Visual Studio's automation object: the IDE a client makes with
' CreateObject("VisualStudio.DTE.14.0"). Mono's CreateObject finds the class by its ProgId in the
' assemblies beside the caller or the application, and makes it in the calling process; Instances
' lists the ones not yet quit, as the running object table would. Members the interface forces but
' nothing calls throw NotImplementedException.
Imports System.Runtime.InteropServices
Imports EnvDTE

<ProgId("VisualStudio.DTE.14.0")>
Public Class Ide
    Implements DTE

    ''' <summary>The IDEs made and not yet quit, in the order they were made.</summary>
    Public Shared ReadOnly Instances As New List(Of Ide)

    Private ReadOnly _Globals As New IdeGlobals
    Private ReadOnly _MainWindow As New IdeWindow
    Private ReadOnly _Solution As New IdeSolution

    Public Sub New()
        Instances.Add(Me)
    End Sub

    ''' <summary>
    ''' Unlike the real DTE.Quit, which shuts the environment down, this only hides the main window
    ''' and drops the instance from Instances; the object and its solution and globals stay usable
    ''' afterwards.
    ''' </summary>
    Public Sub Quit() Implements DTE.Quit
        _MainWindow.Visible = False
        Instances.Remove(Me)
    End Sub

    Public ReadOnly Property Version As String Implements DTE.Version
        Get
            Return "14.0"
        End Get
    End Property

    Public ReadOnly Property RegistryRoot As String Implements DTE.RegistryRoot
        Get
            Return "Software\Microsoft\VisualStudio\14.0"
        End Get
    End Property

    Public ReadOnly Property MainWindow As Window Implements DTE.MainWindow
        Get
            Return _MainWindow
        End Get
    End Property

    Public ReadOnly Property Solution As Solution Implements DTE.Solution
        Get
            Return _Solution
        End Get
    End Property

    Public ReadOnly Property Globals As Globals Implements DTE.Globals
        Get
            Return _Globals
        End Get
    End Property

    ''' <summary>True: the IDE stays open when its last client lets it go.</summary>
    Public Property UserControl As Boolean Implements DTE.UserControl

    Public ReadOnly Property Name As String Implements DTE.Name
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function GetObject(Name As String) As Object Implements DTE.GetObject
        Throw New NotImplementedException()
    End Function
    Public Function OpenFile(ViewKind As String, FileName As String) As Window Implements DTE.OpenFile
        Throw New NotImplementedException()
    End Function
    Public Sub ExecuteCommand(CommandName As String, Optional CommandArgs As String = "") Implements DTE.ExecuteCommand
        Throw New NotImplementedException()
    End Sub
    Public Function LaunchWizard(VSZFile As String, ByRef ContextParams As Object()) As wizardResult Implements DTE.LaunchWizard
        Throw New NotImplementedException()
    End Function
    Public Function SatelliteDllPath(Path As String, Name As String) As String Implements DTE.SatelliteDllPath
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property FileName As String Implements DTE.FileName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CommandBars As Object Implements DTE.CommandBars
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Windows As Windows Implements DTE.Windows
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Events As Events Implements DTE.Events
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property AddIns As AddIns Implements DTE.AddIns
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ActiveWindow As Window Implements DTE.ActiveWindow
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property DisplayMode As vsDisplay Implements DTE.DisplayMode
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As vsDisplay)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Commands As Commands Implements DTE.Commands
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Properties(Category As String, Page As String) As Properties Implements DTE.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SelectedItems As SelectedItems Implements DTE.SelectedItems
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property CommandLineArguments As String Implements DTE.CommandLineArguments
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property IsOpenFile(ViewKind As String, FileName As String) As Boolean Implements DTE.IsOpenFile
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements DTE.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property LocaleID As Integer Implements DTE.LocaleID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property WindowConfigurations As WindowConfigurations Implements DTE.WindowConfigurations
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Documents As Documents Implements DTE.Documents
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ActiveDocument As Document Implements DTE.ActiveDocument
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property StatusBar As StatusBar Implements DTE.StatusBar
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property FullName As String Implements DTE.FullName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ObjectExtenders As ObjectExtenders Implements DTE.ObjectExtenders
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Find As Find Implements DTE.Find
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Mode As vsIDEMode Implements DTE.Mode
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ItemOperations As ItemOperations Implements DTE.ItemOperations
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property UndoContext As UndoContext Implements DTE.UndoContext
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Macros As Macros Implements DTE.Macros
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ActiveSolutionProjects As Object Implements DTE.ActiveSolutionProjects
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property MacrosIDE As DTE Implements DTE.MacrosIDE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Application As DTE Implements DTE.Application
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ContextAttributes As ContextAttributes Implements DTE.ContextAttributes
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SourceControl As SourceControl Implements DTE.SourceControl
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property SuppressUI As Boolean Implements DTE.SuppressUI
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Debugger As Debugger Implements DTE.Debugger
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Edition As String Implements DTE.Edition
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class
