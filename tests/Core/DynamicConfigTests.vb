' Pre-compiles assemblies of dynamic configuration commands into one shared
' DynamicConfigCompilationOutput, then checks which device commands each assembly's output lists
' and which errors the shared output gathers.
Imports Braretix.Gpl.Model.Configuration.Common.Dynamic

''' <summary>Pre-compilation of dynamic configuration assemblies (device commands, links).</summary>
Public Class DynamicConfigTests

    <Fact>
    Public Sub LinkBringsTheTargetsDeviceCommandsIntoItsAssembly()
        Dim target As New WriteInputValueToFlashCommand()
        Dim source As New Assembly()
        source.Commands.Add(target)
        Dim linking As New Assembly()
        Dim link As New LinkCommand()
        ' The link's target belongs to another assembly, yet both outputs must list that same
        ' command.
        link.Command.Value = target
        linking.Commands.Add(link)

        Using output As New DynamicConfigCompilationOutput(Nothing)
            ' The link is pre-compiled first: it waits for its target.
            Dim linkingOutput As AssemblyCompilationOutput = linking.PreCompile(output)
            Dim sourceOutput As AssemblyCompilationOutput = source.PreCompile(output)

            Assert.Equal(New DynamicConfigCommand() {target}, sourceOutput.DeviceCommandsToCompile.ToArray())
            Assert.Equal(New DynamicConfigCommand() {target}, linkingOutput.DeviceCommandsToCompile.ToArray())
            Assert.Empty(output.Errors)
        End Using
    End Sub

    <Fact>
    Public Sub LinkWithoutTargetIsACriticalError()
        Dim linking As New Assembly()
        ' This LinkCommand's Command is never set, so it has no target.
        linking.Commands.Add(New LinkCommand())

        Using output As New DynamicConfigCompilationOutput(Nothing)
            Assert.Empty(linking.PreCompile(output).DeviceCommandsToCompile)
            ' The error is recorded in the shared output, while the assembly's own result lists no
            ' commands.
            Assert.True(output.HasCriticalErrors())
        End Using
    End Sub

End Class
