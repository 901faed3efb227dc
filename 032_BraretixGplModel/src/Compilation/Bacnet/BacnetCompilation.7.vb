' Emits stack-based BACnet instructions for internal actuator, null-test, device-info and
' light/sunblind module input blocks, and checks light and sunblind output blocks. Each Generate
' method is given a compilation node, a generation mode and the port being compiled. It casts
' node.Block to the block type it expects, matches the port by reference and appends instructions
' to m_Compiler.Output. Most device reads and writes first push an index operand and then emit a
' device instruction whose literal parameter selects the value. Missing resource selections are
' reported as critical errors at most once per block, using a Boolean compilation state keyed by
' that block.
Imports Braretix.Gpl.Compilation
Imports Braretix.Gpl.Controls
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Fox
Imports Braretix.Gpl.Model.Resources
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Utils

Namespace Compilation.Bacnet
	Partial Public Class BacnetCompilation

#Region "Members"
#End Region

#Region "Methods"

		''' <summary>
		''' Handles both directions for the internal actuator. WriteValue treats the port as one of
		''' its inputs and emits pop instructions. Every other mode treats the port as an output and
		''' emits PushDevice. In both directions the device instruction is preceded by the same
		''' pushed index, 6.
		''' </summary>
		Private Sub GenerateInternalActuator(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
			' DirectCast throws InvalidCastException if the block is of another type, so only
			' BacnetInternalActuator nodes may be routed here.
			Dim baNetInternalActuator = DirectCast(node.Block, BacnetInternalActuator)

			If generationMode = InstructionGenerationMode.WriteValue Then
				' Select Case True runs the first Case whose expression is True, so ports are
				' matched by reference identity. A port that matches no Case emits nothing.
				Select Case True
					Case port Is baNetInternalActuator.DamperCmdInput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						' Only the damper command is written with PopDeviceWithPriority; the other
						' inputs use plain PopDevice. Literal 78 is also the code the read path
						' uses for DamperCmdOutput.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDeviceWithPriority, "Write the damper cmd input", New LiteralParameter(78.0, 1)))
					Case port Is baNetInternalActuator.SpeedInput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the fast input", New LiteralParameter(81.0, 1)))
					Case port Is baNetInternalActuator.DirectionInput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Write the direction input", New LiteralParameter(82.0, 1)))
					Case port Is baNetInternalActuator.InitializeInput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PopDevice, "Initialize the damper", New LiteralParameter(109.0, 1)))
					' The priority input emits no instruction of its own. It only requires
					' DamperCmdInput to be physically connected, and otherwise attaches a critical
					' error to that port. No compilation-state flag guards this error, unlike the
					' resource checks further down.
					Case port Is baNetInternalActuator.PriorityInput
						If Not baNetInternalActuator.DamperCmdInput.IsConnectedPhysically() Then
							m_Compiler.Output.AddError(node.Block, Nothing, baNetInternalActuator.DamperCmdInput, node.Block.Document, "Damper Command port must also be connected when priority port is connected", ErrorSeverity.Critical)
						End If
				End Select
			Else
				' Reads mirror the writes: push index 6, then PushDevice with the literal of the
				' requested output, for example 90 for damper feedback and 91 for priority.
				Select Case True
					Case port Is baNetInternalActuator.DamperCmdOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the damper command output", New LiteralParameter(78.0, 1)))
					Case port Is baNetInternalActuator.DamperFeedbackOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the damper feedback output", New LiteralParameter(90.0, 1)))
					Case port Is baNetInternalActuator.OpeningOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the get open output", New LiteralParameter(79.0, 1)))
					Case port Is baNetInternalActuator.ClosingOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the get close output", New LiteralParameter(80.0, 1)))
					Case port Is baNetInternalActuator.PriorityOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 6 to specify the index of the input in the device.", New BacnetDataParameter(6.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(91.0, 1)))
				End Select
			End If
		End Sub
		''' <summary>
		''' Emits a single IsNull instruction, with no text or parameter, and only in ReadValue
		''' mode; every other mode emits nothing.
		''' </summary>
		Private Sub GenerateIsNull(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
			If generationMode = InstructionGenerationMode.ReadValue Then
				m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.IsNull))
			End If
		End Sub
		''' <summary>
		''' Works only in ReadValue mode. Most quantity outputs become compile-time constants taken
		''' from the project's device platform limits, so no device read is emitted for them. Scan
		''' time and MAC address are the values fetched from the device.
		''' </summary>
		Private Sub GenerateDeviceInfo(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
			Dim info = DirectCast(node.Block, BacnetDeviceInfo)

			If generationMode = InstructionGenerationMode.ReadValue Then

				Select Case True
					Case port Is info.InternalVariablesQuantityOutput
						' The platform's maximum resource count is baked into the code. For
						' example, a platform limit of 50 internal variables produces PushData 50
						' with the text "Push 50 to specify the maximum number of internal
						' variables."
						Dim length = info.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(InternalVariableResource))

						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & length & " to specify the maximum number of internal variables.", New BacnetDataParameter(length)))
					Case port Is info.AnalogValueQuantityOutput
						Dim length = info.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetAnalogValueResource))

						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & length & " to specify the maximum number of analog values.", New BacnetDataParameter(length)))
					Case port Is info.BinaryValueQuantityOutput
						Dim length = info.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetBinaryValueResource))

						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & length & " to specify the maximum number of binary values.", New BacnetDataParameter(length)))
					Case port Is info.MultiStateValueQuantityOutput
						Dim length = info.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetMultiStateValueResource))

						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & length & " to specify the maximum number of multi-state values.", New BacnetDataParameter(length)))
					Case port Is info.PidLoopQuantityOutput
						Dim length = info.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetPidResource))

						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & length & " to specify the maximum number of PIDs.", New BacnetDataParameter(length)))
					Case port Is info.OutputQuantityOutput
						Dim length = info.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))

						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & length & " to specify the maximum number of outputs.", New BacnetDataParameter(length)))
					Case port Is info.ScanTimeOutput
						' Scan time is read by a dedicated GetScanTime instruction instead of the
						' PushData/PushDevice pair used elsewhere in this method.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.GetScanTime, "Read code scan time", New LiteralParameter(2.0, 1)))
					Case port Is info.InputQuantityOutput
						Dim length = info.Project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetHardwareInputResource))

						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & length & " to specify the maximum number of inputs.", New BacnetDataParameter(length)))
					Case port Is info.MacAddressOutput
						' Exporting the mac address of the device.
						' We need to pick up the proper Register in the SceneManager.
						' The look-up is based on the name though...

						Dim sceneManager = New SmartVueSceneManager
						' Find takes a filter expression on the register's Name.Value. The lookup
						' depends on the default register set holding a register with exactly that
						' name, because the result is used without a check.
						Dim register = sceneManager.DefaultRegisters.Find("Name.Value=""MAC Address""")

						' The register's ValueSelect becomes the index operand, and the following
						' PushDevice with literal 83 reads the value at that index.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & register.ValueSelect & " to specify the SmartVue register index to read the " & register.Name.Value, New BacnetDataParameter(register.ValueSelect)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the MAC Address output value.", New LiteralParameter(83.0, 1)))
				End Select
			End If
		End Sub
		''' <summary>
		''' Resolves the selected module input resource and packs its module and input numbers into
		''' a single index. It then emits the read, or the status-flag bit extraction, that the
		''' requested output port needs.
		''' </summary>
		Private Sub GenerateLightSunblindInput(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
			Dim input = DirectCast(node.Block, BacnetLightSunblindModuleInput)

			' DirectCast of Nothing yields Nothing, so an unselected resource reaches the check
			' below without an exception. A resource of any other type throws.
			Dim resource = DirectCast(input.IndexProperty.Resource, BacnetLightAndSunblindModuleInputResource)

			' When no resource is selected, both values stay at their default of 0 and
			' instructions are still emitted with them after the error is reported.
			Dim dataValue As Integer
			Dim index As Integer

			If resource IsNot Nothing Then
				' The module number minus one goes in the high 16 bits and the input number minus
				' one in the low 16 bits. The shift is done in Long and then narrowed by CInt. For
				' example, module 3 and input 5 give (2 << 16) Or 4 = 131076.
				dataValue = CInt((CLng(resource.ModuleNumber.Value - 1) << 16) Or CLng(resource.InputNumber.Value - 1))
				index = resource.Index
			Else
				' The per-block Boolean state makes sure the error is added at most once per
				' block, no matter how many times this method is called for that block's ports.
				If Not m_Compiler.GetCompilationState(Of Boolean)(input) Then
					m_Compiler.SetCompilationState(Of Boolean)(input, True)
					m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "A valid light and sunblind input must be selected.", ErrorSeverity.Critical)
				End If
			End If

			' Every mode except WriteValue is handled as a read. Since this block only exposes
			' outputs here, write mode emits nothing.
			If generationMode <> InstructionGenerationMode.WriteValue Then
				Select Case True
					Case port Is input.OutputOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & dataValue & " to specify the index of the element to read.", New BacnetDataParameter(dataValue)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the LightAndSunblind module input", New LiteralParameter(165.0, 1)))
					Case port Is input.NumberOutput
						' The Number output needs no device access. It pushes the resource's
						' zero-based Index plus one as a constant, so Index 0 pushes 1, and a
						' missing resource also pushes 1.
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & (index + 1) & " to specify the index for the Number output.", New BacnetDataParameter(index + 1)))
					' Fault is bit 1 of the status flags: shift right by 1, then AND with 1. For
					' example, flags 10 (binary 1010) shift to 5, and 5 And 1 gives 1.
					Case port Is input.FaultOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & dataValue & " to specify the index of the element to read.", New BacnetDataParameter(dataValue)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the LightAndSunblind module input", New LiteralParameter(166.0, 1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 1 & " to specify the number of bits to shift.", New BacnetDataParameter(1.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
					' Out-of-service is bit 3 of the same flags word: the same steps with a shift
					' of 3. For example, flags 10 shift to 1, and 1 And 1 gives 1.
					Case port Is input.OutOfServiceOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & dataValue & " to specify the index of the element to read.", New BacnetDataParameter(dataValue)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the StatusFlags of the LightAndSunblind module input", New LiteralParameter(166.0, 1)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & 3 & " to specify the number of bits to shift.", New BacnetDataParameter(3.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push 1 to mask the bit.", New BacnetDataParameter(1.0)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.BitwiseAnd, "Mask the bit."))
					' Reliability is left on the stack exactly as read, with no shift or mask,
					' unlike the two flag outputs above.
					Case port Is input.ReliabilityOutput
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushData, "Push " & dataValue & " to specify the index of the element to read.", New BacnetDataParameter(dataValue)))
						m_Compiler.Output.AddCodeInstruction(New BacnetInstruction(BacnetInstructionCode.PushDevice, "Read the Reliability of the LightAndSunblind module input", New LiteralParameter(168.0, 1)))
				End Select
			End If
		End Sub
		''' <summary>
		''' Reports a missing light resource once per block through the compilation-state flag. It
		''' then always runs the shared connection check, so connection errors are reported even
		''' when the resource is missing.
		''' </summary>
		Private Sub VerifyLightOutput(compiler As StackBasedCodeCompiler, block As Block)
			Dim light = DirectCast(block, BacnetLightOutput)
			Dim resource = light.IndexProperty.Resource

			If resource Is Nothing Then
				If Not m_Compiler.GetCompilationState(Of Boolean)(light) Then
					m_Compiler.SetCompilationState(Of Boolean)(light, True)
					m_Compiler.Output.AddError(light, Nothing, Nothing, light.Document, "A valid light output must be selected.", ErrorSeverity.Critical)
				End If
			End If

			m_Compiler.VerifyBlockConnections(compiler, block)
		End Sub
		''' <summary>
		''' Follows the same pattern for sunblind outputs. The flag is keyed by the block, so each
		''' sunblind block reports its own missing resource once, independently of the other blocks.
		''' </summary>
		Private Sub VerifySunblindOutput(compiler As StackBasedCodeCompiler, block As Block)
			Dim sunblind = DirectCast(block, BacnetSunblindOutput)
			Dim resource = sunblind.IndexProperty.Resource

			If resource Is Nothing Then
				If Not m_Compiler.GetCompilationState(Of Boolean)(sunblind) Then
					m_Compiler.SetCompilationState(Of Boolean)(sunblind, True)
					m_Compiler.Output.AddError(sunblind, Nothing, Nothing, sunblind.Document, "A valid sunblind output must be selected.", ErrorSeverity.Critical)
				End If
			End If

			m_Compiler.VerifyBlockConnections(compiler, block)
		End Sub

#End Region

	End Class
End Namespace
