' Emits ShortStack instructions for two block kinds: a multi-sensor, whose ports are read or
' written through device push and pop instructions addressed by a packed resource index, and a
' dynamic assembly loader, whose first input triggers a dynamic-config load. Each generator casts
' the node's block to its own type, picks an instruction sequence from the generation mode and the
' port, and appends the instructions to the compiler's output in the order shown, so that order is
' the order they run on the stack. Read-mode ports matching no case, and loader reads, emit
' nothing.
Imports Braretix.Gpl.Model.Drawing.Primitives
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.Scheduler
Imports Braretix.Gpl.Model.Shapes.Blocks.SequenceOfOutputs
Imports Braretix.Gpl.Model.Shapes.Blocks.RampToValue
Imports Braretix.Gpl.Model.Compilation.StackBased

Imports Braretix.Gpl.Model.Shapes.Blocks.PidAdvanced
Imports Braretix.Gpl.Model.Shapes.Blocks.PidAdvanced.Macros

Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

#Region "Fields"

#End Region

        ''' <summary>
        ''' Generates the code for one multi-sensor port. In write mode one push of the index is
        ''' followed by PopDevice. In read mode each case ends with a device read, optionally
        ''' followed by bit extraction, or, for the number output, with a constant.
        ''' </summary>
        Private Sub GenerateMultiSensor(ByVal compiler As StackBasedCodeCompiler, ByVal node As StackBased.CompilationNode, ByVal generationMode As StackBased.InstructionGenerationMode, ByVal port As Shapes.Blocks.IPort)
            ' The DirectCast throws if the node's block is not a ShortStackMultiSensor.
            Dim multiSensor As ShortStackMultiSensor = DirectCast(node.Block, ShortStackMultiSensor)
            ' The sensor index goes in the upper 16 bits and a port number is ORed into the low
            ' bits below. Example: index 2 gives 2 << 16 = 131072, and port number 3 makes 131075.
            ' The low number must stay under 65536 or it overlaps the index. The value travels as
            ' a 4-byte data parameter that ShortStackInstruction writes as a Single, so it stays
            ' exact only below 2^24, that is for sensor indexes under 256.
            Dim resourceIndex As Integer = multiSensor.Index << 16

            If (generationMode = StackBased.InstructionGenerationMode.WriteValue) Then
                ' For writes the low bits are the port's position among the block's input ports,
                ' not an output number from the sensor.
                resourceIndex = resourceIndex Or port.Block.InputPorts.IndexOf(port)

                Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", resourceIndex, " to specify the index of the element to write."), New ShortStackDataParameter(resourceIndex)))

                ' The write path uses device literal 159; the read paths below use 158, 160, 162
                ' or 163 depending on the port group.
                Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, String.Concat("Write the ", port.Name, " value."), New LiteralParameter(159, 1)))
            Else
                ' Select Case True takes the first case whose condition holds, so the order of the
                ' cases decides which sequence a port gets.
                Select Case True
                    ' The trailing name test catches any other port whose name starts with
                    ' "Group", ignoring case, but excludes GroupUpdateOutput so that port reaches
                    ' its own case further down.
                    Case port Is multiSensor.SensorSpaceTempOutput, port Is multiSensor.SensorLuxLevelOutput, port Is multiSensor.SensorMotionOutput,
                         port Is multiSensor.RemoteSpaceTempOutput, port Is multiSensor.RemoteSetpointOutput, port Is multiSensor.RemoteOccupancyOutput, port Is multiSensor.RemoteFanSpeedOutput,
                         port Is multiSensor.LastGroupUpdatedOutput, port Is multiSensor.LastGroupCommandOutput, port IsNot multiSensor.GroupUpdateOutput AndAlso port.Name.StartsWith("Group", StringComparison.InvariantCultureIgnoreCase)
                        ' Plain value outputs: the low bits come from the sensor's output
                        ' numbering for this port.
                        resourceIndex = resourceIndex Or multiSensor.GetOutputNumberFromPort(port)

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", resourceIndex, " for the index of the resource and the input."), New ShortStackDataParameter(resourceIndex)))

                        ' Read with device literal 158, leaving the value on the stack.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, String.Concat("Read the ", port.Name, " value."), New LiteralParameter(158, 1)))
                    Case port Is multiSensor.SensorSpaceTempReliabilityOutput, port Is multiSensor.RemoteSpaceTempReliabilityOutput, port Is multiSensor.SensorLuxLevelReliabilityOutput

                        ' Reliability outputs use the same packed index as plain values.
                        resourceIndex = resourceIndex Or multiSensor.GetOutputNumberFromPort(port)


                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", resourceIndex, " to specify the index of the element to read."), New ShortStackDataParameter(resourceIndex)))

                        ' Only the device literal differs from the plain-value read: 162 instead
                        ' of 158.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(162, 1)))
                    ' Fault outputs read a flags word with literal 160 and isolate bit 1.
                    Case port Is multiSensor.SensorSpaceTempFaultOutput, port Is multiSensor.RemoteSpaceTempFaultOutput, port Is multiSensor.SensorLuxLevelFaultOutput
                        resourceIndex = resourceIndex Or multiSensor.GetOutputNumberFromPort(port)

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", resourceIndex, " to specify the index for the Fault output."), New ShortStackDataParameter(resourceIndex)))

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the MultiSensor", New LiteralParameter(160, 1)))
                        ' Shift right by one, then AND with 1. Example: flags 10 (binary 1010)
                        ' shift to 5, and 5 AND 1 gives 1; flags 8 shift to 4 and give 0.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", 1, " to specify the number of bits to shift."), New ShortStackDataParameter(1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault", New InstructionParameter() {}))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                    ' Out-of-service outputs read the same flags word as the fault case, with
                    ' literal 160, but isolate bit 3.
                    Case port Is multiSensor.SensorSpaceTempOutOfServiceOutput, port Is multiSensor.RemoteSpaceTempOutOfServiceOutput, port Is multiSensor.SensorLuxLevelOutOfServiceOutput
                        resourceIndex = resourceIndex Or multiSensor.GetOutputNumberFromPort(port)

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", resourceIndex, " to specify the index of the element to read."), New ShortStackDataParameter(resourceIndex)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the MultiSensor", New LiteralParameter(160, 1)))
                        ' Example: flags 10 shift right 3 to 1, and 1 AND 1 gives 1; flags 4 shift
                        ' to 0 and give 0.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", 3, " to specify the number of bits to shift."), New ShortStackDataParameter(3)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService", New InstructionParameter() {}))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))


                    ' Update outputs for setpoint, fan speed and occupancy read with device
                    ' literal 163.
                    Case port Is multiSensor.RemoteSetpointUpdateOutput, port Is multiSensor.RemoteFanSpeedUpdateOutput, port Is multiSensor.RemoteOccupancyUpdateOutput
                        resourceIndex = resourceIndex Or multiSensor.GetOutputNumberFromPort(port)

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", resourceIndex, " to specify the index of the element to read."), New ShortStackDataParameter(resourceIndex)))

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, String.Concat("Read the ", port.Name, " value."), New LiteralParameter(163, 1)))

                    Case port Is multiSensor.GroupUpdateOutput
                        ' GroupUpdateOutput borrows the output number of LastGroupUpdatedOutput
                        ' and reads it with 163, whereas LastGroupUpdatedOutput itself is read
                        ' with 158 in the first case, so the two ports give different reads of the
                        ' same index.
                        resourceIndex = resourceIndex Or multiSensor.GetOutputNumberFromPort(multiSensor.LastGroupUpdatedOutput)

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", resourceIndex, " to specify the index of the element to read."), New ShortStackDataParameter(resourceIndex)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the GroupUpdate value.", New LiteralParameter(163, 1)))

                    Case port Is multiSensor.NumberOutput
                        ' The number output reads no device: it pushes the sensor index plus one
                        ' as a constant, so index 0 yields 1, and ignores the packed resource
                        ' index.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, String.Concat("Push ", multiSensor.Index + 1, " to specify the index for the Number output."), New ShortStackDataParameter(multiSensor.Index + 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates code only when writing to the loader's first input port; every other port and
        ''' the read mode produce no instructions.
        ''' </summary>
        Private Sub GenerateDynamicAssemblyLoader(ByVal compiler As StackBasedCodeCompiler, ByVal node As StackBased.CompilationNode, ByVal generationMode As StackBased.InstructionGenerationMode, ByVal port As Shapes.Blocks.IPort)
            ' The DirectCast throws if the node's block is not a DynamicAssemblyLoader.
            Dim assemblyLoader As DynamicAssemblyLoader = DirectCast(node.Block, DynamicAssemblyLoader)

            Dim numberOfDynamicInputs As Integer

            If (generationMode = StackBased.InstructionGenerationMode.WriteValue) Then
                If (port Is assemblyLoader.InputPorts(0)) Then
                    ' The count of connected dynamic inputs becomes the one-byte literal of
                    ' LoadDynamicConfig, so it must fit in a byte.
                    numberOfDynamicInputs = assemblyLoader.GetNumberOfConnectedDynamicInputs()

                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.LoadDynamicConfig, "Loads the dynamic config, number specified at TOS", New LiteralParameter(numberOfDynamicInputs, 1)))

                    ' Only output 0 is checked; the Drop is emitted directly after the load, so no
                    ' other instruction runs with the unused result on the stack.
                    If (Not DirectCast(assemblyLoader.OutputPorts(0), OutputPort).IsConnectedPhysically()) Then
                        'Pops to drop the pushed value, if not used. This avoids blowing up the stack 

                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Drop, New LiteralParameter(0, 1)))
                    End If
                End If
            End If
        End Sub
    End Class

End Namespace
