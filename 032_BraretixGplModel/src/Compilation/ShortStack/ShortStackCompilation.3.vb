' Emits ShortStack instructions for hardware blocks, one port at a time. Each generator takes
' node.Block as its block type and checks whether it is producing code to write a port
' (WriteValue) or to read one (any other mode). It then appends PushData, PushDevice, PopDevice or
' bit-operation instructions to Me.m_Compiler.Output. The indexed floating output and the LCD
' screen push an element index before each device access, so one device literal serves several
' elements; the generic blocks name the device literal directly. A port a generator does not match
' produces no instructions.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Compilation.StackBased.Generic
Imports Braretix.Gpl.Model.Compilation.ShortStack.S1000
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Compilation.ShortStack.U715

Namespace Compilation.ShortStack
    Partial Public Class ShortStackCompilation

#Region "Block Code Generation"

#Region "Hardware"

#Region "S1000"

#Region "Input"

        ''' <summary>
        ''' Emits code for one port of a floating output block. The open-side and close-side ports
        ''' take their element index from the selected floating pair resource. The position and
        ''' state ports use the block's own Index. Without a resource, the block gets a single
        ''' Critical error and the pair-dependent indexes stay 0.
        ''' </summary>
        Private Sub GenerateFloatingOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)
            Dim floatingOutput As ShortStackFloatingOutput
            floatingOutput = node.Block
            Dim outputIndex As Integer
            Dim openPriority As Integer
            ' Both indexes come from the same resource. outputIndex is later pushed for every
            ' close-side port, and openPriority for every open-side port.
            If (Not floatingOutput.IndexProperty.Resource Is Nothing) Then
                outputIndex = CType(floatingOutput.IndexProperty.Resource, ShortStackFloatingOutputResource).CloseOutput.Value
                openPriority = CType(floatingOutput.IndexProperty.Resource, ShortStackFloatingOutputResource).OpenOutput.Value
            ElseIf Me.m_Compiler.GetCompilationState(Of Boolean)(floatingOutput) = False Then
                ' The Boolean state is set before the error is added, so later calls for other
                ' ports of the same block find True and do not repeat the message. In that path,
                ' outputIndex and openPriority keep their default of 0.
                Me.m_Compiler.SetCompilationState(Of Boolean)(floatingOutput, True)
                Me.m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "A valid floating pair must be selected.", ErrorSeverity.Critical)
            End If

            ' In write mode, only PositionInput produces code; writes to any other port emit
            ' nothing.
            If generationMode = InstructionGenerationMode.WriteValue Then
                If port Is floatingOutput.PositionInput Then
                    ' The index is pushed just before PopDevice, so the device write at literal 73
                    ' is addressed to this block's element. The same literal 73 is used for
                    ' reading in the PositionOutput branch.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & floatingOutput.Index & " to specify the index of the element to write.", New ShortStackDataParameter(floatingOutput.Index)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Position value.", New LiteralParameter(73, 1)))
                End If
            Else
                ' Each read pushes an index followed by a PushDevice. The same device literal is
                ' reused with different indexes to reach different elements.
                If port Is floatingOutput.PositionOutput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & floatingOutput.Index & " to specify the index of the element to read.", New ShortStackDataParameter(floatingOutput.Index)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Position value.", New LiteralParameter(73, 1)))
                ElseIf port Is floatingOutput.NumberOutput AndAlso Not floatingOutput.IndexProperty.Resource Is Nothing Then
                    ' Only a PushData is emitted, with no device read, so the pushed constant is
                    ' itself the port's value. VB evaluates + before &, so the comment text shows
                    ' Index + 1; for Index 4 it reads "Push 5". The data parameter uses the
                    ' resource's Index + 1.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & floatingOutput.Index + 1 & " to specify the index for the Number output.", New ShortStackDataParameter(CType(floatingOutput.IndexProperty.Resource, ShortStackFloatingOutputResource).Index + 1)))
                ElseIf port Is floatingOutput.CloseStateOutput Then
                    ' Close and open state use the block's Index, as the position ports do, not
                    ' the pair values from the resource.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & floatingOutput.Index & " to specify the index of the element to read.", New ShortStackDataParameter(floatingOutput.Index)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Close state.", New LiteralParameter(75, 1)))
                ElseIf port Is floatingOutput.OpenStateOutput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & floatingOutput.Index & " to specify the index of the element to read.", New ShortStackDataParameter(floatingOutput.Index)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Open state.", New LiteralParameter(74, 1)))
                ElseIf port Is floatingOutput.OpenPriorityOutput Then
                    ' Example: with OpenOutput.Value = 2 and CloseOutput.Value = 3, this pushes 2
                    ' and reads literal 88. The ClosePriorityOutput branch pushes 3 and reads the
                    ' same literal 88. Only the index tells the two priorities apart.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & openPriority & " to specify the index of the element to read.", New ShortStackDataParameter(openPriority)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Open Priority value.", New LiteralParameter(88, 1)))
                ElseIf port Is floatingOutput.ClosePriorityOutput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & outputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(outputIndex)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Close Priority value.", New LiteralParameter(88, 1)))
                ElseIf port Is floatingOutput.OpenOverrideSwitch Then
                    ' The open-side override switch, override potentiometer and effective output
                    ' all push openPriority. Their close-side counterparts below use the same
                    ' literals 111, 110 and 112 but push outputIndex.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & openPriority & " to specify the index of the element to read.", New ShortStackDataParameter(openPriority)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(111, 1)))
                ElseIf port Is floatingOutput.OpenOverridePotentiometer Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & openPriority & " to specify the index of the element to read.", New ShortStackDataParameter(openPriority)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(110, 1)))
                ElseIf port Is floatingOutput.OpenEffectiveOutput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & openPriority & " to specify the index of the element to read.", New ShortStackDataParameter(openPriority)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(112, 1)))
                ElseIf port Is floatingOutput.CloseOverrideSwitch Then
                    ' Close-side mirror of the open override switch. Only the pushed index differs
                    ' from the open-side branch.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & outputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(outputIndex)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(111, 1)))
                ElseIf port Is floatingOutput.CloseOverridePotentiometer Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & outputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(outputIndex)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(110, 1)))
                ElseIf port Is floatingOutput.CloseEffectiveOutput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & outputIndex & " to specify the index of the element to read.", New ShortStackDataParameter(outputIndex)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(112, 1)))
                End If
            End If
        End Sub

