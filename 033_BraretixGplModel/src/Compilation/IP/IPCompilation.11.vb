' Emits stack-machine instructions that move values between the program stack and device memory
' for four kinds of blocks: hardware outputs, floating outputs, timers and PID loops. Each method
' receives a compilation node, a generation mode and one port of that node's block. It matches the
' port by reference against the block's port properties and appends instructions to
' m_Compiler.Output. In write mode the value already on the stack is popped into a device memory
' element; in read mode a device element is pushed, and status-flag ports are reduced to a single
' 0/1 bit by shifting and masking. A port that matches no case emits nothing.
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data

Namespace Compilation.IP

    Partial Public Class IPCompilation


#Region "Generation instructions of Blocks"


#Region "Input/Output"
        ''' <summary>
        ''' Turns one hardware output port into instructions. In write mode, Input and OnFor use the
        ''' priority variant of the pop, while every other input uses a plain PopDevice. Any
        ''' non-write mode is treated as a read, handled by the Case Else branch. Every device
        ''' access passes the memory element together with the literal 2.
        ''' </summary>
        Protected Overridable Sub GenerateGenericHardwareOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' The node's block is assigned straight to the hardware output type with no type
            ' check, so this method must only be called for nodes holding that kind of block.
            Dim hwOutput As GenericBacnetIPHardwareOutput = node.Block
            Select Case generationMode
                Case Is = InstructionGenerationMode.WriteValue
                    ' Select Case True runs the first Case whose condition holds. Since ports are
                    ' compared with Is, only the exact port objects owned by this block match. An
                    ' unrelated port falls through and adds no instruction.
                    Select Case True
                        Case port Is hwOutput.InputInput
                            ' Input and OnFor are the only inputs of this block written with
                            ' PopDeviceWithPriority. Changing the opcode would change how the
                            ' device receives the value.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the Input value.", New LiteralParameter(IPMemoryElement.HardwareOutput, 2)))
                        Case port Is hwOutput.OnForInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the OnFor value.", New LiteralParameter(IPMemoryElement.HardwareOutputOnFor, 2)))
                        ' AlarmValue and Feedback share one Case, so a value arriving on either
                        ' port is popped into the same HardwareOutputAlarmValue element.
                        Case port Is hwOutput.AlarmValueInput, port Is hwOutput.FeedbackInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the AlarmValue Input", New LiteralParameter(IPMemoryElement.HardwareOutputAlarmValue, 2)))
                        Case port Is hwOutput.TriggerBroadcastInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware output value broadcast trigger", New LiteralParameter(IPMemoryElement.HardwareOutputValueTriggerBroadcast, 2)))
                        Case port Is hwOutput.ResetElapsedActiveTimeInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware output reset elapsed active time trigger", New LiteralParameter(IPMemoryElement.HardwareOutputResetElapsedActiveTime, 2)))
                        Case port Is hwOutput.ResetChangeOfStateCountInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware output reset change of state count trigger", New LiteralParameter(IPMemoryElement.HardwareOutputResetChangeOfStateCount, 2)))
                        Case port Is hwOutput.TriggerTrendLogInput
                            ' The trend log trigger is not a single pop. It is delegated to the
                            ' shared trend-log generator, using the trend-log offset looked up for
                            ' the hardware output resource type.
                            GenrateGenericTriggerTrendLogInstructions(node, port, BacnetIPTrendLogResource.GetResourceTrendLogOffset(GetType(BacnetIPHardwareOutputResource)))
                        Case port Is hwOutput.AlarmInhibitInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware output alarm inhibit", New LiteralParameter(IPMemoryElement.HardwareOutputAlarmInhibit, 2)))
                    End Select
                Case Else
                    Select Case True
                        ' Read branch: every case leaves exactly one value on the stack for the
                        ' consuming block.
                        Case port Is hwOutput.OutputOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Output value.", New LiteralParameter(IPMemoryElement.HardwareOutput, 2)))
                        Case port Is hwOutput.TimeLeftOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the TimeLeft value.", New LiteralParameter(IPMemoryElement.HardwareOutputTimeLeft, 2)))
                        Case port Is hwOutput.OutOfServiceOutput
                            ' OutOfService is bit 3 of the status flags. The flags are pushed
                            ' first, then the shift count, so the count is on top when
                            ' BitShiftRight runs. The trailing AND with 1 drops the higher bits.
                            ' Example: flags 10 (binary 1010) shifted right by 3 gives 1, and 1
                            ' AND 1 gives 1, so OutOfService reads as set.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(IPMemoryElement.HardwareOutputFlag, 2)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New IPDataParameter(3)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        Case port Is hwOutput.ReliabilityOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the Hardware Output", New LiteralParameter(IPMemoryElement.HardwareOutputReliability, 2)))
                        Case port Is hwOutput.FaultOutput
                            ' Fault uses the same shift-and-mask sequence with a shift of 1. With
                            ' flags 10, 10 >> 1 = 5 and 5 AND 1 = 1, so Fault reads as set.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(IPMemoryElement.HardwareOutputFlag, 2)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        Case port Is hwOutput.PriorityOutput
                            ' The Priority port reads the HardwareOutputPriorityOverride element.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(IPMemoryElement.HardwareOutputPriorityOverride, 2)))
                        Case port Is hwOutput.OverrideSwitchOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(IPMemoryElement.HardwareOutputOverrideSwitch, 2)))
                        Case port Is hwOutput.OverridePotentiometerOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(IPMemoryElement.HardwareOutputOverrideValue, 2)))
                        Case port Is hwOutput.EffectiveOutputOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(IPMemoryElement.HardwareOutputEffectiveValue, 2)))
                        Case port Is hwOutput.InAlarmOutput
                            ' InAlarm is bit 0. The shift of 0 leaves the flags unchanged but
                            ' keeps the same four-step sequence as the other flag ports. With
                            ' flags 10, 10 AND 1 = 0, so InAlarm reads as clear.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(IPMemoryElement.HardwareOutputFlag, 2)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New IPDataParameter(0)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        Case port Is hwOutput.ElapsedActiveTimeOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the elapsed active time of the Hardware Output", New LiteralParameter(IPMemoryElement.HardwareOutputElapsedActiveTime, 2)))
                        Case port Is hwOutput.ChangeOfStateCountOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the change of state count of the Hardware Output", New LiteralParameter(IPMemoryElement.HardwareOutputChangeOfStateCount, 2)))
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Handles a floating output block. Position is both written, with the priority pop, and
        ''' read back through the same HardwareOutputFloatingPosition element. The close and open
        ''' states can only be read.
        ''' </summary>
        Protected Overridable Sub GenerateGenericFloatingOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' As with the hardware output, node.Block is converted to the floating output type
            ' without a check.
            Dim hwOutput As GenericBacnetIPFloatingOutput = node.Block
            Select Case generationMode
                Case Is = InstructionGenerationMode.WriteValue
                    Select Case True
                        Case port Is hwOutput.PositionInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the Position value.", New LiteralParameter(IPMemoryElement.HardwareOutputFloatingPosition, 2)))
                    End Select
                Case Else
                    Select Case True
                        Case port Is hwOutput.PositionOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Position value.", New LiteralParameter(IPMemoryElement.HardwareOutputFloatingPosition, 2)))
                        Case port Is hwOutput.CloseStateOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Close state.", New LiteralParameter(IPMemoryElement.HardwareOutputFloatingCloseState, 2)))
                        Case port Is hwOutput.OpenStateOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Open state.", New LiteralParameter(IPMemoryElement.HardwareOutputFloatingOpenState, 2)))
                    End Select
            End Select
        End Sub

#End Region

#Region "Timers"
        ''' <summary>
        ''' Handles a timer block. The InitValue port emits no instruction of its own and is only
        ''' checked against the Reset connection. Reset emits SetTimerValue, and the Input port pops
        ''' into TimerEnable. In any non-write mode, only the Output port produces an instruction,
        ''' which pushes the Timer element.
        ''' </summary>
        Protected Overridable Sub GenerateGenericTimer(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim timer As GenericBacnetIPTimer = node.Block
            Select Case generationMode
                Case Is = InstructionGenerationMode.WriteValue
                    Select Case True
                        Case port Is timer.InitValueInput
                            ' InitValue needs Reset to be physically wired. Without it, a warning
                            ' is recorded against the Reset port and generation for this port
                            ' stops. Because the severity is Warning, the rest of the compilation
                            ' goes on.
                            If Not timer.ResetInput.IsConnectedPhysically() Then
                                m_Compiler.Output.AddError(node.Block, Nothing, timer.ResetInput, timer.Document, "When ""InitValue"" is connected, ""Reset"" must be connected too.", ErrorSeverity.Warning)
                                Exit Sub
                            End If
                        Case port Is timer.ResetInput
                            ' SetTimerValue carries no memory-element parameter, unlike the pops
                            ' and pushes around it.
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.SetTimerValue, "Set value of timer"))
                        Case port Is timer.InputInput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Enable value of timer", New LiteralParameter(IPMemoryElement.TimerEnable, 2)))
                    End Select
                Case Else
                    If port Is timer.OutputOutput Then
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read value of timer", New LiteralParameter(IPMemoryElement.Timer, 2)))
                    End If
            End Select
        End Sub
#End Region

#Region "PID"
        ''' <summary>
        ''' Handles a PID loop block. In write mode, each matching input sets a description and a
        ''' target element, and one PopDevice is emitted after the Select. Only ReadValue pushes
        ''' outputs. Any mode other than WriteValue or ReadValue adds nothing, unlike the other
        ''' block methods, which treat every non-write mode as a read.
        ''' </summary>
        Protected Overridable Sub GenerateGenericPidLoop(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim pid As GenericBacnetIPPidLoop = node.Block
            Select Case generationMode
                Case InstructionGenerationMode.WriteValue
                    ' The description stays empty unless an input case sets it. It is only used
                    ' when a pop is actually emitted.
                    Dim instruction As String = ""
                    ' AnalogValue acts as a "no element chosen" marker. It is never a real target
                    ' for this block, and the check after the Select relies on it to skip the pop.
                    Dim registerValue As IPMemoryElement = IPMemoryElement.AnalogValue
                    Select Case True
                        Case port Is pid.InputInput
                            instruction = "Write the Controlled Variable (Input) value."
                            registerValue = IPMemoryElement.LoopControlledVariable
                        Case port Is pid.SetpointInput
                            instruction = "Write the Setpoint value."
                            registerValue = IPMemoryElement.LoopSetpoint
                        Case port Is pid.ProportionalBandInput
                            instruction = "Write the Proportional Band value."
                            registerValue = IPMemoryElement.LoopProportionalBand
                        Case port Is pid.IntegralTimeInput
                            instruction = "Write the Integral Time value."
                            registerValue = IPMemoryElement.LoopIntegralTime
                        Case port Is pid.DerivativeTimeInput
                            instruction = "Write the Derivative Time value."
                            registerValue = IPMemoryElement.LoopDerivativeTime
                        Case port Is pid.DeadbandInput
                            instruction = "Write the Deadband value."
                            registerValue = IPMemoryElement.LoopDeadBand
                        Case port Is pid.BiasInput
                            instruction = "Write the Bias value."
                            registerValue = IPMemoryElement.LoopBias
                        Case port Is pid.RampTimeInput
                            instruction = "Write the Ramp Time value."
                            registerValue = IPMemoryElement.LoopRampTime
                        Case port Is pid.SaturationTimeInput
                            instruction = "Write the Saturation Time value."
                            registerValue = IPMemoryElement.LoopSaturationTime
                        Case port Is pid.EnabledInput
                            instruction = "Write the Enable value."
                            registerValue = IPMemoryElement.LoopEnable
                        Case port Is pid.FeedbackInput
                            instruction = "Write the Feedback value."
                            ' The Feedback input writes to the LoopFeadback element, under the
                            ' element name as it is defined.
                            registerValue = IPMemoryElement.LoopFeadback
                        Case port Is pid.ActionInput
                            instruction = "Write the Action value."
                            registerValue = IPMemoryElement.LoopAction
                        Case port Is pid.SaturationTimeHighLimitEnableInput
                            instruction = "Write the Saturation Time High limit Enable value."
                            registerValue = IPMemoryElement.LoopSaturationHighLimitEnable
                        Case port Is pid.SaturationTimeLowLimitEnableInput
                            instruction = "Write the Saturation Time Low limit Enable value."
                            registerValue = IPMemoryElement.LoopSaturationLowLimitEnable
                        Case port Is pid.TriggerBroadcastInput
                            instruction = "Writes the PID value broadcast trigger"
                            registerValue = IPMemoryElement.LoopValueTriggerBroadcast
                        Case port Is pid.TriggerTrendLogInput
                            ' The trend log case emits its own instructions and leaves
                            ' registerValue at the marker. The check below therefore adds no extra
                            ' pop after them.
                            GenrateGenericTriggerTrendLogInstructions(node, port, BacnetIPTrendLogResource.GetResourceTrendLogOffset(GetType(BacnetIPPidResource)))
                    End Select
                    ' The single PopDevice is emitted only when a case chose an element. Unmatched
                    ' ports and the trend log port skip it, so at most one pop is added per call.
                    If registerValue <> IPMemoryElement.AnalogValue Then
                        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, instruction, New LiteralParameter(registerValue, 2)))
                    End If
                ' Read mode: each matched port pushes one value. The flag outputs reduce the
                ' LoopFlag element to one bit.
                Case InstructionGenerationMode.ReadValue
                    Select Case True
                        Case port Is pid.OutputOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Manipulated Variable (output) value", New LiteralParameter(IPMemoryElement.LoopManipulatedVariable, 2)))
                        Case port Is pid.SaturationStatusOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Saturation Status", New LiteralParameter(IPMemoryElement.LoopSaturationStatus, 2)))
                        Case port Is pid.ReliabilityOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the Pid Loop", New LiteralParameter(IPMemoryElement.LoopReliability, 2)))
                        ' Same bit extraction as the hardware output, applied to LoopFlag: shift
                        ' right by 3, then AND with 1, which yields the OutOfService bit as 0 or
                        ' 1.
                        Case port Is pid.OutOfServiceOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(IPMemoryElement.LoopFlag, 2)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New IPDataParameter(3)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        ' Fault is bit 1 of LoopFlag. For flags 6 (binary 110), 6 >> 1 = 3 and 3
                        ' AND 1 = 1.
                        Case port Is pid.FaultOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(IPMemoryElement.LoopFlag, 2)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                        ' Overridden is bit 2, a bit not read for the hardware output. For flags
                        ' 6, 6 >> 2 = 1 and 1 AND 1 = 1. For flags 3, 3 >> 2 = 0, so the result is
                        ' 0.
                        Case port Is pid.OverriddenOutput
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(IPMemoryElement.LoopFlag, 2)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 2 & " to specify the number of bits to shift.", New IPDataParameter(2)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Overridden bit"))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
                            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))
                    End Select
            End Select
        End Sub
#End Region

#End Region

    End Class

End Namespace
