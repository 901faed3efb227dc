' Generates a class library project in a fresh temporary folder from a Component, builds it with
' MSBuild and copies the built assembly to the component's target file. Start drives the run: it
' writes AssemblyInfo.vb, loads a project template whose new ItemGroup node every later step
' appends to, opens a toolbox XML writer and a resx document, then lets each container, as an
' IGenerator, add its files, project items, toolbox entries, resx entries and designer code. The
' toolbox writer stays open across that loop until SaveToolBox closes it. The Resources folder
' made by CreateToolBox must exist before the resx and designer files are saved. Build output is
' passed on through the BuildOutputReceived event.
Imports Braretix.Gpl.ToolboxBuilder.Model


Namespace Model

    Public Class Builder

        ''' <summary>
        ''' The component whose settings and containers drive every generated file, project entry
        ''' and output path.
        ''' </summary>
        Private m_Component As Component

        Friend Property Component As Component
            Get
                Return m_Component
            End Get
            Set(ByVal value As Component)
                m_Component = value
            End Set
        End Property

        ''' <summary>
        ''' Makes sure Utilities.DesignDirectory exists, creating any missing parent folders, so
        ''' later code can use it without checking.
        ''' </summary>
        Public Sub New(ByVal component As Component)
            m_Component = component
            If System.IO.Directory.Exists(Utilities.DesignDirectory) = False Then
                System.IO.Directory.CreateDirectory(Utilities.DesignDirectory)
            End If
        End Sub

        Friend Sub Start()
            ' A random name under the temp path gives each run its own folder. No folder is
            ' created here: CreateAssemblyInfo creates it implicitly, because
            ' Directory.CreateDirectory also makes missing parents, so it must run first.
            Dim rootDirectory As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetRandomFileName)

            CreateAssemblyInfo(rootDirectory)
            ' The returned node is the new ItemGroup, not the document. Every later project edit
            ' appends to it, and SaveProject reaches the whole file through its OwnerDocument.
            Dim projectInfo As System.Xml.XmlNode = UpdateProjectFile

            Dim toolBox As Xml.XmlWriter = CreateToolBox(rootDirectory, projectInfo)
            UpdateProjectInfoForResources(projectInfo)
            Dim resX As System.Xml.XmlNode = GetResX()
            Dim resourceFileContent As String = String.Empty

            ' Generators run between opening and closing the toolbox writer. Each one appends
            ' inside the open Groups element and must close whatever elements it starts. Their
            ' designer code is concatenated in container order.
            For Each generator As Model.IGenerator In Component.Containers
                generator.GenerateStructure(Me, rootDirectory)
                generator.WriteProjectInfo(projectInfo)
                generator.WriteToolBox(Component.ComponentNamespace, Component.TargetAssemblyName, toolBox)
                generator.UpdateResXFile(resX)
                resourceFileContent = resourceFileContent & generator.GetResourceDesigner
            Next
            ' Closes the toolbox document before MSBuild runs, so the embedded ToolBox.xml is
            ' complete on disk when the build reads it.
            SaveToolBox(toolBox)

            SaveResXFile(rootDirectory, resX)
            SaveResourceDesigner(rootDirectory, resourceFileContent)

            AddReferences(projectInfo)
            SaveProject(projectInfo, rootDirectory)
            Build(rootDirectory)
            ' The path is rootDirectory\bin\Release plus the target's file name, matching the
            ' Release configuration passed in Build. The build's exit code is never checked: a
            ' missing file here is the only sign of failure, and then the target is left
            ' untouched.
            Dim organizeFile As String = System.IO.Path.Combine(System.IO.Path.Combine(rootDirectory, "bin", "Release"), System.IO.Path.GetFileName(Component.TargetFile))
            If System.IO.File.Exists(organizeFile) Then
                System.IO.File.Copy(organizeFile, Component.TargetFile, True)
            End If

            ' Cleanup failures, such as a file still locked after the build, are swallowed so a
            ' finished copy is not reported as a failure.
            Try
                System.IO.Directory.Delete(rootDirectory, True)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Deletes any existing folder named after ProgramaticName under path, with all its
        ''' contents, then recreates it empty.
        ''' </summary>
        Private Function CreateRootDirectory(ByVal path As String) As String
            Dim SolutionFolder As String = System.IO.Path.Combine(path, Component.ProgramaticName)
            If System.IO.Directory.Exists(SolutionFolder) = True Then System.IO.Directory.Delete(SolutionFolder, True)
            System.IO.Directory.CreateDirectory(SolutionFolder)
            Return SolutionFolder
        End Function

        ''' <summary>
        ''' Only the /root element is returned. SaveResXFile saves its OwnerDocument, so generators
        ''' may edit anywhere through the node.
        ''' </summary>
        Private Function GetResX() As System.Xml.XmlNode
            Dim myVbFile As New Xml.XmlDocument
            Dim document As New Xml.XmlDocument
            document.LoadXml(My.Resources.ResourcesResX)
            Return document.SelectSingleNode("/root")
        End Function

        Private Sub SaveResourceDesigner(ByVal path As String, ByVal agregatedResourcesVbCode As String)
            Dim fileContent As String = My.Resources.ResourcesDesigner
            ' The designer template holds the placeholder line "'<Resource Holder>". All
            ' generators' code replaces it, and an empty string simply removes it.
            fileContent = fileContent.Replace("'<Resource Holder>", agregatedResourcesVbCode)
            ' The Resources folder was created by CreateToolBox. StreamWriter overwrites any
            ' existing file.
            Using stream As New System.IO.StreamWriter(System.IO.Path.Combine(path, "Resources", "Resources.Designer.vb"))
                stream.Write(fileContent)
                stream.Flush()
            End Using
        End Sub

        Private Sub SaveResXFile(ByVal path As String, ByVal node As System.Xml.XmlNode)
            System.IO.File.Create(System.IO.Path.Combine(path, "Resources", "Resources.resx")).Close()
            ' The whole owner document is written, including the XML declaration, not just the
            ' root node.
            node.OwnerDocument.Save(System.IO.Path.Combine(path, "Resources", "Resources.resx"))
        End Sub

        Private Sub UpdateProjectInfoForResources(ByVal itemGroup As System.Xml.XmlNode)
            ' Elements are created in the document element's namespace. Without it they would
            ' carry xmlns="" and MSBuild would not recognise them as items.
            Dim node As System.Xml.XmlElement = itemGroup.OwnerDocument.CreateElement("EmbeddedResource", itemGroup.OwnerDocument.DocumentElement.NamespaceURI)
            Dim attribute As System.Xml.XmlAttribute = itemGroup.OwnerDocument.CreateAttribute("Include")
            attribute.Value = ".\Resources\Resources.resx"
            node.Attributes.Append(attribute)
            itemGroup.AppendChild(node)
            node = itemGroup.OwnerDocument.CreateElement("Compile", itemGroup.OwnerDocument.DocumentElement.NamespaceURI)
            attribute = itemGroup.OwnerDocument.CreateAttribute("Include")
            attribute.Value = ".\Resources\Resources.Designer.vb"
            node.Attributes.Append(attribute)
            itemGroup.AppendChild(node)
        End Sub

        ''' <summary>
        ''' Also registers ToolBox.xml as an embedded resource and creates the Resources folder that
        ''' later saves rely on.
        ''' </summary>
        Private Function CreateToolBox(ByVal path As String, ByVal itemGroup As System.Xml.XmlNode) As System.Xml.XmlWriter
            Dim resoureDirectory As String = System.IO.Path.Combine(path, "Resources")
            System.IO.Directory.CreateDirectory(resoureDirectory)

            Dim node As System.Xml.XmlElement = itemGroup.OwnerDocument.CreateElement("EmbeddedResource", itemGroup.OwnerDocument.DocumentElement.NamespaceURI)
            Dim attribute As System.Xml.XmlAttribute = itemGroup.OwnerDocument.CreateAttribute("Include")
            attribute.Value = ".\Resources\ToolBox.xml"
            node.Attributes.Append(attribute)
            itemGroup.AppendChild(node)

            Dim outputSetting As New System.Xml.XmlWriterSettings
            With outputSetting
                .Indent = True
                .IndentChars = (vbTab)
            End With
            Dim writer As System.Xml.XmlWriter = System.Xml.XmlTextWriter.Create(System.IO.Path.Combine(resoureDirectory, "ToolBox.xml"), outputSetting)
            writer.WriteStartElement("Toolbox")
            ' A non-empty Title wins. For example, an empty Title with ProgramaticName "Lib" names
            ' the toolbox "Lib".
            Dim toolBoxName As String = Component.ProgramaticName
            If String.IsNullOrEmpty(Component.Title) = False Then
                toolBoxName = Component.Title
            End If
            writer.WriteAttributeString("name", Component.ExpandVariables(toolBoxName))
            writer.WriteAttributeString("description", Component.ExpandVariables(Component.Description))
            writer.WriteStartElement("Groups")

            ' The writer is returned open inside Toolbox/Groups. The caller owns it and must end
            ' it with SaveToolBox.
            Return writer
        End Function

        Private Sub SaveToolBox(ByVal toolBox As System.Xml.XmlWriter)
            ' Two end elements close Groups then Toolbox, matching the two starts in
            ' CreateToolBox.
            toolBox.WriteEndElement()
            toolBox.WriteEndElement()
            toolBox.Flush()
            toolBox.Close()
        End Sub

        Private Sub CreateAssemblyInfo(ByVal rootDirectory As String)
            ' Writes to rootDirectory\ProgramaticName\AssemblyInfo.vb, the same relative path
            ' UpdateProjectFile adds as a Compile item.
            Dim SolutionFolder As String = System.IO.Path.Combine(rootDirectory, Component.ProgramaticName)
            System.IO.Directory.CreateDirectory(SolutionFolder)

            Using writer As New System.IO.StreamWriter(System.IO.Path.Combine(SolutionFolder, "AssemblyInfo.vb"), True)


                writer.WriteLine("Imports System")
                writer.WriteLine("Imports System.Reflection")
                writer.WriteLine()
                writer.WriteLine("' General Information about an assembly is controlled through the following ")
                writer.WriteLine("' set of attributes. Change these attribute values to modify the information")
                writer.WriteLine("' associated with an assembly.")
                writer.WriteLine()
                writer.WriteLine("' Review the values of the assembly attributes")
                writer.WriteLine()
                ' Each value is placed inside a VB string literal, so FixQuote doubles its quotes.
                ' For example, a title of Say "Hi" becomes Say ""Hi"". Null values become empty
                ' literals.
                writer.WriteLine("<Assembly: AssemblyTitle(""" + FixQuote(Component.ExpandVariables(Component.Title)) + """)> ")
                writer.WriteLine("<Assembly: AssemblyDescription(""" + FixQuote(Component.ExpandVariables(Component.Description)) + """)> ")
                writer.WriteLine("<Assembly: AssemblyCompany(""" + FixQuote(Component.ExpandVariables(Component.Company)) + """)> ")
                writer.WriteLine("<Assembly: AssemblyProduct(""" + FixQuote(Component.ExpandVariables(Component.ProgramaticName)) + """)> ")
                writer.WriteLine("<Assembly: AssemblyCopyright(""" + FixQuote(Component.ExpandVariables(Component.Copyright)) + """)> ")
                writer.WriteLine("<Assembly: AssemblyTrademark(""" + FixQuote(Component.ExpandVariables(Component.TradeMark)) + """)> ")
                writer.WriteLine()
                writer.WriteLine("' Version information for an assembly consists of the following four values:")
                writer.WriteLine("'")
                writer.WriteLine("'      Major Version")
                writer.WriteLine("'      Minor Version")
                writer.WriteLine("'      Build Number")
                writer.WriteLine("'      Revision")
                writer.WriteLine("'")
                writer.WriteLine("' You can specify all the values or you can default the Build and Revision Numbers")
                writer.WriteLine("' by using the '*' as shown below:")
                writer.WriteLine("' <Assembly: AssemblyVersion(""1.0.*"")> ")
                writer.WriteLine()
                ' Version is inserted through a format argument without FixQuote, so it must
                ' already be a valid version string.
                writer.WriteLine("<Assembly: AssemblyVersion(""{0}"")> ", Component.Version)
                writer.WriteLine("<Assembly: AssemblyFileVersion(""{0}"")>", Component.Version)
                writer.Flush()
                writer.Close()
            End Using

        End Sub

        ''' <summary>
        ''' Returns String.Empty for null or empty input, so callers never concatenate Nothing.
        ''' </summary>
        Private Function FixQuote(ByVal text As String) As String
            If String.IsNullOrEmpty(text) = False Then
                Return text.Replace("""", """""")
            Else
                Return String.Empty
            End If
        End Function

        Private Sub SaveProject(ByVal itemGroup As System.Xml.XmlNode, ByVal rootDirectory As String)
            ' The file name ProgramaticName.vbproj must match the path Build passes to MSBuild.
            itemGroup.OwnerDocument.Save(System.IO.Path.Combine(rootDirectory, Component.ProgramaticName + ".vbproj"))
        End Sub

        Private Function UpdateProjectFile() As Xml.XmlNode
            Dim document As New Xml.XmlDocument
            document.LoadXml(My.Resources.VbProjFile)
            ' The template's root carries a default namespace, so XPath needs a prefix bound to
            ' it. Unprefixed names would match nothing. If AssemblyName is absent, node is Nothing
            ' and the next line throws.
            Dim namespaceMGR As New System.Xml.XmlNamespaceManager(document.NameTable)
            namespaceMGR.AddNamespace("ns0", document.DocumentElement.NamespaceURI)
            Dim node As System.Xml.XmlNode = document.SelectSingleNode("/ns0:Project/ns0:PropertyGroup/ns0:AssemblyName", namespaceMGR)
            node.InnerText = Component.TargetAssemblyName
            Dim item As Xml.XmlNode = document.CreateElement("ItemGroup", namespaceMGR.LookupNamespace("ns0"))
            Dim compile As Xml.XmlNode = document.CreateElement("Compile", namespaceMGR.LookupNamespace("ns0"))
            Dim attribute As Xml.XmlNode = document.CreateAttribute("Include")
            ' Path.Combine uses the platform separator, so the item path matches the folder
            ' CreateAssemblyInfo wrote.
            attribute.Value = System.IO.Path.Combine(Component.ProgramaticName, "AssemblyInfo.vb")
            compile.Attributes.Append(attribute)
            item.AppendChild(compile)
            document.DocumentElement.AppendChild(item)
            Return item
        End Function

        Private Sub AddReferences(ByVal itemGroup As System.Xml.XmlNode)
            Dim targetAssembly As String = Component.TargetFile.ToLower
            Dim references As New List(Of String)
            references.Add("RALNEZO.Gpl.Model.dll")
            references.Add("RALNEZO.Shared.v1.dll")
            references.Add("RALNEZO.Network.Data.dll")
            references.Add("RALNEZO.Network.Data.Bacnet.dll")
            ' The toolbox's image resources are read through it where they were built preserialized (the dotnet SDK's msbuild).
            references.Add("System.Resources.Extensions.dll")

            For Each vblib As Container In Component.Containers
                For Each item As Snippet In vblib.Snipets
                    For Each reference As String In item.References
                        ' List.Contains is case-sensitive, so names differing only in case are
                        ' both kept. A reference is skipped only when its lowercased text equals
                        ' the whole lowercased TargetFile.
                        If references.Contains(reference) = False And reference.ToLower <> targetAssembly Then
                            references.Add(reference)
                        End If
                    Next
                Next
            Next

            For Each item As String In references
                AddReference(itemGroup, item)
            Next


        End Sub

        Private Sub AddReference(ByVal itemGroup As System.Xml.XmlNode, ByVal fileName As String)
            Dim node As System.Xml.XmlElement = itemGroup.OwnerDocument.CreateElement("Reference", itemGroup.OwnerDocument.DocumentElement.NamespaceURI)
            Dim attribute As System.Xml.XmlNode = itemGroup.OwnerDocument.CreateAttribute("Include")
            ' References are resolved from the application's startup folder. If fileName is
            ' already absolute, Path.Combine returns it unchanged.
            attribute.Value = System.IO.Path.Combine(Application.StartupPath, fileName)
            node.Attributes.Append(attribute)
            itemGroup.AppendChild(node)
        End Sub

        Private Sub Build(ByVal path As String)
            Dim myProcess As New System.Diagnostics.Process
            AddHandler myProcess.OutputDataReceived, AddressOf OnBuildOutputReceived
            myProcess.StartInfo = New System.Diagnostics.ProcessStartInfo
            ' The file name ends with a space, so the existence check below trims it before
            ' testing.
            myProcess.StartInfo.FileName = System.IO.Path.Combine(System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory, "MSBuild.exe ")
            ' The arguments start with a space, so prefixing "msbuild" below yields msbuild
            ' "…\X.vbproj" /t:Rebuild…
            myProcess.StartInfo.Arguments = " """ & System.IO.Path.Combine(path, Me.Component.ProgramaticName & ".vbproj") & """ /t:Rebuild /p:Configuration=Release"
            ' Under Mono no MSBuild.exe stands beside the runtime: the dotnet SDK's msbuild builds the project against the .NET Framework reference assemblies.
            If Not System.IO.File.Exists(myProcess.StartInfo.FileName.Trim()) Then myProcess.StartInfo.FileName = "dotnet" : myProcess.StartInfo.Arguments = "msbuild" & myProcess.StartInfo.Arguments & " /p:GenerateResourceUsePreserializedResources=true /p:TargetFrameworkRootPath=""" & Utilities.ReferenceAssembliesDirectory & """"
            myProcess.StartInfo.RedirectStandardOutput = True
            myProcess.StartInfo.UseShellExecute = False
            myProcess.StartInfo.WindowStyle = Diagnostics.ProcessWindowStyle.Hidden
            myProcess.StartInfo.CreateNoWindow = True
            ' Output arrives line by line on a worker thread through OnBuildOutputReceived.
            ' WaitForExit blocks the caller until the build ends.
            myProcess.Start()
            myProcess.BeginOutputReadLine()
            myProcess.WaitForExit()
            Application.DoEvents()
            RemoveHandler myProcess.OutputDataReceived, AddressOf OnBuildOutputReceived
            myProcess.Dispose()
        End Sub

        ''' <summary>
        ''' Raised off the UI thread for each output line, and once with e.Data Nothing when the
        ''' stream closes. Handlers that touch controls must marshal back to the UI thread.
        ''' </summary>
        Friend Sub OnBuildOutputReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)
            RaiseEvent BuildOutputReceived(Me, e)
        End Sub

        ''' <summary>
        ''' Relays every MSBuild output line from Build, with this Builder as the sender.
        ''' </summary>
        Public Event BuildOutputReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)


    End Class

End Namespace
