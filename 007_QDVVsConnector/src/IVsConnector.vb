' Defines the COM-visible contract of a connector tied to one macro and one process: it names the
' macro and its owner, opens it in Visual Studio, saves or compiles it from a project file, runs a
' compiled assembly and signals completion through events.
Imports System.Runtime.InteropServices
Imports QDVUserAPI

<ComVisible(True)>
Public Interface IVsConnector

    ReadOnly Property MacroOwner As IMacroOwner

    ReadOnly Property MacroName As String

    ReadOnly Property MacroId As String

    ReadOnly Property ProcessId As Integer

    Event RunCompiledMacroCompleted As Action

    Event SaveMacroFromVisualStudioCompleted As Action

    ''' <summary>
    ''' Subscription by event name: AddHandler takes a consumer object and returns a string, and
    ''' RemoveHandler takes the event name plus a handler GUID string.
    ''' </summary>
    Function [AddHandler](ByVal eventName As String, ByVal consumer As Object) As String

    Sub [RemoveHandler](ByVal eventName As String, ByVal handlerGuid As String)

    Sub OpenMacroInVisualStudio()

    Sub SaveAndCompileMacroFromVisualStudio(ByVal projectFile As String)

    Sub SaveMacroFromVisualStudio(ByVal projectFile As String)

    Sub RunCompiledMacro(ByVal macroAssemblyPath As String)

End Interface
