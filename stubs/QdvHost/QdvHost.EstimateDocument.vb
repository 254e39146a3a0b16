' Stand-in for an estimate open in the host as the owner of its macros (QDVUserAPI.IMacroOwner): the
' estimate file, read and written at each call, with the macros it holds.
Namespace QdvHost

    Public Class EstimateDocument
        Implements QDVUserAPI.IMacroOwner

        Public Sub New(file As String)
            FullName = Path.GetFullPath(file)
        End Sub

        Public ReadOnly Property FullName As String Implements QDVUserAPI.IMacroOwner.FullName

        Public ReadOnly Property Name As String Implements QDVUserAPI.IMacroOwner.Name
            Get
                Return Path.GetFileNameWithoutExtension(FullName)
            End Get
        End Property

        Public ReadOnly Property QdvApi As New QDAPI.Common Implements QDVUserAPI.IMacroOwner.QdvApi

        ''' <summary>The macro with this name and ID, Nothing when the estimate has none.</summary>
        Public Function FindMacro(name As String, id As String) As EstimateMacro
            Return Estimate.Load(FullName).Macros.FirstOrDefault(Function(m) m.Name = name AndAlso m.ID = id)
        End Function

        ''' <summary>Stores the macro's files in the estimate file, replacing those it had.</summary>
        Public Sub SaveMacro(name As String, id As String, files As List(Of MacroFile))
            Dim estimate = QdvHost.Estimate.Load(FullName)
            Dim macro = estimate.Macros.FirstOrDefault(Function(m) m.Name = name AndAlso m.ID = id)
            If macro Is Nothing Then
                macro = New EstimateMacro With {.Name = name, .ID = id}
                estimate.Macros.Add(macro)
            End If
            macro.Files = files
            estimate.Save(FullName)
        End Sub

        ''' <summary>The host's editor edits a macro made of one source file.</summary>
        Public Function IsMacroEditableInQdv(name As String, id As String) As Boolean Implements QDVUserAPI.IMacroOwner.IsMacroEditableInQdv
            Dim macro = FindMacro(name, id)
            Return macro IsNot Nothing AndAlso macro.Files.Count = 1
        End Function

        Public Function GetContextForUserMacros(origin As String, isEvent As Boolean, isBatch As Boolean) As Qdv.UserApi.ICommonCallingContext Implements QDVUserAPI.IMacroOwner.GetContextForUserMacros
            Return New QDVUserAPI.CallingContext
        End Function

        ''' <summary>Runs the macro on the estimate, as the macro verb does; unless the macro cancels or
        ''' fails, saveEstimate writes what it changed to the file. A failure is the problem reported; the
        ''' caller (007) shows it itself, so showProblems is not read.</summary>
        Public Sub RunCompiledNormalMacro(assemblyPath As String, ByRef problems As String(), context As Qdv.UserApi.ICommonCallingContext, saveEstimate As Boolean, showProblems As Boolean) Implements QDVUserAPI.IMacroOwner.RunCompiledNormalMacro
            problems = Nothing
            Dim estimate = QdvHost.Estimate.Load(FullName)
            Try
                Macro.CallEntryMethod(Assembly.Load(File.ReadAllBytes(assemblyPath)), estimate, "", CType(context, QDVUserAPI.CallingContext), FullName)
            Catch ex As Exception
                problems = {If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex).Message}
            End Try
            If saveEstimate AndAlso problems Is Nothing AndAlso Not context.MustCancel Then estimate.Save(FullName)
        End Sub
    End Class

End Namespace
