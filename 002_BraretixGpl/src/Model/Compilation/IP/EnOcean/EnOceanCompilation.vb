Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration

Namespace Model.Compilation.IP.EnOcean
    ''' <summary>
    ''' Class enabling the compilation of EnOcean blocks.
    ''' </summary>
    Public Class EnOceanCompilation

        ''' <summary>
        ''' Register the various callback methods used to generate the code on devices supporting Stack compilation.
        ''' </summary>
        ''' <param name="platformExtension">The platform extension used to register the callback methods.</param>
        Public Sub RegisterMethods(platformExtension As StackBasedPlatformExtension)
            ' Keys the callback on EnOceanDevice, so every port of such a block is generated
            ' through GenerateEnOceanDevice.
            platformExtension.CompilationMethods.Add(GetType(EnOceanDevice), New BlockCompilationCallback(AddressOf GenerateEnOceanDevice))
        End Sub

        ''' <summary>
        ''' Generate the sequence of instructions reading a EnOcean point value.
        ''' </summary>
        ''' <param name="compiler">The compiler currently running.</param>
        ''' <param name="node">The compilation node referring to the block and its currently evaluated port.</param>
        ''' <param name="generationMode">The code generation mode currently running.</param>
        ''' <param name="port">The port to generate the read sequence for.</param>
        Private Sub GenerateEnOceanDevice(compiler As Compilation.StackBased.StackBasedCodeCompiler, node As Compilation.StackBased.CompilationNode, generationMode As Compilation.StackBased.InstructionGenerationMode, port As Shapes.Blocks.IPort)
            If IPCompilation.VerifyResourceIndex(compiler, node.Block) Then
                Dim portName As String = port.Name
                Dim resource As EnOceanDeviceResource = DirectCast(DirectCast(node.Block, EnOceanDevice).IndexProperty.Resource, EnOceanDeviceResource)

                ' Only the read prologue emits code; MVP operations and every other generation
                ' mode leave the output untouched.
                If generationMode = Compilation.StackBased.InstructionGenerationMode.MVPOperation Then
                    Return
                ElseIf generationMode = Compilation.StackBased.InstructionGenerationMode.ReadValue Then
                    ' The RSSI and Update suffixes are tested before the point lookup, so a point
                    ' whose name ends with either is read as that device value instead.
                    If port.Name.EndsWith("RSSI") Then
                        ' The device index sits in the upper 16 bits and the lower half stays
                        ' zero, e.g. index 3 pushes 196608 (0x30000).
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PUSH, String.Format("Push {0} to specify the index of the element to read.", resource.Index),
                                              New IPDataParameter(resource.Index << 16)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the port RSSI value.",
                                              New LiteralParameter(CInt(EnOceanMemoryElement.EnOceanDeviceRSSI), 2)))
                    ElseIf port.Name.EndsWith("Update") Then
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PUSH, String.Format("Push {0} to specify the index of the element to read.", resource.Index),
                                              New IPDataParameter(resource.Index << 16)))
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the port Update value.",
                                              New LiteralParameter(CInt(EnOceanMemoryElement.EnOceanDeviceValueUpdate), 2)))
                    Else
                        Dim point As EnOceanPoint = resource.Points.Value.FirstOrDefault(Function(p) p.Name.Value = portName)
                        ' The point id fills the lower 16 bits, so it must stay below 65536 to
                        ' leave the index intact: index 3 and point 5 give 196613 (0x30005).
                        Dim pointId As Integer = (CInt(resource.Index) << 16) Or CInt(point.Id.Value)
                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PUSH, String.Format("Push {0} to specify the device index and point id to read.", pointId),
                                              New IPDataParameter(pointId)))

                        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, String.Format("Read the value of EnOcean Point {0}", point.Name.Value),
                                              New LiteralParameter(CInt(EnOceanMemoryElement.EnOceanPointValue), 2)))
                    End If

                End If
            End If
        End Sub
    End Class
End Namespace
