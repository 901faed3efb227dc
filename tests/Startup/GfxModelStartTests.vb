' Checks what registering the model parts gives a device of no known model. A static constructor
' invokes the non-public RegisterModelParts on the runtime manager's instance once for the class.
' After that, a DynamicDevice is supported by the IP and IP2 platforms in that order, and a new
' IP2 project finds three migration handlers. Both IP platforms also compile a small sheet into
' more byte code than an empty project gives.
Imports System.Reflection
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Network.Data

''' <summary>What GFX's start (038) joins to the model: the IP and IP2 platforms (033, 034) and the project migrations (021).</summary>
Public Class GfxModelStartTests

    ''' <summary>
    ''' A shared constructor runs once before the class is first used, so the registration is not
    ''' repeated for each test.
    ''' </summary>
    Shared Sub New()
        GetType(GplApplicationRuntimeManager).GetMethod("RegisterModelParts", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(GplApplicationRuntimeManager.Instance, Nothing)
    End Sub

    <Fact>
    Public Sub AnIPControllerGetsTheIPPlatformsAndANewProjectRunsTheMigrations()
        Assert.Equal({GetType(IPPlatform), GetType(IP2Platform)}, PlatformManager.GetPlatformTypesSupportingDevice(New DynamicDevice()))

        ' A new project has no model version yet: taking its platform runs every registered migration, each made for the project.
        Dim project As New Project()
        project.SetDevicePlatform(New IP2Platform(New DynamicDevice(), Nothing))
        Assert.Equal(3, Project.GetProjectMigrationHandlers(project).Count)
    End Sub

    <Fact>
    Public Sub IPAndIP2ProjectsCompileTheirSheetsToByteCode()
        For Each platform As Platform In {New IPPlatform(New DynamicDevice(), Nothing), New IP2Platform(New DynamicDevice(), Nothing)}
            Dim project As New Project()
            project.SetDevicePlatform(platform)
            ' Compiling the project while it still has no sheet gives the baseline byte code
            ' length that the compiled blocks must exceed.
            Dim empty = platform.CreateCompiler()
            empty.CompileProject(project)
            Dim sheet As New DrawingDocument("Main")
            ' The chain is constant -2, then two Absolute blocks, then an outgoing tag named
            ' Result; each link feeds the next block's first input.
            Dim constant As New InternalConstantNumeric(-2), source As New Absolute(), target As New Absolute(), result As New OutgoingTag() With {.TagName = "Result"}
            For Each shape In New Block() {constant, source, target, result}
                sheet.Shapes.Add(shape)
            Next
            Block.CreateLink(constant.OutputPorts(0), source.InputPorts(0))
            Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), CType(target.InputPorts(0), IInputPort))
            Block.CreateLink(target.OutputPorts(0), result.InputPorts(0))
            project.Documents.Add(sheet)

            ' A fresh compiler keeps this output apart from the empty baseline, which stays in the
            ' first compiler's Output.
            Dim compiler = platform.CreateCompiler()
            compiler.CompileProject(project)

            ' Warnings are allowed; only messages of Error severity fail the test.
            Assert.DoesNotContain(compiler.Output.Errors, Function(e) e.Severity = Compilation.ErrorSeverity.Error)
            ' DirectCast expects both platforms to produce stack-based output; any other output
            ' type throws instead of comparing.
            Dim code = DirectCast(compiler.Output, Compilation.StackBased.StackBasedOutput).ByteCode
            Assert.True(code.Length > DirectCast(empty.Output, Compilation.StackBased.StackBasedOutput).ByteCode.Length, platform.GetType().Name & " compiled no code for the blocks")
        Next
    End Sub

End Class
