' Supplies the installation-specific values for Visual Studio 15.0 and later. It finds the install
' folder by matching the running devenv path against the setup-configuration instances. It builds
' the local app data folder from the last segment of the DTE registry root and opens the
' instance's private registry hive read-only. RootFolder, AppDataLocalFolder and RootRegistryKey
' are computed on first access and cached in fields. Manifests are parsed against the 2011 VSIX
' schema namespace.
Imports Microsoft.VisualStudio.Setup.Configuration
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Class VsExtensionsInfo2
    Inherits VsExtensionsInfo

    Protected Overrides ReadOnly Property QdvVsixId As String
        Get
            Return _QdvVsixId
        End Get
    End Property
    ''' <summary>
    ''' The base class compares this id case-insensitively with the Identity Id in each manifest and
    ''' with registry value names.
    ''' </summary>
    Dim _QdvVsixId As String = "QDV_MacrosVsPackage_2017plus.73ac19ad-7a25-4784-b0d1-68cae7256690"

    Protected Overrides ReadOnly Property RootFolder As String
        Get
            ' A failed lookup caches "", just as a lookup with no matching instance does, so
            ' neither is retried on later access.
            If _RootFolder Is Nothing Then
                Try
                    _RootFolder = GetVSInstallPath()
                Catch ex As Exception
                    _RootFolder = ""
                End Try
            End If
            Return _RootFolder
        End Get
    End Property
    Dim _RootFolder As String

    Protected Overrides ReadOnly Property AppDataLocalFolder As String
        Get
            If _AppDataLocalFolder Is Nothing Then

                ' Example: a RegistryRoot of "Software\X\15.0_ab12" yields the hive id "15.0_ab12"
                ' and the folder LocalApplicationData\Microsoft\VisualStudio\15.0_ab12. A root
                ' without a backslash is used whole.
                Dim REGISTRY_HIVE_ID = Dte.RegistryRoot
                Dim i = REGISTRY_HIVE_ID.LastIndexOf("\"c)
                If i >= 0 Then
                    REGISTRY_HIVE_ID = REGISTRY_HIVE_ID.Substring(i + 1)
                End If
                _AppDataLocalFolder = String.Format("Microsoft\VisualStudio\{0}", REGISTRY_HIVE_ID)
                _AppDataLocalFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _AppDataLocalFolder)

            End If
            Return _AppDataLocalFolder
        End Get
    End Property
    Dim _AppDataLocalFolder As String

    Protected Overrides ReadOnly Property DevenvPkgDefPath As String
        Get
            ' Built under RootFolder, so an empty RootFolder leaves this as a relative path.
            Return IO.Path.Combine(RootFolder, "Common7\IDE\master.pkgdef")
        End Get
    End Property

    Protected Overrides ReadOnly Property RootRegistryKey As RegistryKey
        Get
            ' Loads privateregistry.bin as an application hive, keeps the subkey named by
            ' RegistryRoot and disposes the hive's root key. If the load throws, nothing is
            ' cached; the exception reaches the base-class callers, which report False or Nothing,
            ' and the next access tries again.
            If _RootRegistryKey Is Nothing Then
                Dim privateRegFilePath As String = System.IO.Path.Combine(AppDataLocalFolder, "privateregistry.bin")
                Using hiveKey = RegistryNativeMethods.RegLoadAppKey(privateRegFilePath)
                    _RootRegistryKey = hiveKey.OpenSubKey(Dte.RegistryRoot, False)
                End Using

            End If
            Return _RootRegistryKey
        End Get
    End Property
    Dim _RootRegistryKey As RegistryKey

    Public Overrides ReadOnly Property QdvVsixFileName As String
        Get
            Return "QdvMacros.VsPackage.2017-2019.vsix"
        End Get
    End Property

    ''' <summary>
    ''' The factory already routes lower versions elsewhere; this check also stops direct
    ''' construction for a DTE below 15.0.
    ''' </summary>
    Public Sub New(ByVal devenv As DevenvInstance)
        MyBase.New(devenv)
        If Version.Parse(devenv.Dte.Version) < New Version(15, 0) Then
            Throw New ArgumentException("Cannot create instance for DTE with version less than 15.0.")
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file cannot be loaded, the Identity element is absent or its Id or
    ''' Version attribute is missing, because each of these raises an exception that is caught.
    ''' </summary>
    Public Overrides Function GetVsixDataFromManifest(ByVal vsixmanifestPath As String) As VsExtensionData
        Dim vsixData = New VsExtensionData()

        Try

            ' Load the VSIX Manifest from the extension
            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(vsixmanifestPath)

            ' Create XML namespace manager for the @doc Xml document
            Dim manager = New XmlNamespaceManager(doc.NameTable)
            ' The manifest's elements sit in this namespace, and XPath can match namespaced
            ' elements only through a bound prefix, so every step of the query uses vsx.
            manager.AddNamespace("vsx", "http://schemas.microsoft.com/developer/vsx-schema/2011")

            ' Retrieve XML nodes containing vsixId and vsix version
            Dim identityNode As XmlNode = doc.SelectSingleNode("/vsx:PackageManifest/vsx:Metadata/vsx:Identity", manager)

            ' Get extension data from the manifest File
            vsixData.VsixId = identityNode.Attributes.GetNamedItem("Id").Value
            vsixData.Version = identityNode.Attributes.GetNamedItem("Version").Value

        Catch ex As Exception
            vsixData = Nothing

        End Try

        Return vsixData
    End Function

    Private Function GetVSInstallPath() As String
        Dim instance As VsSetupInstance = GetVsSetupInstance()
        If instance IsNot Nothing Then
            Return instance.InstallationPath
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the first setup instance whose normalized devenv path equals the running one. An
    ''' exception from any instance, for example one with an empty DevenvPath, ends the whole search
    ''' with Nothing.
    ''' </summary>
    Private Function GetVsSetupInstance() As VsSetupInstance
        Try
            Dim vsInstances = VsSetupConfiguration.GetInstalledVsInstances()
            For Each instance In vsInstances
                If NormalizePath(instance.DevenvPath) = NormalizePath(devenv.DevenvPath) Then
                    Return instance
                End If
            Next
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Example: "c:\vs\Common7\IDE\devenv.exe\" becomes "C:\VS\COMMON7\IDE\DEVENV.EXE", which makes
    ''' the comparison ignore case and trailing separators.
    ''' </summary>
    Private Shared Function NormalizePath(ByVal path As String) As String
        Return IO.Path.GetFullPath(New Uri(path).LocalPath).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar).ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Wraps the advapi32 call that loads a registry hive file as an application key.
    ''' </summary>
    Friend NotInheritable Class RegistryNativeMethods
        Private Sub New()
        End Sub

        ' Support for retrieving RegistryKey handle from private hive file
        Private Const REG_PROCESS_APPKEY As Integer = &H1
        <System.Runtime.InteropServices.DllImport("advapi32.dll", SetLastError:=True)>
        Private Shared Function RegLoadAppKey(<System.Runtime.InteropServices.In> ByVal hiveFile As String, <System.Runtime.InteropServices.Out> ByRef hKey As Integer, <System.Runtime.InteropServices.In> ByVal samDesired As RegSAM, <System.Runtime.InteropServices.In> ByVal options As Integer, ByVal reserved As Integer) As Integer
        End Function

        ''' <summary>
        ''' Requests read access with no options. A non-zero return becomes a Win32Exception
        ''' carrying that code and the file name.
        ''' </summary>
        Private Shared Function RegLoadAppKeyInternal(ByVal hiveFile As String) As Integer
            Dim hKey As Integer
            Dim errorCode As Integer = RegLoadAppKey(hiveFile, hKey, RegSAM.KEY_READ, 0, 0)
            If errorCode <> 0 Then
                Throw New Win32Exception(errorCode, "Failed during RegLoadAppKey of file " & hiveFile)
            End If
            Return hKey
        End Function

        Public Shared Function RegLoadAppKey(ByVal hiveFile As String) As RegistryKey
            ' The SafeRegistryHandle is created as owning the handle, so disposing the returned
            ' RegistryKey closes it.
            Return RegistryKey.FromHandle(New Microsoft.Win32.SafeHandles.SafeRegistryHandle(New IntPtr(RegLoadAppKeyInternal(hiveFile)), True))
        End Function

        ' Support for setting 32-bit or 64-bit access rules on the HKLM part of the registry
        <Flags()>
        Enum RegSAM
            KEY_ALL_ACCESS = &HF003F
            ''' <summary>
            ''' The only access value this class passes to RegLoadAppKey.
            ''' </summary>
            KEY_READ = &H20019
            KEY_WOW64_32KEY = &H200
            KEY_QUERY_VALUE = &H1
            KEY_ENUMERATE_SUB_KEYS = &H8
        End Enum

    End Class

End Class
