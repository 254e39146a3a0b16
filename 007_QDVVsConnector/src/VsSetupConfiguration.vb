' Builds a list of installed Visual Studio instances. Versions 2010 to 2015 are read from fixed
' registry keys, and 2017 and later come from the setup-configuration COM API; each result becomes
' a VsSetupInstance. GetInstalledVsInstances combines both sources, and
' GetHighestInstalledVsInstance picks from that list by version. Most failures are caught, so
' callers get partial lists, partially filled instances or Nothing instead of exceptions. Registry
' values are read from the 64-bit view first and the 32-bit view second.
Imports Microsoft.VisualStudio.Setup.Configuration
Imports System.IO
Imports System.Runtime.InteropServices

Public Class VsSetupConfiguration

    ''' <summary>
    ''' Used in GetQuery's exception filter to decide when to fall back to the native entry point.
    ''' </summary>
    Private Const REGDB_E_CLASSNOTREG As Integer = -2147221164


    ''' <summary>
    ''' Native export used to obtain the setup configuration object when the COM class cannot be
    ''' created.
    ''' </summary>
    <DllImport("Microsoft.VisualStudio.Setup.Configuration.Native.dll", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function GetSetupConfiguration(
                    <MarshalAs(UnmanagedType.Interface)> <Out> ByRef configuration As ISetupConfiguration,
                    ByVal reserved As IntPtr) As Integer
    End Function


    ''' <summary>
    ''' The order is 2010, 2012, 2013, 2015, then 2017 and later in enumeration order. An exception
    ''' stops the scan and returns what was collected.
    ''' </summary>
    Public Shared Function GetInstalledVsInstances() As Generic.IList(Of VsSetupInstance)

        Dim vsInstances As Generic.IList(Of VsSetupInstance) = New List(Of VsSetupInstance)
        Try

            ' Determine required workloads or packages for checking if the installation contains a distinguished workload
            Dim requiredFindId = "Microsoft.VisualStudio.Component.CoreEditor"

            ' Get installed instances of VS 2010, VS 2012, VS2013, and VS 2015
            Dim instance As VsSetupInstance

            ' Each older lookup returns Nothing when its EnvironmentPath value is missing or its
            ' Extensions folder does not exist.
            instance = GetInstalledVs2010Instance()
            If instance IsNot Nothing Then
                vsInstances.Add(instance)
            End If

            instance = GetInstalledVs2012Instance()
            If instance IsNot Nothing Then
                vsInstances.Add(instance)
            End If

            instance = GetInstalledVs2013Instance()
            If instance IsNot Nothing Then
                vsInstances.Add(instance)
            End If

            instance = GetInstalledVs2015Instance()
            If instance IsNot Nothing Then
                vsInstances.Add(instance)
            End If

            ' Check all the installed instances of VS 2017 or above, to keep only the instances that have a distinguished workload among the listed ones
            For Each instance In GetInstalledVs2017Instances()
                If instance.ContainsRequiredPackagesOrWorkloads(requiredFindId) Then
                    vsInstances.Add(instance)
                End If
            Next


        Catch

        End Try

        Return vsInstances
    End Function

    ''' <summary>
    ''' Version.Parse is applied to every listed instance's Version string, so a string it cannot
    ''' parse throws to the caller.
    ''' </summary>
    Friend Shared Function GetHighestInstalledVsInstance() As VsSetupInstance
        ' The instance with the highest version; of equal versions, the last one listed. With no
        ' installations it returns Nothing.
        Return GetInstalledVsInstances().OrderBy(Function(i) Version.Parse(i.Version)).LastOrDefault
    End Function

    Private Shared Function GetInstalledVs2017Instances() As IList(Of VsSetupInstance)

        Dim vsInstances As List(Of VsSetupInstance) = New List(Of VsSetupInstance)

        Try

            ' The same query object is cast to ISetupConfiguration2 for enumeration and to
            ' ISetupHelper for the conversion step.
            Dim query = GetQuery()

            Dim enumSetupInstances = DirectCast(query, ISetupConfiguration2).EnumAllInstances()

            Dim helper = DirectCast(query, ISetupHelper)

            Dim fetched As Integer = 0
            ' Only the first slot is used, since each Next call asks for one instance. Example:
            ' with three instances, three calls each fetch 1 and a fourth fetches 0, which ends
            ' the loop.
            Dim instances(0 To 1) As ISetupInstance

            Do
                enumSetupInstances.Next(1, instances, fetched)
                If fetched > 0 Then
                    ' An exception during enumeration leaves the loop, and the instances collected
                    ' so far are returned.
                    Dim vsInstance = GetVsInstance(instances(0), helper)
                    vsInstances.Add(vsInstance)
                End If
            Loop While fetched <> 0

        Catch
        End Try

        Return vsInstances
    End Function


    ''' <summary>
    ''' Creates the COM class first. Only a class-not-registered error falls back to the native
    ''' function, whose negative result is raised as a COMException; other COM errors propagate.
    ''' </summary>
    Friend Shared Function GetQuery() As ISetupConfiguration

        Try
            Return New SetupConfiguration()

        Catch ex As COMException When ex.HResult = REGDB_E_CLASSNOTREG
            Dim query As ISetupConfiguration = Nothing
            Dim result As Integer = GetSetupConfiguration(query, IntPtr.Zero)

            If result < 0 Then
                Throw New COMException("Failed to get query class", result)
            End If

            Return query
        End Try


    End Function

    ''' <summary>
    ''' Returns Nothing unless both the devenv path and the extensions folder are non-empty; rootDir
    ''' may be Nothing. A fresh GUID in "N" form is generated on every call, so the same
    ''' installation gets a different InstanceId on each scan.
    ''' </summary>
    Private Shared Function GetVsInstance(ByVal devenv As String, ByVal extensionsDir As String, ByVal rootDir As String, ByVal displayName As String, ByVal version As String) As VsSetupInstance

        If String.IsNullOrEmpty(devenv) OrElse String.IsNullOrEmpty(extensionsDir) Then
            Return Nothing
        End If

        Return New VsSetupInstance() With {
            .DevenvPath = devenv,
            .DisplayName = displayName,
            .ExtensionsFolder = extensionsDir,
            .InstallationPath = rootDir,
            .Version = version,
            .InstanceId = Guid.NewGuid().ToString("N")
        }

    End Function

    ''' <summary>
    ''' Never returns Nothing. An exception partway through returns the instance with only the
    ''' fields set before it.
    ''' </summary>
    Private Shared Function GetVsInstance(ByVal instance As ISetupInstance, ByVal helper As ISetupHelper) As VsSetupInstance

        Dim vsInstance = New VsSetupInstance()

        Try
            ' Get properties from setup configuration instance
            Dim instance2 = DirectCast(instance, ISetupInstance2)
            Dim state = instance2.GetState()

            vsInstance.InstanceId = instance2.GetInstanceId()
            vsInstance.Version = instance2.GetInstallationVersion()

            ' Paths are filled only for locally present instances, and a missing devenv.exe or
            ' Extensions folder is recorded as "".
            If (state And InstanceState.Local) = InstanceState.Local Then
                vsInstance.InstallationPath = instance2.GetInstallationPath()

                Dim devenvPath = ""
                devenvPath = instance2.ResolvePath("Common7\IDE\devenv.exe")
                If Not File.Exists(devenvPath) Then
                    devenvPath = ""
                End If
                vsInstance.DevenvPath = devenvPath

                Dim extensionsFolder = ""
                extensionsFolder = instance2.ResolvePath("Common7\IDE\Extensions\")
                If Not Directory.Exists(extensionsFolder) Then
                    extensionsFolder = ""
                End If
                vsInstance.ExtensionsFolder = extensionsFolder

            End If

            ' Workloads and Packages are filled only for registered instances. Both are sorted by
            ' id, and Workloads holds the subset of packages whose type is "Workload", compared
            ' case-insensitively.
            If (state And InstanceState.Registered) = InstanceState.Registered Then
                vsInstance.DisplayName = instance2.GetDisplayName(0)

                Dim packages = instance2.GetPackages()

                ' This query returns only those installed packages with a type of "Workload"
                Dim queryWorkloads = From package In packages
                    Where String.Equals(package.GetType(), "Workload", StringComparison.OrdinalIgnoreCase)
                    Order By package.GetId()

                vsInstance.Workloads = New List(Of VsSetupPackageInfo)
                For Each package In queryWorkloads
                    vsInstance.Workloads.Add(New VsSetupPackageInfo(package.GetId(), package.GetVersion()))
                Next

                ' This query returns all installed packages
                Dim querySoloPackages = From package In packages
                    Order By package.GetId()

                vsInstance.Packages = New List(Of VsSetupPackageInfo)
                For Each package In querySoloPackages
                    vsInstance.Packages.Add(New VsSetupPackageInfo(package.GetId(), package.GetVersion()))
                Next

            End If

        Catch ex As Exception

        End Try

        Return vsInstance

    End Function

    Private Shared Function GetInstalledVs2015Instance() As VsSetupInstance
        Return GetInstalledVsInstance("14.0", "Visual Studio 2015")
    End Function

    Private Shared Function GetInstalledVs2013Instance() As VsSetupInstance
        Return GetInstalledVsInstance("12.0", "Visual Studio 2013")
    End Function

    Private Shared Function GetInstalledVs2012Instance() As VsSetupInstance
        Return GetInstalledVsInstance("11.0", "Visual Studio 2012")
    End Function

    Private Shared Function GetInstalledVs2010Instance() As VsSetupInstance
        Return GetInstalledVsInstance("10.0", "Visual Studio 2010")
    End Function

    ''' <summary>
    ''' Example: dteVersion "14.0" reads EnvironmentPath and EnvironmentDirectory from
    ''' SOFTWARE\Microsoft\VisualStudio\14.0\Setup\VS and the value "14.0" under SxS\VS7. The
    ''' extensions folder is EnvironmentDirectory\Extensions, and only if it exists; otherwise it is
    ''' Nothing, which makes GetVsInstance return Nothing. The instance's Version is dteVersion
    ''' itself.
    ''' </summary>
    Public Shared Function GetInstalledVsInstance(ByVal dteVersion As String, ByVal displayName As String) As VsSetupInstance

        Dim subKey1 As String = String.Format("SOFTWARE\Microsoft\VisualStudio\{0}\Setup\VS", dteVersion)

        ' Get value of EnvironmentPath subkey in HKLM\SOFTWARE\Microsoft\VisualStudio\<version>\Setup\VS\EnvironmentPath
        Dim devenvPath = GetRegistryValueSafely(Microsoft.Win32.RegistryHive.LocalMachine, subKey1, "EnvironmentPath")
        If devenvPath Is Nothing Then
            Return Nothing
        End If

        ' Get extensions folder path in the environment folder
        Dim extensionsFolder = GetRegistryValueSafely(Microsoft.Win32.RegistryHive.LocalMachine, subKey1, "EnvironmentDirectory")
        If extensionsFolder IsNot Nothing Then
            extensionsFolder = Path.Combine(extensionsFolder, "Extensions")
            If Not Directory.Exists(extensionsFolder) Then
                extensionsFolder = Nothing
            End If
        End If

        ' Get value of VS7 subkey in HKLM\Software\Microsoft\VisualStudio\SxS\VS7
        Dim subKey7 As String = "Software\Microsoft\VisualStudio\SxS\VS7"
        Dim rootDir As String = GetRegistryValueSafely(Microsoft.Win32.RegistryHive.LocalMachine, subKey7, dteVersion)

        ' Return as part of an instance
        Return GetVsInstance(devenvPath, extensionsFolder, rootDir, displayName, dteVersion)
    End Function

    ''' <summary>
    ''' Returns Nothing when the value is missing from both views. A missing subkey makes OpenSubKey
    ''' return Nothing, and the call on it throws inside the Try, which counts as a missing value.
    ''' </summary>
    Public Shared Function GetRegistryValueSafely(ByVal registryHive As Microsoft.Win32.RegistryHive, ByVal subKey As String, ByVal valueName As String) As String
        Dim value As String = Nothing
        Try
            ' Try 64 bits registry
            Using root As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(registryHive, Microsoft.Win32.RegistryView.Registry64)
                Using key As Microsoft.Win32.RegistryKey = root.OpenSubKey(subKey, False)
                    value = CStr(key.GetValue(valueName, Nothing))
                End Using
            End Using

        Catch

        End Try

        ' The 32-bit view is read only when the 64-bit view yields nothing, so the 64-bit value
        ' wins when both exist.
        If value Is Nothing Then
            Try
                ' Try 32 bits registry
                Using root As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(registryHive, Microsoft.Win32.RegistryView.Registry32)
                    Using key As Microsoft.Win32.RegistryKey = root.OpenSubKey(subKey, False)
                        value = CStr(key.GetValue(valueName, Nothing))
                    End Using
                End Using

            Catch

            End Try
        End If

        Return value
    End Function


End Class