#End Region

#Region "U715"

        ''' <summary>
        ''' Emits code only for reading the LCD screen's ReliabilityOutput. Write mode and every
        ''' other port produce no instructions.
        ''' </summary>
        Private Sub GenerateLcdScreen(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)
            Dim lcdScreen As ShortStackLcdScreen
            lcdScreen = node.Block
            If generationMode = InstructionGenerationMode.ReadValue Then
                If port Is lcdScreen.ReliabilityOutput Then
                    ' The element index is the fixed constant 0, not taken from the block, so
                    ' every LCD screen block addresses element 0 before reading literal 164.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 0 & " to specify the index of the element to read.", New ShortStackDataParameter(0)))
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Hardware Input", New LiteralParameter(164, 1)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Emits code for a generic hardware input. Unlike the indexed blocks, no element index is
        ''' pushed; each port maps straight to a device literal, with bit extraction for the status
        ''' flags.
        ''' </summary>
        Private Sub GenerateGenericHardwareInput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)
            Dim hardwareInput As GenericShortStackHardwareInput
            ' CType converts node.Block to GenericShortStackHardwareInput; a block of another
            ' class raises InvalidCastException here.
            hardwareInput = CType(node.Block, GenericShortStackHardwareInput)

            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Select Case True tests the Case expressions in order and runs only the first one
                ' that is True, so each port matches at most one branch.
                Select Case True
                    ' The empty case makes NumberInput match and stop the search, so writing it
                    ' emits no instructions.
                    Case port Is hardwareInput.NumberInput
                    Case port Is hardwareInput.ClrPulseInput
                        ' The write uses literal 12, the same literal the OutputOutput read below
                        ' uses.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the ClearPulse Input", New LiteralParameter(12, 1)))
                End Select
            Else
                Select Case True
                    Case port Is hardwareInput.OutputOutput
                        ' Literal 12 also serves ClrPulseInput in write mode.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the hardware input", New LiteralParameter(12, 1)))
                    Case port Is hardwareInput.OutOfServiceOutput
                        ' Reads the flags word at literal 14 and isolates bit 3 with a shift and a
                        ' mask. Example: flags 10 (binary 1010) shifted right by 3 gives 1, and 1
                        ' And 1 leaves 1 on the stack.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New LiteralParameter(14, 1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to mask the bit.", New ShortStackDataParameter(1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                    Case port Is hardwareInput.OverrideOutput
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override output", New LiteralParameter(13, 1)))
                    Case port Is hardwareInput.FaultOutput
                        ' Same flags word at literal 14, but shifted by 1, so bit 1 is isolated.
                        ' Example: flags 10 shifted right by 1 gives 5, and 5 And 1 leaves 1.
                        ' Flags 8 would give 4 And 1 = 0.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the hardware input", New LiteralParameter(14, 1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New ShortStackDataParameter(1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to mask the bit.", New ShortStackDataParameter(1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                    Case port Is hardwareInput.ReliabilityOutput
                        ' Reliability is read directly at literal 16, with no index push.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Hardware Input", New LiteralParameter(16, 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Emits code for a generic hardware output. The write ports and read ports each map to a
        ''' fixed device literal, with no element index pushed.
        ''' </summary>
        Private Sub GenerateGenericHardwareOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)
            Dim hardwareOutput As GenericShortStackHardwareOutput
            hardwareOutput = CType(node.Block, GenericShortStackHardwareOutput)

            If generationMode = InstructionGenerationMode.WriteValue Then
                Select Case True
                    ' The empty case matches NumberInput and stops the search, so writing it emits
                    ' no instructions.
                    Case port Is hardwareOutput.NumberInput
                    Case port Is hardwareOutput.InputInput
                        ' InputInput is written at literal 25, the same literal OutOutput reads
                        ' below.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Input value.", New LiteralParameter(25, 1)))
                    Case port Is hardwareOutput.OnForInput
                        ' The OnFor value is written at literal 58. TimeLeft is read from literal
                        ' 59.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the OnFor value.", New LiteralParameter(58, 1)))

                End Select
            Else
                Select Case True
                    Case port Is hardwareOutput.OutOutput
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Output value.", New LiteralParameter(25, 1)))
                    Case port Is hardwareOutput.PriorityOutput
                        ' Uses literal 88 directly, the literal the floating output reads after
                        ' pushing an index.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(88, 1)))
                    Case port Is hardwareOutput.TimeLeftOutput
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the TimeLeft value.", New LiteralParameter(59, 1)))
                    Case port Is hardwareOutput.OutOfServiceOutput
                        ' Same shift-by-3-and-mask sequence as the hardware input, applied to the
                        ' flags word at literal 26. The result on the stack is 0 or 1.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(26, 1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New ShortStackDataParameter(3)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to mask the bit.", New ShortStackDataParameter(1)))
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.BitwiseAnd, "Mask the bit."))
                    Case port Is hardwareOutput.OverrideSwitch
                        ' The override literals 111 and 110, and the effective output literal 112,
                        ' are shared with the floating output, but here they are read with no
                        ' index pushed first.
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(111, 1)))
                    Case port Is hardwareOutput.OverridePotentiometer
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(110, 1)))
                    Case port Is hardwareOutput.ReliabilityOutput
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Reliability of the Hardware Output", New LiteralParameter(28, 1)))
                    Case port Is hardwareOutput.EffectiveOutput
                        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(112, 1)))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Emits code for a generic floating output, covering only the position and open/close
        ''' state ports. There is no index push and no resource check, so no error is ever reported
        ''' from here.
        ''' </summary>
        Private Sub GenerateGenericFloatingOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)
            Dim genericFloatingOutput As GenericShortStackFloatingOutput
            ' node.Block is assigned without an explicit conversion, so this depends on the block
            ' already being a GenericShortStackHardwareOutput-style floating output type at run
            ' time.
            genericFloatingOutput = node.Block

            If generationMode = InstructionGenerationMode.WriteValue Then
                ' Position is written and read at literal 73, the same literal the indexed
                ' floating output uses after pushing its Index.
                If port Is genericFloatingOutput.PositionInput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the Position value.", New LiteralParameter(73, 1)))
                End If
            Else
                If port Is genericFloatingOutput.PositionOutput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Position value.", New LiteralParameter(73, 1)))
                ElseIf port Is genericFloatingOutput.CloseStateOutput Then
                    ' Close state is at literal 75 and open state at 74, matching the indexed
                    ' floating output but without the preceding index push.
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Close state.", New LiteralParameter(75, 1)))
                ElseIf port Is genericFloatingOutput.OpenStateOutput Then
                    Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Open state.", New LiteralParameter(74, 1)))
                End If
            End If
        End Sub

#End Region

#End Region

#End Region

#End Region

    End Class
End Namespace
