' Emits stack-machine instructions for BACnet IP OpenADR and PID loop blocks, and for trend log
' triggers, appending them to the compiler output in order. For a read, each branch pushes an
' element index with PushData and then issues a PushDevice whose two-wide literal selects the
' property to read. Status outputs then shift the flags word right and mask it with 1 to leave a
' single bit. For a PID loop write, the input port is mapped to a memory element, the block index
' is pushed, and the sequence ends with PopDevice. A trend log trigger gets its target index in
' one of two ways: from a known trend log resource, or from an owner number already on the stack
' plus a type offset.
#Region "Imports"

Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Compilation.CompilationHelper
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Circuits.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.Infotainment
Imports Braretix.Gpl.Model.Configuration.IP

#End Region

Namespace Compilation.IP
    Partial Public Class IPCompilation

#Region "Fields"

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Generates the instructions necessary to execute the specified bacnet ip OpenAdr block.
        ''' </summary>
        ''' <param name="compiler">Code generator used.</param>
        ''' <param name="node">Node currently processed.</param>
        ''' <param name="generationMode">Generation mode.</param>
        ''' <param name="port">Port used to generate the expression.</param>
        Private Sub GenerateOpenAdr(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' DirectCast throws InvalidCastException if the node's block is not a BacnetIPOpenAdr,
            ' so this method only suits nodes of that block type.
            Dim block As BacnetIPOpenAdr = DirectCast(node.Block, BacnetIPOpenAdr)

            ' Only ReadValue is handled, and every port tested is an output. Any other generation
            ' mode leaves the output unchanged.
            Select Case generationMode
                Case StackBased.InstructionGenerationMode.ReadValue
                    ' Select Case True compares ports by reference with Is, and the first matching
                    ' case wins. A port that matches none of them emits nothing.
                    Select Case True
                        ' The element index is the fixed value 100000 rather than block.Index, so
                        ' every OpenADR block reads from that same element.
                        Case port Is block.OutOutput
                            ' creates instruction to read the Output
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(100000) & " to specify the index of the element to read.", _
                                                                               New InstructionParameter() {New IPDataParameter(100000.0)}))
                            ' The index pushed just before supplies the element for this
                            ' PushDevice, so the pair must stay adjacent and in this order. The
                            ' literal is the property selector, with a width of 2.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the OpenADR Value", New InstructionParameter() {New LiteralParameter(252.0, 2)}))
                        ' Uses the same index-then-read pattern as the Output branch, with only
                        ' the selector literal changed.
                        Case port Is block.ReliabilityOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(100000) & " to specify the index of the element to read.", _
                                                        New InstructionParameter() {New IPDataParameter(100000.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the OpenADR", New InstructionParameter() {New LiteralParameter(255.0, 2)}))
                        Case port Is block.OutOfServiceOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(100000) & " to specify the index of the element to read.", _
                                                        New InstructionParameter() {New IPDataParameter(100000.0)}))
                            ' OutOfService and Fault both read the same flags word with the same
                            ' selector. They differ only in how far it is shifted before masking.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the OpenADR", New InstructionParameter() {New LiteralParameter(254.0, 2)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", _
                             New InstructionParameter() {New IPDataParameter(3.0)}))
                            ' Shifting right by 3 and then ANDing with 1 leaves bit 3 as 0 or 1.
                            ' For example, flags 10 (binary 1010) become 1 after the shift and
                            ' stay 1 after the mask.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService", New InstructionParameter() {}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1.0)}))
                            ' Without the mask, higher flag bits would remain after the shift and
                            ' the output would not be a plain 0 or 1.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                        Case port Is block.FaultOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(100000) & " to specify the index of the element to read.", _
                                                        New InstructionParameter() {New IPDataParameter(100000.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the OpenADR", New InstructionParameter() {New LiteralParameter(254.0, 2)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(1) & " to specify the number of bits to shift.", _
                             New InstructionParameter() {New IPDataParameter(1.0)}))
                            ' Shifting by 1 isolates bit 1. With flags 10 (binary 1010), the shift
                            ' gives 5 and the mask gives 1, so the output is 0 or 1 rather than
                            ' the raw flags.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault", New InstructionParameter() {}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))


                        Case port Is block.UpdateOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(100000) & " to specify the index of the element to read.", _
                                                        New InstructionParameter() {New IPDataParameter(100000.0)}))
                            ' The update output reads a different selector than the value output,
                            ' still at the fixed index 100000.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.", New InstructionParameter() {New LiteralParameter(279.0, 2)}))
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Generate the instruction necessary to execute the specified Pid Loop Block.
        ''' </summary>
        ''' <param name="compiler">Code generator</param>
        ''' <param name="node">Node currently processed.</param>
        ''' <param name="generationMode">Generation mode.</param>
        ''' <param name="port">Port used to generate the expression.</param>
        Protected Overridable Sub GeneratePidLoop(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' DirectCast throws if the node's block is not a BacnetIPPidLoop.
            Dim block As BacnetIPPidLoop = DirectCast(node.Block, BacnetIPPidLoop)


            ' When VerifyResourceIndex rejects the block, the method returns before emitting
            ' anything in either mode. No instruction is then built from that block's index.
            If Not VerifyResourceIndex(compiler, node.Block) Then Return
            Select Case generationMode
                Case StackBased.InstructionGenerationMode.WriteValue
                    ' property_name becomes the instruction description and property_idenfier the
                    ' PopDevice selector. Each input case below sets both, and they are consumed
                    ' together after the Select.
                    Dim property_name As String = ""
                    Dim property_idenfier As IPMemoryElement

                    ' Ports are matched by reference and the first match wins. All input cases
                    ' except the trend log trigger fall through to the shared index push and
                    ' PopDevice below.
                    Select Case True
                        Case port Is block.InputInput
                            property_name = "Write the Controlled Variable (Input) value."
                            property_idenfier = IPMemoryElement.LoopControlledVariable
                        Case port Is block.SetpointInput
                            property_name = "Write the Setpoint value."
                            property_idenfier = IPMemoryElement.LoopSetpoint
                        Case port Is block.ProportionalBandInput
                            property_name = "Write the Proportional Band value."
                            property_idenfier = IPMemoryElement.LoopProportionalBand
                        Case port Is block.IntegralTimeInput
                            property_name = "Write the Integral Time value."
                            property_idenfier = IPMemoryElement.LoopIntegralTime
                        Case port Is block.DerivativeTimeInput
                            property_name = "Write the Derivative Time value."
                            property_idenfier = IPMemoryElement.LoopDerivativeTime
                        Case port Is block.DeadbandInput
                            property_name = "Write the Deadband value."
                            property_idenfier = IPMemoryElement.LoopDeadBand
                        Case port Is block.BiasInput
                            property_name = "Write the Bias value."
                            property_idenfier = IPMemoryElement.LoopBias
                        Case port Is block.RampTimeInput
                            property_name = "Write the Ramp Time value."
                            property_idenfier = IPMemoryElement.LoopRampTime
                        Case port Is block.SaturationTimeInput
                            property_name = "Write the Saturation Time value."
                            property_idenfier = IPMemoryElement.LoopSaturationTime

                        ' The enable, feedback, action and limit-enable inputs follow the same
                        ' pattern as the numeric inputs; only the memory element differs.
                        Case port Is block.EnabledInput
                            property_name = "Write the Enable value."
                            property_idenfier = IPMemoryElement.LoopEnable
                        Case port Is block.FeedbackInput
                            property_name = "Write the Feedback value."
                            property_idenfier = IPMemoryElement.LoopFeadback
                        Case port Is block.ActionInput
                            property_name = "Write the Action value."
                            property_idenfier = IPMemoryElement.LoopAction
                        Case port Is block.SaturationTimeHighLimitEnableInput
                            property_name = "Write the Saturation Time High limit Enable value."
                            property_idenfier = IPMemoryElement.LoopSaturationHighLimitEnable
                        Case port Is block.SaturationTimeLowLimitEnableInput
                            property_name = "Write the Saturation Time Low limit Enable value."
                            property_idenfier = IPMemoryElement.LoopSaturationLowLimitEnable
                        Case port Is block.TriggerBroadcastInput
                            property_name = "Writes the PID value broadcast trigger"
                            property_idenfier = IPMemoryElement.LoopValueTriggerBroadcast

                        ' The trend log trigger is delegated to
                        ' GenerateTriggerTrendLogInstructions with the trend log resource of the
                        ' block's index resource. Return skips the shared push and PopDevice
                        ' below, which would otherwise target the PID element rather than the
                        ' trend log.
                        Case port Is block.TriggerTrendLogInput
                            ' DirectCast throws if IndexProperty.Resource is not a
                            ' BacnetIPObjectResource. A Nothing trend log result is reported as an
                            ' error by the called method.
                            GenerateTriggerTrendLogInstructions(compiler, node, port, DirectCast(block.IndexProperty.Resource, BacnetIPObjectResource).GetTrendLogResource())
                            Return
                    End Select

                    ' Unlike the OpenADR reads, the element index here comes from block.Index.
                    ' Only the index is pushed; the value that PopDevice stores is not produced in
                    ' this method and has to come from instructions emitted before it.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index) & " to specify the index of the element to write.", _
                        New InstructionParameter() {New IPDataParameter(block.Index)}))
                    ' The memory element value is passed as the two-wide literal that selects
                    ' which loop property PopDevice writes.
                    m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, property_name, New InstructionParameter() {New LiteralParameter(property_idenfier, 2)}))

                ' Each read case pushes block.Index and then reads one property with PushDevice.
                ' The status cases add a shift and a mask.
                Case StackBased.InstructionGenerationMode.ReadValue
                    Select Case True
                        Case port Is block.OutputOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index) & " to specify the index of the element to read.", _
                                                                        New InstructionParameter() {New IPDataParameter(block.Index)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Manipulated Variable (output) value", _
                                                                                   New InstructionParameter() {New LiteralParameter(49.0, 2)}))
                        Case port Is block.SaturationStatusOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index) & " to specify the index of the element to read.", _
                                                                        New InstructionParameter() {New IPDataParameter(block.Index)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Saturation Status", _
                                                                                   New InstructionParameter() {New LiteralParameter(69.0, 2)}))

                        ' The Number output pushes the value block.Index + 1 as data with no
                        ' PushDevice, so it yields a computed number rather than a device read.
                        ' For example, an index of 7 yields 8.
                        Case port Is block.NumberOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index + 1) & " to specify the index for the Number output.", _
                                                                                        New InstructionParameter() {New IPDataParameter(block.Index + 1)}))

                        ' Uses the same index-then-read pattern as the Output branch, with its own
                        ' selector literal.
                        Case port Is block.ReliabilityOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index) & " to specify the index of the element to read.", _
                                                                       New InstructionParameter() {New IPDataParameter(block.Index)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the Pid Loop", New InstructionParameter() {New LiteralParameter(52.0, 2)}))

                        ' OutOfService, Fault and Overridden all read the same loop flags word,
                        ' and each isolates one bit by a different shift count.
                        Case port Is block.OutOfServiceOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index) & " to specify the index of the element to read.", _
                                                       New InstructionParameter() {New IPDataParameter(block.Index)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New InstructionParameter() {New LiteralParameter(50.0, 2)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", _
                             New InstructionParameter() {New IPDataParameter(3.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService", New InstructionParameter() {}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                        Case port Is block.FaultOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index) & " to specify the index of the element to read.", _
                                                       New InstructionParameter() {New IPDataParameter(block.Index)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New InstructionParameter() {New LiteralParameter(50.0, 2)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(1) & " to specify the number of bits to shift.", _
                             New InstructionParameter() {New IPDataParameter(1.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault", New InstructionParameter() {}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))

                        ' Shifting by 2 isolates bit 2. With flags 10 (binary 1010), the shift
                        ' gives 2 and the mask gives 0, so Overridden reads 0 while Fault and
                        ' OutOfService read 1 for the same flags.
                        Case port Is block.OverriddenOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(block.Index) & " to specify the index of the element to read.", _
                                                        New InstructionParameter() {New IPDataParameter(block.Index)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New InstructionParameter() {New LiteralParameter(50.0, 2)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(2) & " to specify the number of bits to shift.", _
                             New InstructionParameter() {New IPDataParameter(2.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Overridden bit", New InstructionParameter() {}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1.0)}))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Generates the instructions needed to trigger the recording of a trend log resource.
        ''' </summary>
        ''' <param name="compiler">Compiler reference.</param>
        ''' <param name="node">Node reference.</param>
        ''' <param name="port">Port reference.</param>
        ''' <param name="trendLogResource">Resource referece.</param>
        Public Shared Sub GenerateTriggerTrendLogInstructions(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal port As IPort, ByVal trendLogResource As BacnetIPTrendLogResource)
            ' The method is Shared, so it writes through the compiler argument rather than an
            ' instance field. A missing trend log is reported as an error against the block, port
            ' and document, and no instruction is emitted.
            If trendLogResource Is Nothing Then
                compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, "A trend log must be configured.", ErrorSeverity.ERROR)
                Return
            End If

            ' The trend log's own Index is pushed as the target element, and PopDevice with its
            ' selector writes the trigger. The value written is not pushed here and has to be on
            ' the stack already.
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(trendLogResource.Index) & " to specify the index of the element to write.", _
                                                                 New InstructionParameter() {New IPDataParameter(trendLogResource.Index)}))
            compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the trend log trigger", New InstructionParameter() {New LiteralParameter(170.0, 2)}))
        End Sub

        ''' <summary>
        ''' Generates the instruction necessary to trigger a trend log resource. Only the direct index of the trend log is used.
        ''' </summary>
        ''' <param name="node">Node reference.</param>
        ''' <param name="port">Port reference.</param>
        ''' <param name="typeOffset">Offset of the trend log resource type in the object</param>
        Private Sub GenrateGenericTriggerTrendLogInstructions(ByVal node As CompilationNode, ByVal port As IPort, ByVal typeOffset As Integer)
            ' Unlike the shared method, this one has no trend log index of its own. The owner
            ' resource number is expected on the stack already, and pushing typeOffset and then
            ' adding gives the trend log index; for example, owner 12 with offset 3 gives 15.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(typeOffset) & " to the type offset of the trend log resource to write.", _
                                                                  New InstructionParameter() {New IPDataParameter(typeOffset)}))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Addition, "Addition of the owner resource number and the type offset to get the trendlog resource index", _
                                                                   New InstructionParameter() {}))
            ' Uses the same trigger selector as GenerateTriggerTrendLogInstructions, so both
            ' routes write the trigger in the same way and differ only in how the target index is
            ' obtained.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the trend log trigger", New InstructionParameter() {New LiteralParameter(170.0, 2)}))
        End Sub

#End Region

    End Class
End Namespace
