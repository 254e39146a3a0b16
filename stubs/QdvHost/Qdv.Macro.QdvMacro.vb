' Stand-in for the host's Qdv.Macro.QdvMacro: a macro read back from its Visual Studio project (the
' files its Compile items list), to be stored in its owner's macro container.
Namespace Qdv.Macro

    Public Class QdvMacro
        Implements IDisposable

        Private ReadOnly Name As String
        Private ReadOnly ID As String
        Private ReadOnly Files As New List(Of QdvHost.MacroFile)

        Private Sub New(name As String, id As String)
            Me.Name = name
            Me.ID = id
        End Sub

        ''' <summary>The stand-in has one macro API, so apiVersion is not read.</summary>
        Public Shared Function CreateFromVsProject(name As String, id As String, projectFile As String, api As QDAPI.Common, apiVersion As Integer) As QdvMacro
            Dim macro As New QdvMacro(name, id)
            For Each include In VsProject.Items(projectFile, "Compile")
                macro.Files.Add(New QdvHost.MacroFile With {.Name = include, .Text = File.ReadAllText(Path.Combine(Path.GetDirectoryName(projectFile), include))})
            Next
            Return macro
        End Function

        ''' <summary>Stores the macro's files in the owner's estimate. The stand-in host has no macro
        ''' compiler: it says so when asked to compile.</summary>
        Public Sub SaveToMacroContainer(owner As QDVUserAPI.IMacroOwner, compile As Boolean)
            CType(owner, QdvHost.EstimateDocument).SaveMacro(Name, ID, Files)
            Console.WriteLine("Macro {0} saved in {1}.", Name, owner.FullName)
            If compile Then Console.WriteLine("The stand-in host has no macro compiler: the macro is kept as source.")
        End Sub

        ''' <summary>The macro holds no resource to free.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
