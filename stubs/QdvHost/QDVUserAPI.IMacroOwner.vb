' Stand-in for the host's QDVUserAPI.IMacroOwner: a document that holds macros and runs them; only
' the members its callers use. QdvHost.EstimateDocument implements it.
Namespace QDVUserAPI

    Public Interface IMacroOwner
        ''' <summary>The document's full path.</summary>
        ReadOnly Property FullName As String
        ReadOnly Property Name As String
        ReadOnly Property QdvApi As QDAPI.Common
        Function GetContextForUserMacros(origin As String, isEvent As Boolean, isBatch As Boolean) As Qdv.UserApi.ICommonCallingContext
        ''' <summary>Runs QDV_Macro.Startup.EntryMethod of a compiled macro; problems is Nothing when
        ''' it ran without one.</summary>
        Sub RunCompiledNormalMacro(assemblyPath As String, ByRef problems As String(), context As Qdv.UserApi.ICommonCallingContext, saveEstimate As Boolean, showProblems As Boolean)
        ''' <summary>Whether the host's own macro editor can edit the macro.</summary>
        Function IsMacroEditableInQdv(name As String, id As String) As Boolean
    End Interface

End Namespace
