Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data

''' <summary>An IP build (032, 033) whose only error is Critical fails, so nothing is sent.</summary>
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

End Class
