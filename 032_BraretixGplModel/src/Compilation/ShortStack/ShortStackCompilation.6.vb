' Turns the ports of calendar, PID loop, generic PID loop, numeric value and boolean value blocks
' into ShortStack instructions. Each generator casts node.Block to its block type, picks the
' matching port by reference, and appends instructions to the output of the class's m_Compiler
' field. For a read, the usual sequence is a PushData of the block's Index followed by a
' PushDevice carrying a literal element code. A write uses PopDevice instead of PushDevice. The
' generic PID loop never pushes an index, and the Number output ports push Index + 1 without
' touching the device.
Imports RALNEZO.Gpl.Info
Imports RALNEZO.Network.Data
Imports RALNEZO.Shared.v1
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack

Namespace Compilation.ShortStack
  Partial Public Class ShortStackCompilation

#Region "Methods"

    ''' <summary>
    ''' Emits read instructions for a calendar block's outputs and emits nothing in any other
    ''' generation mode. Every branch appends to m_Compiler.Output, so the instructions land in that
    ''' shared output in the order the caller asks for ports.
    ''' </summary>
    Private Sub GenerateCalendar(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
      Dim calendar As ShortStackCalendar = node.Block
      ' Calendar ports are output-only here, so a WriteValue request adds no instruction.
      If generationMode = InstructionGenerationMode.ReadValue Then
        ' Select Case True with "port Is ..." compares object references, and the first case that
        ' matches wins. A port that is not one of these four outputs emits no instruction.
        Select Case True
          Case port Is calendar.CurrentStateOutput
            ' The index must be pushed before the PushDevice, because the device read follows it
            ' and the two instructions work as a pair. Only the literal differs between the three
            ' state outputs (33, 34, 35).
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & calendar.Index & " to specify the index of the element to read.", New ShortStackDataParameter(calendar.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Current State value.", New LiteralParameter(33, 1)))
          Case port Is calendar.NextStateOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & calendar.Index & " to specify the index of the element to read.", New ShortStackDataParameter(calendar.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Next State value.", New LiteralParameter(34, 1)))
          Case port Is calendar.TimeToNextStateOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & calendar.Index & " to specify the index of the element to read.", New ShortStackDataParameter(calendar.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Time To Next State value.", New LiteralParameter(35, 1)))
          Case port Is calendar.NumberOutput
            ' The Number output only places a constant on the stack and never reads the device.
            ' For example, a calendar whose Index is 2 pushes the double 3.0, and its comment text
            ' reads "Push 3".
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(calendar.Index + 1) & " to specify the index for the Number output.", New ShortStackDataParameter(CDbl(calendar.Index + 1))))
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Generates instructions for a PID loop block that is addressed by its Index. For a write it
    ''' maps the input port to a ShortStackMemoryElement and emits an index push plus PopDevice. For
    ''' a read it emits an index push plus PushDevice with a fixed literal, and some reads add bit
    ''' extraction.
    ''' </summary>
    Private Sub GeneratePidLoop(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
      Dim pidLoop As ShortStackPidLoop = node.Block

      ' On the write path the Select only chooses the comment text and the target element. The
      ' instructions themselves are emitted once, after the Select, so every input shares the same
      ' two-instruction shape.
      If (generationMode = InstructionGenerationMode.WriteValue) Then
        ' The text chosen here becomes the comment attached to the PopDevice instruction in the
        ' generated output.
        Dim comment As String = ""
        Dim element As ShortStackMemoryElement
        Select Case True
          Case port Is pidLoop.InputInput
            comment = "Write the Controlled Variable (Input) value."
            element = ShortStackMemoryElement.LoopControlledVariable
          Case port Is pidLoop.SetpointInput
            comment = "Write the Setpoint value."
            element = ShortStackMemoryElement.LoopSetpoint
          Case port Is pidLoop.ProportionalBandInput
            comment = "Write the Proportional Band value."
            element = ShortStackMemoryElement.LoopProportionalBand
          Case port Is pidLoop.IntegralTimeInput
            comment = "Write the Integral Time value."
            element = ShortStackMemoryElement.LoopIntegralTime
          Case port Is pidLoop.DerivativeTimeInput
            comment = "Write the Derivative Time value."
            element = ShortStackMemoryElement.LoopDerivativeTime
          Case port Is pidLoop.DeadbandInput
            comment = "Write the Deadband value."
            element = ShortStackMemoryElement.LoopDeadBand
          Case port Is pidLoop.BiasInput
            comment = "Write the Bias value."
            element = ShortStackMemoryElement.LoopBias
          Case port Is pidLoop.RampTimeInput
            comment = "Write the Ramp Time value."
            element = ShortStackMemoryElement.LoopRampTime
          Case port Is pidLoop.SaturationTimeInput
            comment = "Write the Saturation Time value."
            element = ShortStackMemoryElement.LoopSaturationTime
          Case port Is pidLoop.EnabledInput
            comment = "Write the Enable value."
            element = ShortStackMemoryElement.LoopEnable
          Case port Is pidLoop.FeedbackInput
            comment = "Write the Feedback value."
            element = ShortStackMemoryElement.LoopFeadback
          Case port Is pidLoop.ActionInput
            comment = "Write the Action value."
            element = ShortStackMemoryElement.LoopAction
          Case port Is pidLoop.SaturationTimeHighLimitEnableInput
            comment = "Write the Saturation Time High limit Enable value."
            element = ShortStackMemoryElement.LoopSaturationHighLimitEnable
          Case port Is pidLoop.SaturationTimeLowLimitEnableInput
            comment = "Write the Saturation Time Low limit Enable value."
            element = ShortStackMemoryElement.LoopSaturationLowLimitEnable
        End Select

        ' Only the index is pushed here, and no value. The PopDevice therefore works on whatever
        ' the stack already held before this method ran, with the index added on top.
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & pidLoop.Index & " to specify the index of the element to write.", New ShortStackDataParameter(pidLoop.Index)))
        ' The memory element enum is converted to its integer value, so its numeric value becomes
        ' the device literal, just as the read branches pass raw integer literals.
        m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, comment, New LiteralParameter(CInt(element), 1)))
      ElseIf (generationMode = InstructionGenerationMode.ReadValue) Then
        ' Read-side outputs emit the index push first, then the device read. Ports that are not
        ' listed fall through and emit nothing.
        Select Case True
          Case port Is pidLoop.OutputOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & pidLoop.Index & " to specify the index of the element to read.", New ShortStackDataParameter(pidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Manipulated Variable (output) value", New LiteralParameter(49, 1)))
          Case port Is pidLoop.SaturationStatusOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & pidLoop.Index & " to specify the index of the element to read.", New ShortStackDataParameter(pidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Saturation Status", New LiteralParameter(69, 1)))
          Case port Is pidLoop.NumberOutput
            ' Like the calendar, the Number output pushes Index + 1 as a double: Index 0 pushes
            ' 1.0, and there is no device access.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(pidLoop.Index + 1) & " to specify the index for the Number output.", New ShortStackDataParameter(CDbl(pidLoop.Index + 1))))
          ' Fault is one bit taken from the status flags: the flags are shifted right by 1, then
          ' ANDed with 1. For example, flags 6 (binary 110) shift to 3 (binary 11), and 3 AND 1
          ' gives 1. Flags 5 (binary 101) shift to 2, and 2 AND 1 gives 0.
          Case port Is pidLoop.FaultOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & pidLoop.Index & " to specify the index of the element to read.", New ShortStackDataParameter(pidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(50, 1)))
            ' The shift count is pushed as data right after the flags, so BitShiftRight takes both
            ' from the stack.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(1) & " to specify the number of bits to shift.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
          Case port Is pidLoop.ReliabilityOutput
            ' Reliability is returned as the raw device value, with no shifting or masking.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & pidLoop.Index & " to specify the index of the element to read.", New ShortStackDataParameter(pidLoop.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Pid Loop", New LiteralParameter(52, 1)))
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Generates instructions for a generic PID loop using the same element mapping and read
    ''' literals as GeneratePidLoop. It never pushes an Index before a device access, so each
    ''' PopDevice or PushDevice here works only on what is already on the stack. The NumberInput
    ''' port maps to no instruction at all.
    ''' </summary>
    Private Sub GenerateGenericPidLoop(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
      Dim pidLoop As GenericShortStackPidLoop = node.Block

      If (generationMode = InstructionGenerationMode.WriteValue) Then
        ' The comment starts as the String.Empty reference. It stays that exact reference only
        ' when no case assigns a text, which the check after the Select relies on.
        Dim comment As String = String.Empty
        Dim element As ShortStackMemoryElement
        Select Case True
          ' This case is deliberately empty, and it is listed first so that a NumberInput port
          ' matches here. The comment then keeps its initial value and no PopDevice is emitted.
          Case port Is pidLoop.NumberInput
          Case port Is pidLoop.InputInput
            comment = "Write the Controlled Variable (Input) value."
            element = ShortStackMemoryElement.LoopControlledVariable
          Case port Is pidLoop.SetpointInput
            comment = "Write the Setpoint value."
            element = ShortStackMemoryElement.LoopSetpoint
          Case port Is pidLoop.ProportionalBandInput
            comment = "Write the Proportional Band value."
            element = ShortStackMemoryElement.LoopProportionalBand
          Case port Is pidLoop.IntegralTimeInput
            comment = "Write the Integral Time value."
            element = ShortStackMemoryElement.LoopIntegralTime
          Case port Is pidLoop.DerivativeTimeInput
            comment = "Write the Derivative Time value."
            element = ShortStackMemoryElement.LoopDerivativeTime
          Case port Is pidLoop.DeadbandInput
            comment = "Write the Deadband value."
            element = ShortStackMemoryElement.LoopDeadBand
          Case port Is pidLoop.BiasInput
            comment = "Write the Bias value."
            element = ShortStackMemoryElement.LoopBias
          Case port Is pidLoop.RampTimeInput
            comment = "Write the Ramp Time value."
            element = ShortStackMemoryElement.LoopRampTime
          Case port Is pidLoop.SaturationTimeInput
            comment = "Write the Saturation Time value."
            element = ShortStackMemoryElement.LoopSaturationTime
          Case port Is pidLoop.EnabledInput
            comment = "Write the Enable value."
            element = ShortStackMemoryElement.LoopEnable
          Case port Is pidLoop.FeedbackInput
            comment = "Write the Feedback value."
            element = ShortStackMemoryElement.LoopFeadback
          Case port Is pidLoop.ActionInput
            comment = "Write the Action value."
            element = ShortStackMemoryElement.LoopAction
          Case port Is pidLoop.SaturationTimeHighLimitEnableInput
            comment = "Write the Saturation Time High limit Enable value."
            element = ShortStackMemoryElement.LoopSaturationHighLimitEnable
          Case port Is pidLoop.SaturationTimeLowLimitEnableInput
            comment = "Write the Saturation Time Low limit Enable value."
            element = ShortStackMemoryElement.LoopSaturationLowLimitEnable
        End Select

        ' IsNot compares references: it is False only while comment still holds the String.Empty
        ' instance it started with. That happens for NumberInput or for any port not listed, and
        ' in those cases no write instruction is emitted.
        If comment IsNot String.Empty Then
          ' Unlike GeneratePidLoop, there is no index push before this PopDevice; the single
          ' instruction is the whole write.
          m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, comment, New LiteralParameter(CInt(element), 1)))
        End If

      ElseIf (generationMode = InstructionGenerationMode.ReadValue) Then
        ' Each read is a bare PushDevice, or the PushDevice plus the bit-extraction steps for
        ' Fault, with no index pushed first. There is no Number output case, so the generic block
        ' has no constant-index output here.
        Select Case True
          Case port Is pidLoop.OutputOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Manipulated Variable (output) value", New LiteralParameter(49, 1)))
          Case port Is pidLoop.SaturationStatusOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Saturation Status", New LiteralParameter(69, 1)))
          ' Same bit extraction as the indexed PID loop: shift the flags right by 1, then mask
          ' with 1. For example, flags 2 (binary 10) give 1, and flags 1 give 0.
          Case port Is pidLoop.FaultOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Pid Loop", New LiteralParameter(50, 1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(1) & " to specify the number of bits to shift.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
          Case port Is pidLoop.ReliabilityOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Pid Loop", New LiteralParameter(52, 1)))
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Generates instructions for a numeric value block. Its Input port writes through PopDevice
    ''' with literal 0, and its output ports read through PushDevice, return a constant index, or
    ''' extract the out-of-service flag bit.
    ''' </summary>
    Private Sub GenerateNumericValue(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
      Dim numericValue As ShortStackNumericValue = node.Block
      ' Any generation mode other than WriteValue goes to the Else branch and is treated as a
      ' read.
      If (generationMode = InstructionGenerationMode.WriteValue) Then
        Select Case True
          Case port Is numericValue.InputInput
            ' The index is pushed before PopDevice, matching the index-then-device pair used by
            ' the read ports.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & numericValue.Index & " to specify the index of the element to write.", New ShortStackDataParameter(numericValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the numeric value", New LiteralParameter(0, 1)))
        End Select
      Else
        ' Four output ports are handled. Any other port emits nothing because no case matches.
        Select Case True
          Case port Is numericValue.OutOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & numericValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(numericValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the numeric value", New LiteralParameter(0, 1)))
          Case port Is numericValue.NumberOutput
            ' The Number output pushes Index + 1 as a double; for example, Index 7 pushes 8.0.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(numericValue.Index + 1) & " to specify the index for the Number output.", New ShortStackDataParameter(CDbl(numericValue.Index + 1))))
          ' OutOfService is one bit taken from the status flags read with literal 1: shift right
          ' by 3, then AND with 1. For example, flags 8 (binary 1000) shift to 1 and give 1. Flags
          ' 7 (binary 0111) shift to 0 and give 0.
          Case port Is numericValue.OutOfServiceOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & numericValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(numericValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Binary Value", New LiteralParameter(1, 1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", New ShortStackDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
          ' The Update port reads the device value tagged with literal 95, indexed like the other
          ' reads. The comment text calls this the Priority value.
          Case port Is numericValue.Update
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & numericValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(numericValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(95, 1)))
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Mirrors GenerateNumericValue for a boolean value block. The write and read use literal 4,
    ''' the status flags use literal 5, and the Update port uses literal 96; the stack sequences are
    ''' the same.
    ''' </summary>
    Private Sub GenerateBooleanValue(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
      Dim booleanValue As ShortStackBooleanValue = node.Block
      ' As in the numeric case, every mode except WriteValue falls into the Else branch and is
      ' handled as a read.
      If (generationMode = InstructionGenerationMode.WriteValue) Then
        Select Case True
          Case port Is booleanValue.InputInput
            ' The index push comes before PopDevice, so the device write is addressed by this
            ' block's Index.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & booleanValue.Index & " to specify the index of the element to write.", New ShortStackDataParameter(booleanValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the boolean value", New LiteralParameter(4, 1)))
        End Select
      Else
        ' The output ports follow the numeric block's order and shapes. Any other port adds no
        ' instruction.
        Select Case True
          Case port Is booleanValue.OutOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & booleanValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(booleanValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the boolean value", New LiteralParameter(4, 1)))
          Case port Is booleanValue.NumberOutput
            ' The Number output pushes Index + 1 as a double; for example, Index 0 gives 1.0.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(booleanValue.Index + 1) & " to specify the index for the Number output.", New ShortStackDataParameter(CDbl(booleanValue.Index + 1))))
          ' The same shift-by-3, mask-with-1 extraction as the numeric block, applied to the flags
          ' read with literal 5. For example, flags 9 (binary 1001) shift to 1 and give 1.
          Case port Is booleanValue.OutOfServiceOutput
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & booleanValue.Index & " to specify the index of the element to read.", New ShortStackDataParameter(booleanValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Binary Value", New LiteralParameter(5, 1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", New ShortStackDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to mask the bit.", New ShortStackDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
          Case port Is booleanValue.Update
            ' The Update port reads with literal 96, which is distinct from the numeric block's
            ' 95, after the usual index push.
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & booleanValue.Index & " to specify the index of the boolean element to read.", New ShortStackDataParameter(booleanValue.Index)))
            m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the boolean Priority value.", New LiteralParameter(96, 1)))
        End Select
      End If
    End Sub

#End Region

  End Class
End Namespace
