' Stand-in for Visual Studio's automation object: its global variables (DTE.Globals), which add-ins share. Members the interface
' forces but nothing calls throw NotImplementedException.
Imports EnvDTE

Public Class IdeGlobals
    Implements Globals

    Private ReadOnly Values As New Dictionary(Of String, Object)

    Public Property VariableValue(VariableName As String) As Object Implements Globals.VariableValue
        Get
            Return Values(VariableName)
        End Get
        Set(value As Object)
            Values(VariableName) = value
        End Set
    End Property

    Public ReadOnly Property VariableExists(Name As String) As Boolean Implements Globals.VariableExists
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property VariableNames As Object Implements Globals.VariableNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property DTE As DTE Implements Globals.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Parent As Object Implements Globals.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property VariablePersists(VariableName As String) As Boolean Implements Globals.VariablePersists
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
End Class
