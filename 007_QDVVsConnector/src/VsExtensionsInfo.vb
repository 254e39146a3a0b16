' Finds the installed QDV extension for one running Visual Studio instance and reports whether it
' is installed and enabled. The shared factory picks a concrete subclass by DTE version, and that
' subclass supplies the extension id, the folders, the pkgdef path, the registry root and the
' manifest parsing. A lookup first reads three folder settings from the pkgdef file and resolves
' their placeholders. It then searches each folder recursively for extension.vsixmanifest files
' and returns the first one whose id matches and whose folder is not listed under
' PendingDeletions. Errors are caught and turned into Nothing or False.
Imports Microsoft.Win32

Friend MustInherit Class VsExtensionsInfo

    ''' <summary>
    ''' Gives access to the instance's DTE and is also read by subclasses, for example to match the
    ''' running devenv path.
    ''' </summary>
    Protected ReadOnly devenv As DevenvInstance

    Protected ReadOnly Property Dte As EnvDTE.DTE
        Get
            Return devenv.Dte
        End Get
    End Property

    Protected Sub New(ByVal devenv As DevenvInstance)
        Me.devenv = devenv
    End Sub

    Public Shared Function GetExtensionsInfo(ByVal devenv As DevenvInstance) As VsExtensionsInfo
        ' The DTE version is compared as a version with 15.0; lower values get VsExtensionsInfo1,
        ' all others VsExtensionsInfo2, whose constructor repeats the same test.
        If Version.Parse(devenv.Dte.Version) < New Version(15, 0) Then
            Return New VsExtensionsInfo1(devenv)
        Else
            Return New VsExtensionsInfo2(devenv)
        End If
    End Function

    Public MustOverride Function GetVsixDataFromManifest(ByVal vsixmanifestPath As String) As VsExtensionData

    ''' <summary>
    ''' True exactly when GetInstalledQdvVsixData finds a matching, non-pending manifest.
    ''' </summary>
    Public Overridable Function IsQdvVsixInstalled() As Boolean
        Return (GetInstalledQdvVsixData() IsNot Nothing)
    End Function


    ''' <summary>
    ''' An exception here, including one from a subclass property such as RootFolder, is reported as
    ''' Nothing, the same result as "not installed".
    ''' </summary>
    Public Overridable Function GetInstalledQdvVsixData() As VsExtensionData
        Try
            Dim locations = RetrieveExtensionsLocations(DevenvPkgDefPath)
            Return GetInstalledExtensionData(QdvVsixId, locations)

        Catch ex As Exception
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Counts the extension as enabled when any value name under EnabledExtensions contains the id,
    ''' compared case-insensitively. A missing key, or any exception such as failing to load the
    ''' registry root, gives False.
    ''' </summary>
    Public Overridable Function IsQdvVsixEnabled() As Boolean
        Try
            Dim EnabledExtensionsPath = "ExtensionManager\EnabledExtensions"
            Using EnabledExtensionsKey = RootRegistryKey.OpenSubKey(EnabledExtensionsPath, False)
                If EnabledExtensionsKey IsNot Nothing Then
                    Dim names = EnabledExtensionsKey.GetValueNames
                    For Each name In names
                        If name.ToLower.Contains(QdvVsixId.ToLower) Then
                            Return True
                        End If
                    Next
                End If
            End Using
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function


    Protected MustOverride ReadOnly Property QdvVsixId As String

    Protected MustOverride ReadOnly Property RootFolder As String

    Protected MustOverride ReadOnly Property AppDataLocalFolder As String

    Protected MustOverride ReadOnly Property DevenvPkgDefPath As String

    Protected MustOverride ReadOnly Property RootRegistryKey As RegistryKey

    Public MustOverride ReadOnly Property QdvVsixFileName As String


    ''' <summary>
    ''' Locations are tried in list order, and the first one that yields a match wins.
    ''' </summary>
    Private Function GetInstalledExtensionData(ByVal vsixId As String, ByVal locations As List(Of String)) As VsExtensionData
        For Each location In locations
            Dim extensionData = GetInstalledExtensionData(vsixId, location)
            If extensionData IsNot Nothing Then
                Return extensionData
            End If
        Next
        Return Nothing
    End Function

    Private Function GetInstalledExtensionData(ByVal vsixId As String, ByVal location As String) As VsExtensionData
        Try
            ' An exception from a location, such as a missing or unreadable folder, ends the scan
            ' of that location and yields Nothing, so the caller moves on to the next location.
            Dim manifestPaths = IO.Directory.GetFiles(location, "extension.vsixmanifest", IO.SearchOption.AllDirectories)
            For Each vsixmanifestpath In manifestPaths
                Dim extensionData = GetVsixDataFromManifest(vsixmanifestpath)
                If extensionData IsNot Nothing Then
                    If extensionData.VsixId.ToLower = vsixId.ToLower Then
                        ' A matching copy whose folder is queued for deletion is skipped, and the
                        ' search continues with later manifests.
                        If Not IsExtensionInPendingDeletions(vsixId, IO.Path.GetDirectoryName(vsixmanifestpath)) Then
                            Return extensionData
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reports pending only when a value name contains the id and that value's text also contains
    ''' the install folder, both compared case-insensitively. This keeps one queued copy from hiding
    ''' another copy in a different folder.
    ''' </summary>
    Private Function IsExtensionInPendingDeletions(ByVal vsixId As String, ByVal vsixInstallFolder As String) As Boolean
        Try
            Dim PendingDeletionsPath = "ExtensionManager\PendingDeletions"
            Using PendingDeletionsKey = RootRegistryKey.OpenSubKey(PendingDeletionsPath, False)
                If PendingDeletionsKey IsNot Nothing Then
                    Dim names = PendingDeletionsKey.GetValueNames
                    For Each name In names
                        If name.ToLower.Contains(vsixId.ToLower) Then
                            Dim pendingDeletionValue = PendingDeletionsKey.GetValue(name).ToString()
                            If pendingDeletionValue.ToLower.Contains(vsixInstallFolder.ToLower) Then
                                Return True
                            End If
                        End If
                    Next
                End If
            End Using
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Extracts only extension.vsixmanifest from the package into a temporary file through qdvApi,
    ''' then parses it with the subclass's GetVsixDataFromManifest. Returns Nothing if extraction or
    ''' parsing fails.
    ''' </summary>
    Public Function GetVsixDataFromVsix(ByVal vsixPath As String, ByVal qdvApi As QDAPI.Common) As VsExtensionData
        Dim vsixData = New VsExtensionData()
        Dim tempFile As String = Nothing

        Try

            ' GetTempFileName creates an empty file on disk, so the Finally block deletes it
            ' whether or not extraction succeeds; errors during that deletion are ignored.
            tempFile = IO.Path.GetTempFileName
            qdvApi.ExpandFile(vsixPath, tempFile, "extension.vsixmanifest", "", False, "", "", False, Nothing)
            vsixData = GetVsixDataFromManifest(tempFile)

        Catch ex As Exception
            vsixData = Nothing

        Finally
            Try
                If tempFile IsNot Nothing Then
                    If IO.File.Exists(tempFile) Then IO.File.Delete(tempFile)
                End If
            Catch

            End Try

        End Try

        Return vsixData
    End Function

    ''' <summary>
    ''' Reads settings from the $Initialization$ section, looking the keys up with their double
    ''' quotes included. On an exception, the locations gathered before the failure are still
    ''' returned.
    ''' </summary>
    Private Function RetrieveExtensionsLocations(ByVal mainPkgDefPath As String) As List(Of String)
        Dim LocationsList As New List(Of String)
        Try

            Dim iniFile As IniFileReaderWriter = New IniFileReaderWriter(mainPkgDefPath)
            ' This setting is read and stored first because ResolvePathPlaceholders substitutes
            ' $ApplicationExtensionsFolder$ from this field when it resolves the later two
            ' settings.
            ApplicationExtensionsFolder = iniFile.GetSetting("$Initialization$", """ApplicationExtensionsFolder""")
            If ApplicationExtensionsFolder IsNot Nothing Then
                ApplicationExtensionsFolder = RemoveQuotes(ApplicationExtensionsFolder)
                ApplicationExtensionsFolder = ResolvePathPlaceholders(ApplicationExtensionsFolder)
                LocationsList.Add(ApplicationExtensionsFolder)
            End If

            UserExtensionsRootFolder = iniFile.GetSetting("$Initialization$", """UserExtensionsRootFolder""")
            If UserExtensionsRootFolder IsNot Nothing Then
                UserExtensionsRootFolder = RemoveQuotes(UserExtensionsRootFolder)
                UserExtensionsRootFolder = ResolvePathPlaceholders(UserExtensionsRootFolder)
                LocationsList.Add(UserExtensionsRootFolder)
            End If

            PkgDefSearchPath = iniFile.GetSetting("$Initialization$", """PkgDefSearchPath""")
            If PkgDefSearchPath IsNot Nothing Then
                PkgDefSearchPath = RemoveQuotes(PkgDefSearchPath)
                PkgDefSearchPath = ResolvePathPlaceholders(PkgDefSearchPath)
                ' Example: for "X;;Y;X", where X is already the application folder, only Y is
                ' added, because empty entries and entries already in the list (compared
                ' case-sensitively) are skipped.
                Dim PkgDefSearchPathLocations = PkgDefSearchPath.Split(CChar(";"))
                For Each PkgDefSearchPathLocation In PkgDefSearchPathLocations
                    If Not LocationsList.Contains(PkgDefSearchPathLocation) AndAlso Not String.IsNullOrEmpty(PkgDefSearchPathLocation) Then
                        LocationsList.Add(PkgDefSearchPathLocation)
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

        Return LocationsList
    End Function

    ''' <summary>
    ''' Removes at most one leading and one trailing double quote. A lone quote character becomes an
    ''' empty string, because after the first Substring nothing is left to trim.
    ''' </summary>
    Private Function RemoveQuotes(ByVal str As String) As String
        If str.StartsWith("""") Then
            str = str.Substring(1)
        End If
        If str.EndsWith("""") Then
            str = str.Substring(0, str.Length - 1)
        End If
        Return str
    End Function

    ''' <summary>
    ''' The replacements are literal and case-sensitive. $ApplicationExtensionsFolder$ stays
    ''' unresolved until that field has been set.
    ''' </summary>
    Private Function ResolvePathPlaceholders(ByVal str As String) As String
        If ApplicationExtensionsFolder IsNot Nothing Then
            str = str.Replace("$ApplicationExtensionsFolder$", ApplicationExtensionsFolder)
        End If
        str = str.Replace("$RootFolder$", RootFolder)
        str = str.Replace("$AppDataLocalFolder$", AppDataLocalFolder)
        Return str
    End Function

    ''' <summary>
    ''' These fields are written by RetrieveExtensionsLocations and keep their values between calls
    ''' on the same instance.
    ''' </summary>
    Dim ApplicationExtensionsFolder As String
    Dim UserExtensionsRootFolder As String
    Dim PkgDefSearchPath As String
End Class
