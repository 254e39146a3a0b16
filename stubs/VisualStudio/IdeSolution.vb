' Stand-in for Visual Studio's automation object: the open solution (DTE.Solution); Open records the solution file it was given. Members the interface
' forces but nothing calls throw NotImplementedException.
Imports EnvDTE

Public Class IdeSolution
    Implements Solution

    Private _FullName As String = ""

    ''' <summary>Like the IDE, opens only a solution file that exists.</summary>
    Public Sub Open(FileName As String) Implements _Solution.Open
        If Not IO.File.Exists(FileName) Then Throw New Runtime.InteropServices.COMException("The solution file was not found: " & FileName)
        ' Unlike the IDE, which loads the solution and its projects, this only records the
        ' absolute path, resolved against the current directory; opening a second file just
        ' replaces the recorded path.
        _FullName = IO.Path.GetFullPath(FileName)
    End Sub

    ''' <summary>The open solution's file, "" when none is open.</summary>
    Public ReadOnly Property FullName As String Implements _Solution.FullName
        Get
            Return _FullName
        End Get
    End Property

    Public Sub Close(Optional SaveFirst As Boolean = False) Implements _Solution.Close
        Throw New NotImplementedException()
    End Sub
    Public ReadOnly Property IsOpen As Boolean Implements _Solution.IsOpen
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Function Item(index As Object) As Project Implements _Solution.Item
        Throw New NotImplementedException()
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements _Solution.GetEnumerator, Collections.IEnumerable.GetEnumerator
        Throw New NotImplementedException()
    End Function
    Public Sub SaveAs(FileName As String) Implements _Solution.SaveAs
        Throw New NotImplementedException()
    End Sub
    Public Function AddFromTemplate(FileName As String, Destination As String, ProjectName As String, Optional Exclusive As Boolean = False) As Project Implements _Solution.AddFromTemplate
        Throw New NotImplementedException()
    End Function
    Public Function AddFromFile(FileName As String, Optional Exclusive As Boolean = False) As Project Implements _Solution.AddFromFile
        Throw New NotImplementedException()
    End Function
    Public Sub Remove(proj As Project) Implements _Solution.Remove
        Throw New NotImplementedException()
    End Sub
    Public Sub Create(Destination As String, Name As String) Implements _Solution.Create
        Throw New NotImplementedException()
    End Sub
    Public Function FindProjectItem(FileName As String) As ProjectItem Implements _Solution.FindProjectItem
        Throw New NotImplementedException()
    End Function
    Public Function ProjectItemsTemplatePath(ProjectKind As String) As String Implements _Solution.ProjectItemsTemplatePath
        Throw New NotImplementedException()
    End Function
    Public ReadOnly Property DTE As DTE Implements _Solution.DTE
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Parent As DTE Implements _Solution.Parent
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Count As Integer Implements _Solution.Count
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property FileName As String Implements _Solution.FileName
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Properties As Properties Implements _Solution.Properties
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property IsDirty As Boolean Implements _Solution.IsDirty
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property TemplatePath(ProjectType As String) As String Implements _Solution.TemplatePath
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public Property Saved As Boolean Implements _Solution.Saved
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
    Public ReadOnly Property Globals As Globals Implements _Solution.Globals
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property AddIns As AddIns Implements _Solution.AddIns
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Extender(ExtenderName As String) As Object Implements _Solution.Extender
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderNames As Object Implements _Solution.ExtenderNames
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property ExtenderCATID As String Implements _Solution.ExtenderCATID
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property SolutionBuild As SolutionBuild Implements _Solution.SolutionBuild
        Get
            Throw New NotImplementedException()
        End Get
    End Property
    Public ReadOnly Property Projects As Projects Implements _Solution.Projects
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class
