' Holds the details of one installed Visual Studio instance, such as its name, version, paths,
' workloads and packages, and checks it against a requirement string.
' ContainsRequiredPackagesOrWorkloads splits that string into VsSetupPackageInfo entries and tests
' each against Packages through ContainsPackage. Version ranges are read through an ISetupHelper,
' created lazily from the setup configuration query. ToString prints every field as a multi-line
' dump.
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.VisualStudio.Setup.Configuration


Public Class VsSetupInstance

    Public Sub New()
    End Sub

    Public Property DisplayName As String

    Public Property InstanceId As String

    Public Property Version As String

    Public Property InstallationPath As String

    Public Property DevenvPath As String

    Public Property ExtensionsFolder As String

    Public Property Workloads As IList(Of VsSetupPackageInfo) = New List(Of VsSetupPackageInfo)()

    Public Property Packages As IList(Of VsSetupPackageInfo) = New List(Of VsSetupPackageInfo)

    ''' <summary>
    ''' Cached helper: stays Nothing when the query fails, so the next access tries to create it
    ''' again.
    ''' </summary>
    Private _SetupHelper As ISetupHelper

    Private ReadOnly Property SetupHelper As ISetupHelper
        Get
            If _SetupHelper Is Nothing Then
                Try
                    ' TryCast yields Nothing if the query object does not implement ISetupHelper,
                    ' and any exception from GetQuery is swallowed.
                    _SetupHelper = TryCast(VsSetupConfiguration.GetQuery(), ISetupHelper)
                Catch ex As Exception
                End Try
            End If
            Return _SetupHelper
        End Get
    End Property


    Public Function ContainsRequiredPackagesOrWorkloads(ByVal requiredPackages As String) As Boolean

        ' A null or blank requirement string means nothing is required, so the instance qualifies.
        If requiredPackages Is Nothing Then Return True
        requiredPackages = requiredPackages.Trim()
        If requiredPackages.Length = 0 Then Return True

        ' For example "A;;B[15.0,16.0)" gives two entries because empty segments are dropped.
        ' Entries that TryParse rejects, such as one starting with "[", are skipped rather than
        ' counted as failures.
        Dim packageInfos As String() = requiredPackages.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim requiredPackageInfos As List(Of VsSetupPackageInfo) = New List(Of VsSetupPackageInfo)()

        For Each pi As String In packageInfos
            Dim vspi As VsSetupPackageInfo = VsSetupPackageInfo.TryParse(pi)
            If vspi IsNot Nothing Then
                requiredPackageInfos.Add(vspi)
            End If
        Next

        ' Every parsed requirement must be present; the first one missing ends the check with
        ' False.
        For Each vspi As VsSetupPackageInfo In requiredPackageInfos
            If Not ContainsPackage(vspi) Then
                Return False
            End If
        Next

        Return True
    End Function


    Private Function ContainsPackage(ByVal requiredPackage As VsSetupPackageInfo) As Boolean

        If requiredPackage Is Nothing Then Return False

        ' The helper is needed only to parse a version, so a versioned requirement cannot be met
        ' without it, while an unversioned one can.
        If Not String.IsNullOrEmpty(requiredPackage.Version) Then
            If SetupHelper Is Nothing Then Return False
        End If

        Try

            For Each installedPackage As VsSetupPackageInfo In Packages
                ' Equals here is ordinal and case-sensitive; an installed entry with a null ID
                ' throws and falls to the catch, which returns False.
                If installedPackage.ID.Equals(requiredPackage.ID) Then

                    ' With no version given, any installed package with the same ID satisfies the
                    ' requirement.
                    If String.IsNullOrEmpty(requiredPackage.Version) Then
                        Return True
                    End If

                    Dim minVersion As ULong
                    Dim maxVersion As ULong

                    ' The range string, e.g. "[15.0,16.0)", becomes two ULong bounds that are
                    ' compared inclusively below.
                    SetupHelper.ParseVersionRange(requiredPackage.Version, minVersion, maxVersion)

                    Dim installedVersion As ULong = SetupHelper.ParseVersion(installedPackage.Version)

                    ' If this installed entry is out of range, the loop goes on, so another entry
                    ' with the same ID can still match.
                    If installedVersion >= minVersion AndAlso
                       installedVersion <= maxVersion Then
                        Return True
                    End If

                End If
            Next

        Catch ex As Exception

        End Try

        ' Reached when no entry matched or when parsing or comparison threw.
        Return False
    End Function

    Public Overrides Function ToString() As String

        Dim sb As New StringBuilder

        sb.AppendLine("VsInstance:")
        sb.AppendLine($"    InstanceId: {InstanceId}")
        sb.AppendLine($"    DisplayName: {DisplayName}")
        sb.AppendLine($"    Version: {Version}")
        sb.AppendLine($"    InstallationPath: {InstallationPath}")
        sb.AppendLine($"    DevenvPath: {DevenvPath}")
        sb.AppendLine($"    ExtensionsFolder: {ExtensionsFolder}")

        sb.AppendLine($"    Workloads:")
        For Each spi In Workloads
            sb.AppendLine($"      {spi.ToString()}")
        Next

        sb.AppendLine($"    Packages:")
        For Each spi In Packages
            sb.AppendLine($"      {spi.ToString()}")
        Next

        Return sb.ToString()

    End Function
End Class
