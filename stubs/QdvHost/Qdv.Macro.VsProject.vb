' Stand-in for the host's Qdv.Macro.VsProject: a macro of an estimate as a Visual Studio solution (a
' VB project that the dotnet SDK builds against the host's API, with the macro's files listed as
' Compile items), and what the host reads back from such a project.
Imports System.Xml.Linq

Namespace Qdv.Macro

    Public Class VsProject

        ''' <summary>The name with every character other than a letter, a digit, "_", "-" or "." made "_".</summary>
        Public Shared Function NormalizeSolutionProjectNameOrPath(name As String) As String
            Return New String(name.Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse "_-.".Contains(c), c, "_"c)).ToArray())
        End Function

        ''' <summary>The Include of each Reference item, e.g. "System.Data" or "C:\Libs\Foo".</summary>
        Public Shared Function GetReferencesFromVsProject(projectFile As String) As IEnumerable(Of String)
            Return Items(projectFile, "Reference")
        End Function

        ''' <summary>The host's editor edits a macro made of one source file.</summary>
        Public Shared Function IsProjectEditableInQdv(projectFile As String) As Boolean
            Return Items(projectFile, "Compile").Count = 1
        End Function

        Friend Shared Function Items(projectFile As String, kind As String) As List(Of String)
            Return XDocument.Load(projectFile).Descendants().Where(Function(e) e.Name.LocalName = kind).Select(Function(e) CStr(e.Attribute("Include"))).ToList()
        End Function

        ''' <summary>Writes the macro's files, its project and a solution into folder and returns the
        ''' solution file; Nothing when the owner has no such macro. The stand-in has one macro API, so
        ''' apiVersion is not read.</summary>
        Public Shared Function CreateSolutionFromMacro(name As String, id As String, owner As QDVUserAPI.IMacroOwner, folder As String, apiVersion As Integer) As String
            Dim macro = CType(owner, QdvHost.EstimateDocument).FindMacro(name, id)
            If macro Is Nothing Then Return Nothing
            Dim projectName = NormalizeSolutionProjectNameOrPath(name)
            Dim projectFolder = Path.Combine(folder, projectName)
            For Each file In macro.Files
                Dim target = Path.Combine(projectFolder, file.Name)
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                IO.File.WriteAllText(target, file.Text)
            Next
            Dim project = <Project Sdk="Microsoft.NET.Sdk">
                              <PropertyGroup>
                                  <TargetFramework>net48</TargetFramework>
                                  <RootNamespace>QDV_Macro</RootNamespace>
                                  <MyType>WindowsForms</MyType>
                                  <EnableDefaultCompileItems>false</EnableDefaultCompileItems>
                              </PropertyGroup>
                              <ItemGroup>
                                  <PackageReference Include="Microsoft.NETFramework.ReferenceAssemblies" Version="1.0.3" PrivateAssets="all"/>
                                  <Reference Include="System.Windows.Forms"/>
                                  <Reference Include="QdvHost">
                                      <HintPath><%= GetType(VsProject).Assembly.Location %></HintPath>
                                      <Private>false</Private>
                                  </Reference>
                                  <%= macro.Files.Select(Function(f) <Compile Include=<%= f.Name %>/>) %>
                              </ItemGroup>
                          </Project>
            project.Save(Path.Combine(projectFolder, projectName & ".vbproj"))
            Dim guid = System.Guid.NewGuid().ToString("B").ToUpper()
            Dim solution = Path.Combine(folder, projectName & ".sln")
            IO.File.WriteAllText(solution, String.Join(vbCrLf,
                "Microsoft Visual Studio Solution File, Format Version 12.00",
                String.Format("Project(""{{F184B08F-C81C-45F6-A57F-5ABD9991F28F}}"") = ""{0}"", ""{0}\{0}.vbproj"", ""{1}""", projectName, guid),
                "EndProject",
                "Global",
                vbTab & "GlobalSection(SolutionConfigurationPlatforms) = preSolution",
                vbTab & vbTab & "Debug|Any CPU = Debug|Any CPU",
                vbTab & "EndGlobalSection",
                vbTab & "GlobalSection(ProjectConfigurationPlatforms) = postSolution",
                vbTab & vbTab & guid & ".Debug|Any CPU.ActiveCfg = Debug|Any CPU",
                vbTab & vbTab & guid & ".Debug|Any CPU.Build.0 = Debug|Any CPU",
                vbTab & "EndGlobalSection",
                "EndGlobal", ""))
            Return solution
        End Function
    End Class

End Namespace
