' Stand-in for the host's newer macro API Qdv.UserApi: the estimate a macro is handed, over the
' estimate model QdvHost.Estimate; only the members the macros call. The stand-in's estimate has
' one version, its current one.
Namespace Qdv.UserApi

    Public Interface IEstimate
        ReadOnly Property CurrentVersion As IEstimateVersion
        ReadOnly Property MinutesColumnMappings As List(Of IColumnMapping)
    End Interface

    Public Interface IEstimateVersion
        ReadOnly Property Wbs As IWbs
        ReadOnly Property GlobalVariables As IGlobalVariables
        ReadOnly Property Overhead As IOverhead
        Sub ComputeAll(Param1 As Boolean, Param2 As Boolean)
    End Interface

    Friend Class Estimate
        Implements IEstimate, IEstimateVersion

        Private ReadOnly Model As QdvHost.Estimate

        ''' <summary>selection: the HexIDs of the branches selected in the host's view (comma separated), "" for none;
        ''' file: the estimate's file.</summary>
        Public Sub New(estimate As QdvHost.Estimate, selection As String, file As String)
            Model = estimate
            Wbs = New Wbs(estimate, selection)
            GlobalVariables = New GlobalVariables(estimate, file)
            Overhead = New Overhead(estimate, Path.GetDirectoryName(file))
        End Sub

        Public ReadOnly Property CurrentVersion As IEstimateVersion Implements IEstimate.CurrentVersion
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property MinutesColumnMappings As List(Of IColumnMapping) Implements IEstimate.MinutesColumnMappings
            Get
                Return Model.MinuteColumns.Cast(Of IColumnMapping)().ToList()
            End Get
        End Property

        Public ReadOnly Property Wbs As IWbs Implements IEstimateVersion.Wbs
        Public ReadOnly Property GlobalVariables As IGlobalVariables Implements IEstimateVersion.GlobalVariables
        Public ReadOnly Property Overhead As IOverhead Implements IEstimateVersion.Overhead

        ''' <summary>The stand-in has no calculation engine: the estimate keeps the values its file holds.</summary>
        Public Sub ComputeAll(Param1 As Boolean, Param2 As Boolean) Implements IEstimateVersion.ComputeAll
        End Sub
    End Class

End Namespace
