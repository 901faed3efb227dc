' Turns BACnet hardware input and hardware output blocks into instructions for a stack-based
' device program, appending them to m_Compiler.Output. Each method casts the node's block to its
' concrete type and then branches on the generation mode. In WriteValue mode it emits a store of
' the value into a device property of the element named by the block's Index. In any other mode it
' emits a read that leaves one value on the stack. The port is matched by reference with Select
' Case True, and the same index-then-device-property pattern repeats across cases, with
' shift-and-mask steps added for single status-flag bits.
#Region "Imports "

Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.Bacnet

#End Region

Namespace Compilation.Bacnet
	Partial Public Class BacnetCompilation

#Region " Private declarations "

#Region " Input "

		''' <summary>
		''' The node's block must be a BacnetHardwareInput, or the DirectCast throws
		''' InvalidCastException. The port decides which property is touched; a port that matches no
		''' case emits nothing and reports no error.
		''' </summary>
		Private Sub GenerateHardwareInput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
			Dim hardwareInput As BacnetHardwareInput = DirectCast(node.Block, BacnetHardwareInput)

			' WriteValue handles ports that feed data into the block. Only the index is pushed
			' before the PopDevice, so the value being written must already sit on the stack
			' beneath it.
			If generationMode = InstructionGenerationMode.WriteValue Then

				' Select Case True runs the first Case whose expression is True. Because ports are
				' compared with Is (reference identity), the port must be the very object exposed
				' by this block, not an equal copy.
				Select Case True
					Case port Is hardwareInput.ClrPulse
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the ClearPulse Input", New LiteralParameter(12, 1)))
					' Both alarm ports share one write to the same literal property, so whichever
					' of them is connected writes into the same slot.
					Case port Is hardwareInput.AlarmValue, port Is hardwareInput.AlarmSetpoint
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the AlarmValue/AlarmSetpoint Input", New LiteralParameter(113, 1)))
				End Select
			Else
				' Every read pushes the element index first. PushDevice then combines it with the
				' literal property parameter and leaves the property value on the stack for the
				' consuming block.
				Select Case True
					Case port Is hardwareInput.OutOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the hardware input", New LiteralParameter(12, 1)))
					Case port Is hardwareInput.OverrideOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the override output", New LiteralParameter(13, 1)))
					' NumberOutput reads nothing from the device. It pushes a constant that comes
					' from the resource bound to IndexProperty, which must be a
					' BacnetHardwareInputResource or the cast fails.
					Case port Is hardwareInput.NumberOutput
						Dim resource As BacnetHardwareInputResource = DirectCast(hardwareInput.IndexProperty.Resource, BacnetHardwareInputResource)
						' In the message text, + binds tighter than &, so Index is incremented
						' before concatenation; for Index 4 the text reads "Push 5". The pushed
						' value itself is whatever GetRelativeIndexAndOffset returns.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index + 1 & " to specify the index for the Number output.", New BacnetDataParameter(resource.GetRelativeIndexAndOffset())))
					Case port Is hardwareInput.ReliabilityOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the Hardware Input", New LiteralParameter(16, 1)))
					' The status-flag ports (OutOfService, Fault, InAlarm) all read the same flags
					' word and differ only in the shift count. The flags are shifted right and
					' ANDed with 1 to isolate one bit as 0 or 1.
					Case port Is hardwareInput.OutOfServiceOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New LiteralParameter(14, 1)))
						' Worked example: with a flags value of 10 (binary 1010), shifting by 3
						' gives 1, and 1 AND 1 gives 1, so OutOfService yields 1.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
					' Same flags word, shifted by 1. For flags 10, the shift gives 5 (binary 101)
					' and the AND gives 1.
					Case port Is hardwareInput.FaultOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New LiteralParameter(14, 1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
					Case port Is hardwareInput.InAlarm
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareInput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareInput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Input", New LiteralParameter(14, 1)))
						' A shift of 0 leaves the flags unchanged, so only the AND acts. For flags
						' 10 the result is 0, because the lowest bit is clear.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New BacnetDataParameter(0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
				End Select
			End If
		End Sub

#End Region

#Region " Output "

		''' <summary>
		''' This mirrors GenerateHardwareInput for BacnetHardwareOutput blocks and uses different
		''' literal properties. It adds priority-aware writes and a connection check for the
		''' priority port.
		''' </summary>
		Private Sub GenerateHardwareOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
			Dim hardwareOutput As BacnetHardwareOutput = DirectCast(node.Block, BacnetHardwareOutput)

			' Writes here go through PopDeviceWithPriority for Input and OnFor, so a priority
			' value is consumed along with the data value. Alarm and feedback writes use plain
			' PopDevice.
			If generationMode = InstructionGenerationMode.WriteValue Then

				Select Case True
					' The Input value is written to the same literal property (25) that OutOutput
					' reads in the other branch.
					Case port Is hardwareOutput.InputInput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to write.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the Input value.", New LiteralParameter(25, 1)))
					Case port Is hardwareOutput.OnForInput
						' When Input is also connected, the stack-top value is duplicated and the
						' copy moved two slots down, which the instruction text describes as the
						' priority's position for the Input write. The copy keeps a priority
						' available for that write after this OnFor write consumes one. Without an
						' Input connection, no copy is made.
						If hardwareOutput.IsInputConnected() Then
							' Stack-pointer offset 0 addresses the current top, so this Push
							' duplicates it. The Move then copies from offset 0 to offset 2, after
							' the index and value positions.
							m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Push, "Push the priority on stack", m_Compiler.CreateStackPointerParameter(0)))
							m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.Move, "Move priority for input in correct position", m_Compiler.CreateStackPointerParameter(0), m_Compiler.CreateStackPointerParameter(2)))
						End If
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to write.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the OnFor value.", New LiteralParameter(58, 1)))
					' PriorityInput emits no instruction of its own; the priority is consumed by
					' the PopDeviceWithPriority of the Input or OnFor write. This case only checks
					' that such a write exists and otherwise records a Critical error.
					Case port Is hardwareOutput.PriorityInput
						' Which companion is required depends on whether the block has an OnFor
						' port. With OnFor, Input or OnFor must be connected; without it, Input
						' alone must be.
						If hardwareOutput.IsOnForPortExist() Then
							If Not hardwareOutput.IsInputOrOnForConnected() Then
								' The error is attached to the InputInput port rather than to the
								' priority port, so the editor points the user at the port that
								' needs a connection.
								m_Compiler.Output.AddError(node.Block, Nothing, hardwareOutput.InputInput, node.Block.Document, "Input or OnFor port must also be connected when priority port is connected", ErrorSeverity.Critical)
							End If
						Else
							If Not hardwareOutput.IsInputConnected() Then
								m_Compiler.Output.AddError(node.Block, Nothing, hardwareOutput.InputInput, node.Block.Document, "Input port must also be connected when priority port is connected", ErrorSeverity.Critical)
							End If
						End If
					' AlarmSetpoint and Feedback share a single write to literal property 118, the
					' same as the alarm pair on the input block.
					Case port Is hardwareOutput.AlarmSetpoint, port Is hardwareOutput.Feedback
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the AlarmValue Input", New LiteralParameter(118, 1)))
				End Select
			Else

				' Each read leaves exactly one value on the stack: the index push is consumed by
				' PushDevice, which pushes the property value in its place.
				Select Case True
					Case port Is hardwareOutput.OutOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Output value.", New LiteralParameter(25, 1)))
					Case port Is hardwareOutput.TimeLeftOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the TimeLeft value.", New LiteralParameter(59, 1)))
					' As on the input block, NumberOutput pushes a resource-derived constant and
					' reads no device property. IndexProperty.Resource must be a
					' BacnetHardwareOutputResource.
					Case port Is hardwareOutput.NumberOutput
						Dim resource As BacnetHardwareOutputResource = DirectCast(hardwareOutput.IndexProperty.Resource, BacnetHardwareOutputResource)
						' The text shows Index + 1 computed before concatenation, for example
						' "Push 8" when Index is 7. The data parameter holds
						' GetRelativeIndexAndOffset's result instead.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index + 1 & " to specify the index for the Number output.", New BacnetDataParameter(resource.GetRelativeIndexAndOffset())))
					' Output status flags come from literal property 26, not 14 as on inputs. The
					' shift counts match the input block: 3 for OutOfService, 1 for Fault and 0
					' for InAlarm.
					Case port Is hardwareOutput.OutOfServiceOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(26, 1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
					' Reliability is pushed as read, with no bit extraction, unlike the
					' status-flag ports.
					Case port Is hardwareOutput.ReliabilityOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the Hardware Output", New LiteralParameter(28, 1)))
					' Fault takes bit 1 of the flags. For flags 6 (binary 110), shifting by 1
					' gives 3, and 3 AND 1 gives 1.
					Case port Is hardwareOutput.FaultOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(26, 1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
					' PriorityOutput reads literal property 88 and involves no stack juggling,
					' unlike the priority handling on the write side.
					Case port Is hardwareOutput.PriorityOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(88, 1)))
					' The override switch, override potentiometer and effective output ports each
					' map to their own literal property (111, 110, 112) through the same
					' two-instruction read.
					Case port Is hardwareOutput.OverrideSwitch
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the override switch", New LiteralParameter(111, 1)))
					Case port Is hardwareOutput.OverridePotentiometer
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the override potentiometer", New LiteralParameter(110, 1)))
					Case port Is hardwareOutput.EffectiveOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the effective output value", New LiteralParameter(112, 1)))
					Case port Is hardwareOutput.InAlarm
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & hardwareOutput.Index & " to specify the index of the element to read.", New BacnetDataParameter(hardwareOutput.Index)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New LiteralParameter(26, 1)))
						' With a shift of 0 the AND alone isolates bit 0. For flags 6 (binary
						' 110), 6 AND 1 gives 0, so InAlarm reads 0.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 0 & " to specify the number of bits to shift.", New BacnetDataParameter(0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
				End Select
			End If
		End Sub

#End Region

#End Region

	End Class
End Namespace
