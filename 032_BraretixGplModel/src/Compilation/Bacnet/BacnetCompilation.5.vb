' Turns the port connections of BACnet PID loop, analog value and binary value blocks into stack
' instructions. Each generator casts node.Block to its block type, matches the port by reference
' against that block's ports, and appends instructions to m_Compiler.Output in the order they must
' run. Writes push the block's Index and then pop into a device memory element. Reads push the
' Index and then push a device element; status-flag outputs add a shift-and-mask that leaves a
' single bit as 0 or 1. Number outputs push Index + 1 without touching the device, and priority
' inputs only check that the value input is also connected.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks.Base

Namespace Compilation.Bacnet

  Partial Public Class BacnetCompilation

#Region "Functions Generation"
    ''' <summary>
    ''' Emits the instructions for one port of a PID loop block, chosen by generationMode.
    ''' WriteValue handles the fourteen inputs matched below and ReadValue handles the seven
    ''' outputs. Any other mode emits nothing, because the branch tests ReadValue explicitly instead
    ''' of using Else.
    ''' </summary>
    Private Sub GeneratePidLoop(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
      ' The node's block must be a BacnetPidLoop; CType throws InvalidCastException for any other
      ' block type.
      Dim bacnetPidLoop As BacnetPidLoop = CType(node.Block, BacnetPidLoop)

      ' In write mode every input shares the same two-instruction sequence after the Select. The
      ' cases only choose the element code and the description attached to the PopDevice
      ' instruction.
      If generationMode = InstructionGenerationMode.WriteValue Then

        ' Starts empty and is set by the matching case; it becomes the description text of the
        ' PopDevice instruction.
        Dim dataString As String = ""
        ' The BacnetMemoryElement code passed to PopDevice as its literal parameter, which selects
        ' the loop property being written.
        Dim memElement As BacnetMemoryElement

        ' Select Case True takes the first Case whose expression is True. Because ports are
        ' compared with Is, port must be the same object that this block exposes, not an equal
        ' copy.
        Select Case True
          Case port Is bacnetPidLoop.InputInput
            dataString = "Write the Controlled Variable (Input) value."
            memElement = BacnetMemoryElement.LoopControlledVariable
          Case port Is bacnetPidLoop.SetpointInput
            dataString = "Write the Setpoint value."
            memElement = BacnetMemoryElement.LoopSetpoint
          Case port Is bacnetPidLoop.ProportionalBandInput
            dataString = "Write the Proportional Band value."
            memElement = BacnetMemoryElement.LoopProportionalBand
          Case port Is bacnetPidLoop.IntegralTimeInput
            dataString = "Write the Integral Time value."
            memElement = BacnetMemoryElement.LoopIntegralTime
          Case port Is bacnetPidLoop.DerivativeTimeInput
            dataString = "Write the Derivative Time value."
            memElement = BacnetMemoryElement.LoopDerivativeTime
          Case port Is bacnetPidLoop.DeadbandInput
            dataString = "Write the Deadband value."
            memElement = BacnetMemoryElement.LoopDeadBand
          Case port Is bacnetPidLoop.BiasInput
            dataString = "Write the Bias value."
            memElement = BacnetMemoryElement.LoopBias
          Case port Is bacnetPidLoop.RampTimeInput
            dataString = "Write the Ramp Time value."
            memElement = BacnetMemoryElement.LoopRampTime
          Case port Is bacnetPidLoop.SaturationTimeInput
            dataString = "Write the Saturation Time value."
            memElement = BacnetMemoryElement.LoopSaturationTime
          Case port Is bacnetPidLoop.EnabledInput
            dataString = "Write the Enable value."
            memElement = BacnetMemoryElement.LoopEnable
          Case port Is bacnetPidLoop.FeedbackInput
            dataString = "Write the Feedback value."
            memElement = BacnetMemoryElement.LoopFeadback
          Case port Is bacnetPidLoop.ActionInput
            dataString = "Write the Action value."
            memElement = BacnetMemoryElement.LoopAction
          Case port Is bacnetPidLoop.SaturationTimeHighLimitEnableInput
            dataString = "Write the Saturation Time High limit Enable value."
            memElement = BacnetMemoryElement.LoopSaturationHighLimitEnable
          Case port Is bacnetPidLoop.SaturationTimeLowLimitEnableInput
            dataString = "Write the Saturation Time Low limit Enable value."
            memElement = BacnetMemoryElement.LoopSaturationLowLimitEnable
        End Select

        ' Pushes the element index first and then writes with PopDevice to the chosen element.
        ' Because this pair follows the Select, a new input only needs a Case that sets dataString
        ' and memElement.
        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index & " to specify the index of the element to write.", New BacnetDataParameter(bacnetPidLoop.Index)))
        m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, dataString, New LiteralParameter(CInt(memElement), 1)))
      ElseIf generationMode = InstructionGenerationMode.ReadValue Then
        ' In read mode each output emits its own sequence, and an output port not listed here
        ' emits nothing.
        Select Case True
          ' Plain property read: the index is pushed and then PushDevice with the element code
          ' leaves that element's value as the result.
          Case port Is bacnetPidLoop.OutputOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index & " to specify the index of the element to read.", New BacnetDataParameter(bacnetPidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Manipulated Variable (output) value", New LiteralParameter(CInt(BacnetMemoryElement.LoopManipulatedVariable), 1)))
          ' Same single-element read, using the LoopSaturationStatus element code.
          Case port Is bacnetPidLoop.SaturationStatusOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index & " to specify the index of the element to read.", New BacnetDataParameter(bacnetPidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Saturation Status", New LiteralParameter(CInt(BacnetMemoryElement.LoopSaturationStatus), 1)))
          ' No device access here: the output is the constant Index + 1. Because + binds tighter
          ' than &, the text shows the sum, so Index 4 gives "Push 5 …" rather than "Push 41 …".
          Case port Is bacnetPidLoop.NumberOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index + 1 & " to specify the index for the Number output.", New BacnetDataParameter(bacnetPidLoop.Index + 1)))
          ' The Reliability element is read whole, with no bit extraction.
          Case port Is bacnetPidLoop.ReliabilityOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index & " to specify the index of the element to read.", New BacnetDataParameter(bacnetPidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the Pid Loop", New LiteralParameter(CInt(BacnetMemoryElement.LoopReliability), 1)))
          ' A status-flag bit is extracted by reading the whole StatusFlags element, shifting it
          ' right by the bit's position and ANDing with 1. By the shifts in this file, bit 0 is
          ' InAlarm, bit 1 Fault, bit 2 Overridden and bit 3 OutOfService. Example: flags 10
          ' (binary 1010) shifted by 3 gives 1, and 1 And 1 = 1, so OutOfService reads 1.
          Case port Is bacnetPidLoop.OutOfServiceOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index & " to specify the index of the element to read.", New BacnetDataParameter(bacnetPidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(CInt(BacnetMemoryElement.LoopStatusFlags), 1)))
            ' The shift count is pushed as data just before BitShiftRight, which carries no
            ' parameter of its own and takes the flags and this count from the stack.
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            ' Masking with 1 clears every higher flag bit that survived the shift, so the output
            ' is exactly 0 or 1.
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
          ' Fault is bit 1. With flags 10 (binary 1010), shifting by 1 gives 5 (binary 101), and 5
          ' And 1 = 1.
          Case port Is bacnetPidLoop.FaultOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index & " to specify the index of the element to read.", New BacnetDataParameter(bacnetPidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(CInt(BacnetMemoryElement.LoopStatusFlags), 1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
          ' Overridden is bit 2. With flags 10 (binary 1010), shifting by 2 gives 2 (binary 10),
          ' and 2 And 1 = 0, so the bit reads clear.
          Case port Is bacnetPidLoop.OverriddenOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & bacnetPidLoop.Index & " to specify the index of the element to read.", New BacnetDataParameter(bacnetPidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(CInt(BacnetMemoryElement.LoopStatusFlags), 1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 2 & " to specify the number of bits to shift.", New BacnetDataParameter(2)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Overridden bit"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Emits the instructions for one port of an analog value block. Unlike GeneratePidLoop, the
    ''' Else branch treats every mode other than WriteValue as a read. A port matched in neither
    ''' branch emits nothing.
    ''' </summary>
    Private Sub GenerateAnalogValue(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

      ' Throws InvalidCastException unless the node's block is a BacnetAnalogValue.
      Dim analogValue As BacnetAnalogValue = CType(node.Block, BacnetAnalogValue)

      ' Write mode covers the value input, its priority input and the alarm setpoint.
      If generationMode = InstructionGenerationMode.WriteValue Then
        Select Case True
          ' The present value is written with PopDeviceWithPriority rather than PopDevice. It is
          ' the only prioritized write here, and the priority port emits no instructions of its
          ' own.
          Case port Is analogValue.InputInput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index & " to specify the index of the element to write.", New BacnetDataParameter(analogValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the analog value", New LiteralParameter(CInt(BacnetMemoryElement.AnalogValuePresentValue), 1)))
          ' The priority port only validates the wiring. If the value input is unconnected, a
          ' Critical error is recorded against this block, its PriorityInput port and its
          ' document, because only the InputInput case emits the prioritized write.
          Case port Is analogValue.PriorityInput
            If Not analogValue.IsInputConnected Then
              m_Compiler.Output.AddError(node.Block, Nothing, analogValue.PriorityInput, node.Block.Document, "Input port must also be connected when priority port is connected", Compilation.ErrorSeverity.Critical)
            End If
          ' The alarm setpoint is a plain PopDevice write to the AlarmSetpoint element, without
          ' priority.
          Case port Is analogValue.AlarmSetpoint
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(analogValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the AlarmSetpoint Input", New LiteralParameter(CInt(BacnetMemoryElement.AlarmSetpoint), 1)))
        End Select

      Else
        ' Read mode covers the present value, number, out-of-service, priority, update and
        ' in-alarm outputs.
        Select Case True
          Case port Is analogValue.OutOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(analogValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the analog value", New LiteralParameter(CInt(BacnetMemoryElement.AnalogValuePresentValue), 1)))
          ' As for the PID loop, the number output is the constant Index + 1 and reads nothing
          ' from the device. For example, Index 0 yields 1.
          Case port Is analogValue.NumberOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index + 1 & " to specify the index for the Number output.", New BacnetDataParameter(analogValue.Index + 1)))
          ' OutOfService is bit 3 of the analog value's status flags, extracted with the same
          ' shift-by-3 and mask as the PID loop.
          Case port Is analogValue.OutOfServiceOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(analogValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Analog Value", New LiteralParameter(CInt(BacnetMemoryElement.AnalogValueStatusFlags), 1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
          ' Reads the AnalogValuePriority element directly, with no bit extraction.
          Case port Is analogValue.PriorityOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(analogValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(CInt(BacnetMemoryElement.AnalogValuePriority), 1)))
          ' Reads the AnalogValueUpdate element; only the element code differs from the priority
          ' read above.
          Case port Is analogValue.Update
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(analogValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(CInt(BacnetMemoryElement.AnalogValueUpdate), 1)))
          ' InAlarm is bit 0, so the shift count is 0 and the shift leaves the flags unchanged;
          ' only the mask decides the result. Flags 10 (binary 1010) And 1 gives 0, while flags 9
          ' (binary 1001) And 1 gives 1. All status-flag outputs keep the same five-instruction
          ' shape.
          Case port Is analogValue.InAlarm
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & analogValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(analogValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Analog Value", New LiteralParameter(CInt(BacnetMemoryElement.AnalogValueStatusFlags), 1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New BacnetDataParameter(0)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
        End Select
      End If

    End Sub

    ''' <summary>
    ''' Follows the same structure as GenerateAnalogValue for a binary value block. It uses the same
    ''' ports, checks and instruction shapes, with the BinaryValue element codes and AlarmValue in
    ''' place of AlarmSetpoint. Any mode other than WriteValue is handled as a read.
    ''' </summary>
    Private Sub GenerateBinaryValue(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

      ' Throws InvalidCastException unless the node's block is a BacnetBinaryValue.
      Dim binaryValue As BacnetBinaryValue = CType(node.Block, BacnetBinaryValue)

      If generationMode = InstructionGenerationMode.WriteValue Then
        Select Case True
          ' The present value is written with priority, the same way as the analog case, using the
          ' BinaryValuePresentValue element code.
          Case port Is binaryValue.InputInput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index & " to specify the index of the element to write.", New BacnetDataParameter(binaryValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the analog value", New LiteralParameter(CInt(BacnetMemoryElement.BinaryValuePresentValue), 1)))
          ' Same wiring rule as the analog value: a priority port without a connected value input
          ' is a Critical error. The priority port emits no code in either case.
          Case port Is binaryValue.PriorityInput
            If Not binaryValue.IsInputConnected Then
              m_Compiler.Output.AddError(node.Block, Nothing, binaryValue.PriorityInput, node.Block.Document, "Input port must also be connected when priority port is connected", Compilation.ErrorSeverity.Critical)
            End If
          ' AlarmValue is written with plain PopDevice, without priority.
          Case port Is binaryValue.AlarmValue
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(binaryValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the AlarmValue Input", New LiteralParameter(CInt(BacnetMemoryElement.AlarmValue), 1)))
        End Select

      Else
        Select Case True
          ' Reads the binary present value with a single PushDevice after the index.
          Case port Is binaryValue.OutOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(binaryValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the binary value", New LiteralParameter(CInt(BacnetMemoryElement.BinaryValuePresentValue), 1)))
          ' Constant Index + 1 with no device access, for example Index 7 gives 8.
          Case port Is binaryValue.NumberOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index + 1 & " to specify the index for the Number output.", New BacnetDataParameter(binaryValue.Index + 1)))
          ' OutOfService is bit 3: with flags 8 (binary 1000), the shift by 3 gives 1 and the mask
          ' keeps 1.
          Case port Is binaryValue.OutOfServiceOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(binaryValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Binary Value", New LiteralParameter(CInt(BacnetMemoryElement.BinaryValueStatusFlags), 1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
          ' Reads BinaryValuePriority directly; the update read below differs only in its element
          ' code.
          Case port Is binaryValue.PriorityOutput
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(binaryValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(CInt(BacnetMemoryElement.BinaryValuePriority), 1)))
          Case port Is binaryValue.Update
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(binaryValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(CInt(BacnetMemoryElement.BinaryValueUpdate), 1)))
          ' InAlarm is bit 0: the shift by 0 is a no-op, so the result is the flags' lowest bit
          ' after masking.
          Case port Is binaryValue.InAlarm
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & binaryValue.Index & " to specify the index of the element to read.", New BacnetDataParameter(binaryValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Binary Value", New LiteralParameter(CInt(BacnetMemoryElement.BinaryValueStatusFlags), 1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New BacnetDataParameter(0)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
        End Select
      End If

    End Sub

#End Region

  End Class

End Namespace
