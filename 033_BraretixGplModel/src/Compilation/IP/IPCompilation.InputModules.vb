' Emits stack-based IP instructions for two kinds of block: light-and-sunblind module inputs and
' light outputs. Each method first reports a missing resource, at most once per block, using a
' Boolean compilation state on m_Compiler. It then branches on generationMode. In WriteValue mode,
' the element index is pushed and a PopDevice stores into a numbered device element chosen by the
' port. In any other mode, the index is pushed and a PushDevice reads an element; status and DALI
' flag bits are then isolated by a shift followed by a mask with 1. All instructions go to
' m_Compiler.Output; the compiler argument is only passed on to
' GenerateTriggerTrendLogInstructions.
Imports System.CodeDom

Imports Braretix.Gpl.Model.Compilation.Bacnet
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Property
Imports Braretix.Gpl.Model.Property.TypeEditor
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Configuration

Namespace Compilation.IP
    Partial Public Class IPCompilation

#Region "Private fields"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Generates the input values of the light and sunblind module.
        ''' </summary>
        ''' <param name="compiler">The compiler to which the instructions must be added.</param>
        ''' <param name="node">The node to compile.</param>
        ''' <param name="generationMode">The way the instructions have to be generated.</param>
        ''' <param name="port">The output port of the node that has to be read, null if none.</param>
        Protected Overridable Sub GenerateLightSunblindInput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' The assignment converts node.Block to the light-and-sunblind input type, so this
            ' method assumes the node's block is of that type. The block supplies both the element
            ' index and the port objects that the Select Case below matches against.
            Dim lightInputBlock As BacnetIPLightSunblindModuleInput = node.Block
            ' Cached once because the read branch pushes it several times. The write branch reads
            ' lightInputBlock.Index directly, which yields the same value.
            Dim inputIndex As Integer = lightInputBlock.Index

            ' The error is raised only when no resource is selected and the block's compilation
            ' state is still False. The flag is set True before the error is added, so later calls
            ' for other ports of the same block do not report the error again. Instructions are
            ' still generated with the index after the error; only the trend-log case skips its
            ' output.
            If lightInputBlock.IndexProperty.Resource Is Nothing AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(lightInputBlock) Then
                m_Compiler.SetCompilationState(Of Boolean)(lightInputBlock, True)
                m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "A valid light and sunblind input must be selected.", ErrorSeverity.Error)

            End If

            ' In write mode, each case pushes the element index and then emits PopDevice with a
            ' literal element number. No value is pushed here, so the value written is whatever
            ' the stack already holds beneath the index when these instructions run.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Select Case True runs the first Case whose expression is True. Each Case
                ' compares with Is, meaning reference identity, so port must be the exact port
                ' object owned by this block. A port not listed here matches nothing, and nothing
                ' is emitted for it.
                Select Case True

                    ' Trend-log triggering is delegated entirely to
                    ' GenerateTriggerTrendLogInstructions. The call passes the trend-log resource
                    ' derived from the block's selected object resource.
                    Case port Is lightInputBlock.TriggerTrendLogInput
                        Dim objectResource As BacnetIPObjectResource = lightInputBlock.IndexProperty.Resource

                        ' When no object resource is selected, no instructions are emitted for
                        ' this port. The missing-resource error was already reported above.
                        If objectResource IsNot Nothing Then GenerateTriggerTrendLogInstructions(compiler, node, port, objectResource.GetTrendLogResource())
                    ' Broadcast trigger write: the index push is followed by PopDevice into
                    ' literal element 195.
                    Case port Is lightInputBlock.TriggerBroadcastInput
                        ' Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & lightInputBlock.Index & " to specify the index of the element to write.",
                                                                               New IPDataParameter(lightInputBlock.Index)))

                        ' Write the light module input value broadcast trigger
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                                                               "Writes the LightAndSunblind module input value broadcast trigger",
                                                                               New LiteralParameter(195, 2)))
                    ' Alarm inhibit write follows the same index-then-PopDevice pattern, here into
                    ' literal element 208.
                    Case port Is lightInputBlock.AlarmInhibitInput

                        ' Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & lightInputBlock.Index & " to specify the index of the element to write.",
                                                                               New IPDataParameter(lightInputBlock.Index)))

                        ' Write the light module input alarm inhibit
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                                                               "Writes the LightAndSunblind module input alarm inhibit",
                                                                               New LiteralParameter(208, 2)))

                End Select
            Else
                ' Any mode other than WriteValue is treated as a read. Each case leaves the port's
                ' value on the stack for the instructions that consume it.
                Select Case True

                    ' Plain value read: push the index, then PushDevice from literal element 165.
                    Case port Is lightInputBlock.OutputOutput
                        ' Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to read.",
                                                                               New IPDataParameter(inputIndex)))

                        'Get the input value
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                               "Read the LightAndSunblind module input",
                                                                               New LiteralParameter(165, 2)))

                    ' Unlike the other outputs, Number does not touch the device. It pushes the
                    ' constant Index + 1, so a block with Index 0 yields 1 and Index 4 yields 5.
                    Case port Is lightInputBlock.NumberOutput
                        ' This is a single PushData, so the value is fixed at compile time rather
                        ' than read when the program runs.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & (inputIndex + 1) & " to specify the index for the Number output.",
                                                                       New IPDataParameter(inputIndex + 1)))
                    ' Reads the status flags from element 166 and reduces them to a single bit.
                    ' The shift count is pushed on top of the flags, then BitShiftRight and
                    ' BitwiseAnd with 1 leave bit 1. Example: flags 10 (binary 1010) shifted right
                    ' by 1 give 5 (101), and 5 And 1 gives 1.
                    Case port Is lightInputBlock.FaultOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to read.",
                                                                               New IPDataParameter(inputIndex)))

                        'Get the status flags
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                               "Read the StatusFlags of the LightAndSunblind module input",
                                                                               New LiteralParameter(166, 2)))


                        'Fault 

                        'Shifts the flags to 1 bit right to read the Fault.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & 1 & " to specify the number of bits to shift.",
                                                                               New IPDataParameter(1)))

                        ' BitShiftRight takes the count pushed just before it and the flags
                        ' beneath it. The pushes must stay in this order, flags first and count
                        ' second.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight,
                                                                               "Shift the flags to read the Fault"))

                        'Mask to the last bit.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push 1 to mask the bit.",
                                                                               New IPDataParameter(1)))

                        ' Masking with 1 drops every higher bit, so the port always yields 0 or 1
                        ' whatever the rest of the flags hold.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd,
                                                                               "Mask the bit."))

                    ' Same flag extraction as Fault, but with a shift of 3, so bit 3 of element
                    ' 166 is isolated. Example: flags 10 (1010) shifted right by 3 give 1, giving
                    ' 1; flags 6 (0110) shifted right by 3 give 0, giving 0.
                    Case port Is lightInputBlock.OutOfServiceOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to read.",
                                                                               New IPDataParameter(inputIndex)))

                        'Get the status flags
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                               "Read the StatusFlags of the LightAndSunblind module input",
                                                                               New LiteralParameter(166, 2)))


                        'Out Of Service

                        'Shifts the flags to 3 bit right to read the OutOfService.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & 3 & " to specify the number of bits to shift.",
                                                                               New IPDataParameter(3)))

                        ' Shifts by the 3 pushed just above, moving bit 3 into bit 0.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight,
                                                                               "Shift the flags to read the OutOfService"))

                        'Mask to the last bit.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push 1 to mask the bit.",
                                                                               New IPDataParameter(1)))

                        ' Keeps only bit 0 after the shift, so the result is 0 or 1.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd,
                                                                               "Mask the bit."))
                    ' Reliability is read as a whole value from literal element 168, with no
                    ' shifting or masking.
                    Case port Is lightInputBlock.ReliabilityOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to read.",
                                                                               New IPDataParameter(inputIndex)))

                        'Get the reliability
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                               "Read the Reliability of the LightAndSunblind module input",
                                                                               New LiteralParameter(168, 2)))

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Generates the instructions for a light output.
        ''' </summary>
        ''' <param name="compiler">The compiler to which the instructions must be added.</param>
        ''' <param name="node">The node to compile.</param>
        ''' <param name="generationMode">The way the instructions have to be generated.</param>
        ''' <param name="port">The output port of the node that has to be read, null if none.</param>
        Protected Overridable Sub GenerateLightOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' Converts node.Block to the light output type, so this method assumes the node's
            ' block is of that type. The same Is-identity matching against the block's own port
            ' objects applies as in the input method.
            Dim lightOutputBlock As BacnetIPLightOutput = node.Block
            ' Despite the name, this is the light output's own index. It is pushed before every
            ' device access in both branches.
            Dim inputIndex As Integer = lightOutputBlock.Index

            ' Same once-per-block error guard as for the module input. The Boolean compilation
            ' state is set before the error is added, so each light output block reports a missing
            ' selection only once. Generation then continues regardless.
            If lightOutputBlock.IndexProperty.Resource Is Nothing AndAlso Not m_Compiler.GetCompilationState(Of Boolean)(lightOutputBlock) Then
                m_Compiler.SetCompilationState(Of Boolean)(lightOutputBlock, True)
                m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "A valid light output must be selected.", ErrorSeverity.Error)

            End If

            ' Write mode: each case pushes the index and then pops into a device element. The
            ' value being written must already be on the stack below the index.
            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Cases are tested top to bottom by reference identity of port. A port not matched
                ' here emits no instructions.
                Select Case True

                    ' The Function, DimmingDisabled and Trigger writes use BacnetInstruction with
                    ' BacnetInstructionCode.PopDevice. The other writes use IPInstruction, and
                    ' both kinds are added to the same m_Compiler.Output. The Function write
                    ' targets literal element 135.
                    Case port Is lightOutputBlock.FunctionInput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to write.",
                                                                               New IPDataParameter(inputIndex)))

                        ' Write the light output Function
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice,
                                                                           "Write the Function value.",
                                                                           New LiteralParameter(135, 2)))
                    ' Input writes to literal element 131, the same element that the OutputOutput
                    ' case reads. A value written through this port is therefore the one read back
                    ' through Output.
                    Case port Is lightOutputBlock.InputInput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & inputIndex & " to specify the index of the element to write.",
                                                                       New IPDataParameter(inputIndex)))

                        ' Write the light output Input
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                                                       "Write the Input value.",
                                                                       New LiteralParameter(131, 2)))
                    ' Writes literal element 134 via a BacnetInstruction PopDevice.
                    Case port Is lightOutputBlock.DimmingDisabledInput
                        ' Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & inputIndex & " to specify the index of the element to write.",
                                                                       New IPDataParameter(inputIndex)))

                        ' Write the light output DimmingEnabled
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice,
                                                                       "Write the DimmingEnabled value.",
                                                                       New LiteralParameter(134, 2)))
                    ' Trigger write into literal element 140 via a BacnetInstruction PopDevice.
                    Case port Is lightOutputBlock.TriggerInput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & inputIndex & " to specify the index of the element to write.",
                                                                       New IPDataParameter(inputIndex)))

                        ' Write the light output Trigger
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice,
                                                                       "Write the Trigger value.",
                                                                       New LiteralParameter(140, 2)))

                    ' Trend-log triggering is handed to GenerateTriggerTrendLogInstructions, along
                    ' with the trend-log resource of the selected object.
                    Case port Is lightOutputBlock.TriggerTrendLogInput

                        ' Read from the index property rather than cached. When it is Nothing, the
                        ' next line emits nothing for this port.
                        Dim objectResource As BacnetIPObjectResource = lightOutputBlock.IndexProperty.Resource

                        ' With no selected resource, this port produces no code; the error was
                        ' reported by the guard above.
                        If objectResource IsNot Nothing Then GenerateTriggerTrendLogInstructions(compiler, node, port, objectResource.GetTrendLogResource())
                    ' Broadcast trigger write into literal element 193; the module input uses 195
                    ' for its equivalent.
                    Case port Is lightOutputBlock.TriggerBroadcastInput
                        ' Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to write.",
                                                                               New IPDataParameter(inputIndex)))

                        ' Write the light output broadcast trigger
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                                                       "Writes the value broadcast trigger",
                                                                       New LiteralParameter(193, 2)))

                    ' Alarm inhibit write into literal element 209; the module input uses 208 for
                    ' its equivalent.
                    Case port Is lightOutputBlock.AlarmInhibitInput

                        ' Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & inputIndex & " to specify the index of the element to write.",
                                                                       New IPDataParameter(inputIndex)))

                        ' Write the light output alarm inhibit
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                                                       "Writes the light output alarm inhibit",
                                                                       New LiteralParameter(209, 2)))

                    ' Unlike the other writes, the target element here is not a fixed literal. It
                    ' is resolved by GetMemoryElement for IPMemoryElement.LightOutputRGBWColor
                    ' when this code is generated.
                    Case port Is lightOutputBlock.ColorInput

                        ' The index is pushed first so that PopDevice addresses this output's
                        ' color element.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                              "Push " & inputIndex & " to specify the index of the element to write.",
                                                              New IPDataParameter(inputIndex)))

                        ' The element number returned by GetMemoryElement is wrapped in a
                        ' LiteralParameter, so it is fixed into the instruction in the same way as
                        ' the numeric literals elsewhere.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice,
                                                              "Writes the RGBW color value",
                                                              New LiteralParameter(GetMemoryElement(IPMemoryElement.LightOutputRGBWColor), 2)))

                End Select
            Else
                ' Read mode: each case leaves one value on the stack for the port being read. Most
                ' cases read a device element; Number pushes only a constant.
                Select Case True

                    ' Reads literal element 131, the same element that InputInput writes.
                    Case port Is lightOutputBlock.OutputOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & inputIndex & " to specify the index of the element to read.",
                                                                       New IPDataParameter(inputIndex)))

                        ' Read the light output Output
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice,
                                                                               "Read the Output value.",
                                                                               New LiteralParameter(131, 2)))
                    ' Feedback is read from literal element 132 via a BacnetInstruction
                    ' PushDevice.
                    Case port Is lightOutputBlock.FeedbackOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                       "Push " & inputIndex & " to specify the index of the element to read.",
                                                                       New IPDataParameter(inputIndex)))

                        ' Read the light output Feedback
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice,
                                                                               "Read the Feedback value.",
                                                                               New LiteralParameter(132, 2)))
                    ' Runtime is read from literal element 133.
                    Case port Is lightOutputBlock.RuntimeOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to read.",
                                                                               New IPDataParameter(inputIndex)))

                        ' Read the light output Runtime
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice,
                                                                               "Read the Runtime value.",
                                                                               New LiteralParameter(133, 2)))
                    ' Priority is read from literal element 139.
                    Case port Is lightOutputBlock.PriorityOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to read.",
                                                                               New IPDataParameter(inputIndex)))

                        ' Read the light output Priority
                        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice,
                                                                               "Read the Priority value.",
                                                                               New LiteralParameter(139, 2)))
                    ' Reliability is read whole from literal element 137. This case uses
                    ' IPInstruction for both steps, unlike the BacnetInstruction reads just above.
                    Case port Is lightOutputBlock.ReliabilityOutput
                        ' The index push tells the following PushDevice which light output to
                        ' read.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                      "Push " & inputIndex & " to specify the index of the element to read.",
                                                                      New IPDataParameter(inputIndex)))


                        ' No masking follows, so the full reliability value is returned.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                               "Read the Reliability value.",
                                                                               New LiteralParameter(137, 2)))
                    ' As with the module input, Number pushes the constant inputIndex + 1 and
                    ' reads nothing from the device. For example, index 2 yields 3.
                    Case port Is lightOutputBlock.NumberOutput
                        ' The value is fixed at compile time by this single PushData.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                               "Push " & (inputIndex + 1) & " to specify the index for the Number output.",
                                               New IPDataParameter(inputIndex + 1)))
                    ' Reads the light output status flags from literal element 136, then isolates
                    ' bit 3 by shifting right 3 and masking with 1. Example: flags 12 (1100)
                    ' shifted right by 3 give 1, and 1 And 1 gives 1.
                    Case port Is lightOutputBlock.OutOfServiceOutput
                        'Specifies the index of the variable
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & inputIndex & " to specify the index of the element to read.",
                                                                               New IPDataParameter(inputIndex)))

                        'Get the status flags
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                               "Read the StatusFlags of the Light Output",
                                                                               New LiteralParameter(136, 2)))


                        'Out Of Service

                        'Shifts the flags to 3 bit right to read the OutOfService.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & 3 & " to specify the number of bits to shift.",
                                                                               New IPDataParameter(3)))

                        ' Consumes the shift count of 3 and the flags beneath it.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight,
                                                                               "Shift the flags to read the OutOfService"))

                        'Mask to the last bit.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push 1 to mask the bit.",
                                                                               New IPDataParameter(1)))

                        ' Reduces the shifted flags to 0 or 1.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd,
                                                                               "Mask the bit."))
                    ' Uses the same status-flag element 136 as OutOfService but isolates bit 1.
                    ' Example: flags 12 (1100) shifted right by 1 give 6 (110), and 6 And 1 gives
                    ' 0.
                    Case port Is lightOutputBlock.FaultOutput
                        ' Pushes the index so the following PushDevice reads this output's status
                        ' flags.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                               "Push " & inputIndex & " to specify the index for the Fault output.",
                                               New IPDataParameter(inputIndex)))

                        'Get the status flags
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                                               "Read the light output",
                                                                               New LiteralParameter(136, 2)))


                        'Fault 

                        'Shifts the flags to 1 bit right to read the Fault.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push " & 1 & " to specify the number of bits to shift.",
                                                                               New IPDataParameter(1)))

                        ' Shifts by the 1 pushed above, moving bit 1 into bit 0.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight,
                                                                               "Shift the flags to read the Fault"))

                        'Mask to the last bit.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                                               "Push 1 to mask the bit.",
                                                                               New IPDataParameter(1)))

                        ' Keeps only bit 0, giving 0 or 1.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd,
                                                                               "Mask the bit."))
                    ' Same shift-by-1 and mask-by-1 extraction as Fault, but applied to a
                    ' different flag word. That word's element comes from GetMemoryElement for
                    ' LightOutputDaliFlag rather than from status-flag element 136.
                    Case port Is lightOutputBlock.DaliFaultOutput
                        ' The index push selects which light output's DALI flags are read.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                              "Push " & inputIndex & " to specify the index for the DALI Fault output.",
                              New IPDataParameter(inputIndex)))

                        'Get the DALI flags
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                              "Read the light output",
                                                              New LiteralParameter(GetMemoryElement(IPMemoryElement.LightOutputDaliFlag), 2)))

                        ' Shift count 1: together with the mask below, this isolates bit 1 of the
                        ' DALI flags.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                           "Push " & 1 & " to specify the number of bits to shift.",
                                                           New IPDataParameter(1)))

                        ' Consumes the count and the DALI flags, leaving the flags shifted right
                        ' by one.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight,
                                                           "Shift the flags to read the DALI Fault"))

                        'Mask to the last bit.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                           "Push 1 to mask the bit.",
                                                           New IPDataParameter(1)))

                        ' The final AND with 1 leaves 0 or 1 as the DALI Fault value.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd,
                                                           "Mask the bit."))

                    ' DALI reliability is read whole, with no shift or mask. Its element is
                    ' resolved by GetMemoryElement for LightOutputDaliReliability.
                    Case port Is lightOutputBlock.DaliReliabilityOutput
                        ' Pushes the index so the following PushDevice reads this output's DALI
                        ' reliability element.
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                            "Push " & inputIndex & " to specify the index of the element to read.",
                                            New IPDataParameter(inputIndex)))

                        'Get DALI Reliability
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice,
                                                           "Read the DALI Reliability value.",
                                                           New LiteralParameter(GetMemoryElement(IPMemoryElement.LightOutputDaliReliability), 2)))

                End Select
            End If
        End Sub

#End Region

    End Class
End Namespace
