' Builds a toolbox block class from a custom block saved as a code snippet. It then checks that
' instances of that class, placed on a sheet connected to an emulated IP2 controller, each send
' their own BACnet analog values. BuildToolboxBlock runs the whole pipeline: encapsulate two
' analog values around an Add, export Add's second input as Add.Input2, save the snippet, generate
' VB source with SnippetLoader, compile it with dotnet build and load the type. The test creates
' that type twice, compiles, reads the controller's analog values over REST and removes one block
' to see its resources released.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports ToolboxModel = Braretix.Gpl.ToolboxBuilder.ClassLoader.Model

''' <summary>
''' A toolbox block holding IP2 analog values, its class written by the Toolbox Builder (024) from a snippet GFX saved of a
''' custom block (analog value → Add → analog value, the Add's second input exported), placed on an IP2 sheet of GFX (038)
''' connected to the IP2 controller stand-in (stubs/IP2Rest).
''' </summary>
Public Class ToolboxBlockOnIP2Tests

    <Fact>
    Public Sub TwoToolboxBlocksOfAnalogValuesBuildAndSendTheirOwnNamedObjectsAndADeletedOneReleasesThem()
        ' One folder holds the session's files; the other holds the snippet, generated source,
        ' project file and build output.
        Using files As New TempFolder(), toolbox As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files)
            Dim toolboxBlock = BuildToolboxBlock(session, toolbox.Path)
            Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
            ' Two blocks with two analog values each give the four objects named Analog Value 1 to
            ' 4 expected below.
            For Each value In {7.75, 4.5}
                ' The generated type is known only at run time, so it is created through Activator
                ' and cast to Block.
                Dim constant As New InternalConstantNumeric(value), block = CType(Activator.CreateInstance(toolboxBlock), Block)
                sheet.Shapes.Add(constant)
                sheet.Shapes.Add(block)
                ' Add.Input2 is the exported port name set in BuildToolboxBlock, through which the
                ' constant feeds the inner Add.
                Block.CreateLink(constant.OutputPorts(0), block.InputPorts("Add.Input2"))
            Next
            ' On failure the compiler's error messages become the assertion text.
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message)))

            Using client = session.Client()
                ' The controller answers with a JSON object holding one property per object, each
                ' carrying an object-name.
                Dim values = Newtonsoft.Json.Linq.JObject.Parse(client.DownloadString(session.Url & "/v2/services/bacnet/local/objects/analog-value"))
                ' Names are sorted so the controller's listing order does not matter; four
                ' distinct names show that neither block reused the other's objects.
                Assert.Equal({"Analog Value 1", "Analog Value 2", "Analog Value 3", "Analog Value 4"}, values.Properties().Select(Function(p) CStr(p.Value("object-name"))).OrderBy(Function(n) n))
            End Using
            ' Removing the toolbox block added last must release its two analog value resources.
            sheet.Shapes.Remove(sheet.Shapes.Last(Function(s) s.GetType() Is toolboxBlock))
            ' Only resources with at least one user are counted, so resources that still exist but
            ' were released do not count.
            Assert.Equal(2, session.App.ProjectManager.Project.ResourceManager.GetResources(Of IP2BacnetAnalogValueResource)(True).Where(Function(r) r.ResourceUsers.Count > 0).Count())
        End Using
    End Sub

    ''' <summary>
    ''' The custom block saved as a snippet (Save As Code Snippet...), its class written as Build › Build Toolbox writes it
    ''' (SnippetLoader, which the builder runs in an AppDomain of its own, and DrawingClassGenerator) and compiled against
    ''' the parts beside the tests.
    ''' </summary>
    Private Shared Function BuildToolboxBlock(session As EmulatorGfxSession, folder As String) As Type
        ' The custom block is built on the session's first sheet and removed once saved, so these
        ' three blocks do not stay on the sheet.
        Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
        Dim analogValue1 As New IP2BacnetAnalogValue(), add As New Add(), analogValue2 As New IP2BacnetAnalogValue()
        sheet.Shapes.Add(analogValue1)
        sheet.Shapes.Add(add)
        sheet.Shapes.Add(analogValue2)
        Block.CreateLink(analogValue1.OutputPorts("Output"), add.InputPorts("Input1"))
        Block.CreateLink(add.OutputPorts("Output"), analogValue2.InputPorts("Input"))
        ' Encapsulation goes through the UI controller of the active document, so the sheet is
        ' activated first.
        session.App.ProjectManager.ActivateDocument(sheet)
        Dim controller = CType(session.App.ProjectManager.ActiveDocument, Braretix.Gpl.UI.Documents.DrawingDocumentController)
        controller.SelectedObjects = New Object() {analogValue1, add, analogValue2}
        ' The three selected blocks become one CompositeBlock, which Single below finds.
        controller.EncapsulateSelectionInCustomBlock(False)
        Dim custom = sheet.Shapes.OfType(Of CompositeBlock)().Single()
        ' Exports Add's free second input under the name Add.Input2, the port the test links its
        ' constants to.
        custom.CreateExportedInput(CType(add.InputPorts("Input2"), IInputPort), "Add.Input2")
        Dim snippetFile = Path.Combine(folder, "AvAdd" & Braretix.Gpl.Info.Odm.OdmInfo.CodeSnippetSaveExtensions)
        ' The snippet is built from the custom block alone, together with the session's device
        ' platform.
        CodeLibraryStreamManager.Instance.SaveSnippet(CodeSnippetPlaceHolder.BuildFromObjects(New GraphicalObjectCollection() From {custom}, session.App.DevicePlatform), snippetFile)
        sheet.Shapes.Remove(custom)
        ' Writes the Tools.AvAdd class into AvAdd.vb; the namespace and class name here must match
        ' the name loaded at the end.
        Call New ToolboxModel.SnippetLoader().GenerateClass(snippetFile, Path.Combine(folder, "AvAdd.vb"), "AvAdd", "Tools", "AvAdd", True, "Nothing", Drawing.Color.Empty, BlockCategory.User, False, Nothing)
        ' An SDK-style project for net48 with Option Strict off, referencing System.Drawing and
        ' each matching DLL beside the test program, so the class compiles against the assemblies
        ' the tests run with.
        File.WriteAllText(Path.Combine(folder, "AvAdd.vbproj"), "<Project Sdk=""Microsoft.NET.Sdk""><PropertyGroup><TargetFramework>net48</TargetFramework><OptionStrict>Off</OptionStrict><RootNamespace /></PropertyGroup><ItemGroup><Reference Include=""System.Drawing"" />" &
            String.Concat(Directory.GetFiles(ProgramRun.Beside(""), "RALNEZO.*.dll").Select(Function(f) "<Reference Include=""" & f & """ />")) & "</ItemGroup></Project>")
        ' Standard output is read to the end before WaitForExit, so a full output pipe cannot
        ' stall the build; its text becomes the failure message.
        Using build = Process.Start(New ProcessStartInfo("dotnet", "build -o out") With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output = build.StandardOutput.ReadToEnd()
            build.WaitForExit()
            Assert.True(build.ExitCode = 0, output)
        End Using
        ' With True, GetType throws if Tools.AvAdd is missing instead of returning Nothing.
        Return Reflection.Assembly.LoadFrom(Path.Combine(folder, "out", "AvAdd.dll")).GetType("Tools.AvAdd", True)
    End Function

End Class
