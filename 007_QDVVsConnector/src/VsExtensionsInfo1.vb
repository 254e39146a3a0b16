Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Visual Studio 2010 to 2015: the main pkgdef is devenv.pkgdef beside devenv.exe, the extension
''' manager keeps its settings in the ordinary registry under the IDE's RegistryRoot in
''' HKEY_CURRENT_USER, and manifests follow the 2010 vsx schema.
''' </summary>
Friend Class VsExtensionsInfo1
    Inherits VsExtensionsInfo

    Public Sub New(ByVal devenv As DevenvInstance)
        MyBase.New(devenv)
    End Sub

    Protected Overrides ReadOnly Property QdvVsixId As String
        Get
            Return "QDV_MacrosVsPackage.73ac19ad-7a25-4784-b0d1-68cae7256690"
        End Get
    End Property

    Public Overrides ReadOnly Property QdvVsixFileName As String
        Get
            Return "QdvMacros.VsPackage.2010-2015.vsix"
        End Get
    End Property

    ''' <summary>The installation folder, which holds Common7\IDE\devenv.exe.</summary>
    Protected Overrides ReadOnly Property RootFolder As String
        Get
            Return Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(devenv.DevenvPath)))
        End Get
    End Property

    ''' <summary>LocalApplicationData\Microsoft\VisualStudio\ and the last segment of RegistryRoot, e.g. 14.0.</summary>
    Protected Overrides ReadOnly Property AppDataLocalFolder As String
        Get
            Dim registryRoot As String = Dte.RegistryRoot
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Microsoft", "VisualStudio", registryRoot.Substring(registryRoot.LastIndexOf("\"c) + 1))
        End Get
    End Property

    Protected Overrides ReadOnly Property DevenvPkgDefPath As String
        Get
            Return Path.Combine(Path.GetDirectoryName(devenv.DevenvPath), "devenv.pkgdef")
        End Get
    End Property

    ''' <summary>Nothing when the IDE has no settings yet; the callers' Try blocks then answer False.</summary>
    Protected Overrides ReadOnly Property RootRegistryKey As RegistryKey
        Get
            If _RootRegistryKey Is Nothing Then
                _RootRegistryKey = Registry.CurrentUser.OpenSubKey(Dte.RegistryRoot, False)
            End If
            Return _RootRegistryKey
        End Get
    End Property
    Dim _RootRegistryKey As RegistryKey

    ''' <summary>
    ''' Reads Vsix/Identifier/@Id and its Version element. A missing node, or a manifest that does not
    ''' parse, returns Nothing.
    ''' </summary>
    Public Overrides Function GetVsixDataFromManifest(ByVal vsixmanifestPath As String) As VsExtensionData
        Try
            Dim doc As New XmlDocument()
            doc.Load(vsixmanifestPath)
            Dim manager As New XmlNamespaceManager(doc.NameTable)
            manager.AddNamespace("vsx", "http://schemas.microsoft.com/developer/vsx-schema/2010")
            Dim identifierNode As XmlNode = doc.SelectSingleNode("/vsx:Vsix/vsx:Identifier", manager)
            Return New VsExtensionData() With {
                .VsixId = identifierNode.Attributes.GetNamedItem("Id").Value,
                .Version = identifierNode.SelectSingleNode("vsx:Version", manager).InnerText
            }
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
