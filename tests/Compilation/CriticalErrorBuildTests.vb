Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data

''' <summary>An IP build (032, 033) whose only error is Critical fails, so nothing is sent; a block without its object is reported as such.</summary>
Public Class CriticalErrorBuildTests

    <Fact>
    Public Sub AReferenceTargetWithoutANameFailsTheBuild()
        Dim platform As New IPPlatform(New DynamicDevice(), Nothing)
        Dim project As New Project()
        project.SetDevicePlatform(platform)
        Dim sheet As New DrawingDocument("Main")
        Dim target As New IncomingTag(), value As New IP.BacnetIPAnalogValue()
        sheet.Shapes.Add(target)
        sheet.Shapes.Add(value)
        Block.CreateLink(target.OutputPorts(0), value.InputPorts("Input"))
        project.Documents.Add(sheet)

        Dim compiler = platform.CreateCompiler()
        compiler.CompileProject(project)

        Assert.Equal(ErrorSeverity.Critical, Assert.Single(compiler.Output.Errors).Severity) ' "Tag empty."
        Assert.False(compiler.Output.CompilationSucceeded)
    End Sub

    <Theory>
    <InlineData(GetType(IP.BacnetIPLightOutput), "TriggerTrendLog")>
    <InlineData(GetType(IP.BacnetIPLightSunblindModuleInput), "TriggerTrendLog")>
    <InlineData(GetType(IP.BacnetIPSunblindOutput), "TriggerTranslationTrendLog")>
    Public Sub ABlockWithoutItsObjectButWithItsTrendLogTriggerLinkedReportsOnlyTheMissingObject(blockType As Type, triggerName As String)
        Dim platform As New IPPlatform(New DynamicDevice(), Nothing)
        Dim project As New Project()
        project.SetDevicePlatform(platform)
        Dim sheet As New DrawingDocument("Main")
        project.Documents.Add(sheet)
        Dim source As New InternalConstantNumeric(), block = DirectCast(Activator.CreateInstance(blockType), Block)
        sheet.Shapes.Add(source)
        sheet.Shapes.Add(block)
        ' An object with a trend log offers the trigger; its link stays when the object is released.
        Dim trigger = DirectCast(block.InputPorts(triggerName), InputPort)
        trigger.SetProgramOnly(False)
        Assert.True(Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), trigger))
        If block.InputPorts("Input") IsNot Nothing Then Block.CreateLink(CType(source.OutputPorts(0), IOutputPort), CType(block.InputPorts("Input"), IInputPort))
        DirectCast(block, ILimitedResource).IndexProperty.ReleaseResource()

        Dim compiler = platform.CreateCompiler()
        compiler.CompileProject(project)

        ' Only the missing object is reported: the compiler does not fail on the trigger.
        Dim missingObject = Assert.Single(compiler.Output.Errors)
        Assert.StartsWith("A valid ", missingObject.Message)
        Assert.Equal(ErrorSeverity.Error, missingObject.Severity)
    End Sub

End Class
