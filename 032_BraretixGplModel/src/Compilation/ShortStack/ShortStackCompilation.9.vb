' Emits ShortStack instructions for generic memory-element, network-variable and LonMark object
' blocks, one port at a time, into the shared m_Compiler output. Each generator receives a
' compilation node, a generation mode and a port, and adds instructions only for the mode and port
' combinations it recognises. For any other combination it emits nothing. The writers choose
' between a priority pop and a plain pop, or drop an unused Number value, depending on which
' inputs are physically connected. The LonMark generator pushes field, profile and object indices
' before a read or write instruction that carries how many values were pushed.
Option Strict Off

Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.CustomInfo
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Compilation.StackBased.InstructionParameters
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation.ShortStack.Math
Imports Braretix.Shared
Imports RALNEZO.Network.Data.Bacnet
Imports Braretix.Network.Model.Bacnet.Data
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Api

Namespace Compilation.ShortStack

	Partial Public Class ShortStackCompilation

#Region "Fields"

#End Region

#Region "Generic Memory Element Reader/Writer"

		''' <summary>
		''' Generates the generic Memory Element value reader assembler code.
		''' </summary>
		''' <param name="codeCompiler">The current code compiler.</param>
		''' <param name="node">The compilation node associated to the current block to process.</param>
		''' <param name="generationMode">Current generation mode.</param>
		''' <param name="port">The port to process.</param>
		Private Sub GenerateGenericValueReader(ByVal codeCompiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
			' node.Block must be a GenericMemoryElementReader. Option Strict Off converts it
			' implicitly here, and the conversion throws if the block is of another type.
			Dim reader As GenericMemoryElementReader = node.Block

			' Code is produced only for the output port in ReadValue mode: a single PushDevice
			' carrying the reader's MemoryElement. Any other mode or port emits nothing.
			If generationMode = InstructionGenerationMode.ReadValue AndAlso port Is reader.OutOutput Then
				' PUSH_DEVICE 0xFF
				m_Compiler.Output.AddCodeInstruction(
					New ShortStackInstruction(
					ShortStackInstructionCode.PushDevice,
					String.Concat("Read the ", reader.Name, " output value."),
					New LiteralParameter(reader.MemoryElement, 1)
				   )
				)
			End If
		End Sub

		''' <summary>
		''' Generates the generic Memory Element value writer assembler code.
		''' </summary>
		''' <param name="codeCompiler">The current code compiler.</param>
		''' <param name="node">The compilation node associated to the current block to process.</param>
		''' <param name="generationMode">Current generation mode.</param>
		''' <param name="port">The port to process.</param>
		Private Sub GenerateGenericValueWriter(ByVal codeCompiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
			' Nothing is emitted outside WriteValue mode, so the block is converted only when code
			' will actually be generated.
			If generationMode = InstructionGenerationMode.WriteValue Then
				Dim writer As GenericMemoryElementWriter = node.Block

				If port Is writer.InputInput Then
					' When the Priority input is wired, the priority-aware pop is used; otherwise
					' a plain PopDevice writes to the same MemoryElement.
					If writer.PriorityInput.IsConnectedPhysically() Then
						' POP_DEVICE_PRIORITY 0xFF
						m_Compiler.Output.AddCodeInstruction(
							New ShortStackInstruction(
							ShortStackInstructionCode.PopDeviceWithPriority,
							String.Concat("Write the ", writer.Name, " input value."),
							New LiteralParameter(writer.MemoryElement, 1)
						   )
						)
					Else
						' POP_DEVICE 0xFF
						m_Compiler.Output.AddCodeInstruction(
							New ShortStackInstruction(
							ShortStackInstructionCode.PopDevice,
							String.Concat("Write the ", writer.Name, " input value."),
							New LiteralParameter(writer.MemoryElement, 1)
						   )
						)
					End If
				ElseIf port Is writer.NumberInput _
				  AndAlso Not writer.InputInput.IsConnectedPhysically() _
				  AndAlso Not writer.PriorityInput.IsConnectedPhysically() Then
					' The Number input's value is discarded only when neither Input nor Priority
					' is physically connected. If either one is wired, no Drop is emitted for this
					' port.
					m_Compiler.Output.AddCodeInstruction(
						New ShortStackInstruction(
						ShortStackInstructionCode.Drop,
						String.Concat("Drop the unused input Number."),
						New LiteralParameter(0, 1)
					   )
					)
				End If
			End If
		End Sub

#End Region

#Region "Generic Network Variable Value Reader/Writer"

		''' <summary>
		''' In ReadValue mode this emits one PushMultiple that reads two fields from either the
		''' network variable input block or the output block. Other modes add nothing.
		''' </summary>
		Private Sub GenerateGenericNetworkVariableValueReader(ByVal codeCompiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
			If generationMode = InstructionGenerationMode.ReadValue Then
				' A MemoryElement equal to 112 selects NetworkVariableInput, and any other value
				' selects NetworkVariableOutput. IIf returns Object, which is converted back to
				' the enum under Option Strict Off.
				Dim block As ShortStackMultiParametersInstructions = IIf(CType(node.Block, GenericNetworkVariableMemoryElementReader).MemoryElement = 112,
																	  ShortStackMultiParametersInstructions.NetworkVariableInput,
																	  ShortStackMultiParametersInstructions.NetworkVariableOutput)
				Dim blockParam As New LiteralParameter(block, 1)
				' The field count is fixed at 2 whatever the port is; the port only changes the
				' instruction's comment text.
				Dim numOfFieldsParam As New LiteralParameter(2, 1)

				m_Compiler.Output.AddCodeInstruction(
				   New ShortStackInstruction(
					   ShortStackInstructionCode.PushMultiple,
					   "Read the nv field '" & port.Name & "'",
					   blockParam, numOfFieldsParam
				   )
				)
			End If
		End Sub

		''' <summary>
		''' Writer counterpart of the reader above. In WriteValue mode it pops the fields for the
		''' Input port, or drops an unused Number value.
		''' </summary>
		Private Sub GenerateGenericNetworkVariableValueWriter(ByVal codeCompiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
			If generationMode = InstructionGenerationMode.WriteValue Then
				Dim writer As GenericNetworkVariableMemoryElementWriter = node.Block

				' Select Case True runs the first Case whose port test is true. A port that
				' matches neither case emits nothing.
				Select Case True
					' Unlike the memory element writer, the Input port always uses PopMultiple
					' here, whether or not the Priority input is connected.
					Case port Is writer.InputInput
						' This is the same 112 test as in the reader, so a read and a write of one
						' MemoryElement address the same block.
						Dim block As ShortStackMultiParametersInstructions = IIf(writer.MemoryElement = 112,
																			  ShortStackMultiParametersInstructions.NetworkVariableInput,
																			  ShortStackMultiParametersInstructions.NetworkVariableOutput)
						Dim blockParam As New LiteralParameter(block, 1)
						Dim numOfFieldsParam As New LiteralParameter(2, 1)

						m_Compiler.Output.AddCodeInstruction(
							   New ShortStackInstruction(
								   ShortStackInstructionCode.PopMultiple,
								   "Write the nv field '" & port.Name & "'",
								   blockParam, numOfFieldsParam
							   )
						)
					Case port Is writer.NumberInput
						' Same rule as the memory element writer: the Number value is dropped only
						' if neither Input nor Priority is connected.
						If Not writer.InputInput.IsConnectedPhysically() AndAlso Not writer.PriorityInput.IsConnectedPhysically Then
							m_Compiler.Output.AddCodeInstruction(
								New ShortStackInstruction(
								ShortStackInstructionCode.Drop,
								String.Concat("Drop the unused input Number."),
								New LiteralParameter(0, 1)
							   )
							)
						End If
				End Select
			End If
		End Sub

#End Region

#Region "Generic LonMark Object Reader/Writer"

		''' <summary>
		''' Emits a LonMark object read or write for one port, in any generation mode. The port's
		''' direction decides which of the two is emitted.
		''' </summary>
		Private Sub GenerateGenericLonMarkObject(ByVal codeCompiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
			' An inactive resource of the ShortStack LonMark type is created only to ask whether
			' the controller supports this block's object.
			Dim lonMarkObjectResource = CType(node.Block.Project.ResourceManager.CreateInactiveResource(GetType(ShortStackGenericLonMarkObjectResource), 0), ShortStackGenericLonMarkObjectResource)

			If Not lonMarkObjectResource.IsLonMarkObjectSupported(node.Block) Then
				' The Boolean compilation state records that the unsupported-object error was
				' already reported. Because this method runs once per port, the flag keeps the
				' error to a single report per block.
				If Not Compiler.GetCompilationState(Of Boolean)(node.Block) Then
					m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, String.Format("The controller doesn't support this LonMark object '{0}' (block '{1}').", CType(node.Block, ShortStackGenericLonMarkObject).LonMarkObjectName, node.Block.Name), ErrorSeverity.Critical)
					Compiler.SetCompilationState(node.Block, True)
				End If
				' No instructions are emitted for an unsupported object, whether or not the error
				' was reported on this call.
				Return
			End If

			Dim info As PortInfo = CType(node.Block, ShortStackGenericLonMarkObject).GetPortInfo(port)

			' A port the block does not know yields a critical error and no code. Unlike the
			' support check above, this error is reported on every call.
			If info Is Nothing Then
				m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, String.Format("The block '{0}' doesn't contains this port '{1}'.", node.Block.Name, port.Name), ErrorSeverity.Critical)
				Return
			End If

			Dim prefix As String = If(TypeOf port Is InputPort, "Write", "Read")
			' paramCount starts at 2 for the profile and object indices, which are always pushed.
			' It rises to 3 when a field index is pushed first.
			Dim paramCount As Integer = 2

			''''''''''''''''''''''''''''
			' Check if we use a configuration structure {Index} >> index
			' PUSH_DATA {Field Index}
			''''''''''''''''''''''''''''
			If info.FieldIndex >= 0 Then
				m_Compiler.Output.AddCodeInstruction(
					New ShortStackInstruction(
						ShortStackInstructionCode.PushData,
						String.Format("Push {0} to specify the index of the field ({2}) to {1}.", info.FieldIndex, prefix.ToLower(), port.DisplayName),
						New ShortStackDataParameter(info.FieldIndex)
					   )
				)
				' For example, FieldIndex 0 pushes three values (field 0, profile, object), giving
				' a paramCount of 3. FieldIndex -1 skips this push and leaves paramCount at 2.
				paramCount += 1
			End If

			''''''''''''''''''''''''''''
			' PUSH_DATA {Profile Index}
			''''''''''''''''''''''''''''
			m_Compiler.Output.AddCodeInstruction(
				New ShortStackInstruction(
					ShortStackInstructionCode.PushData,
					String.Format("Push {0} to specify the index of the element to {1} ({2}).", info.ProfileIndex, prefix.ToLower(), info.ProfileName),
					New ShortStackDataParameter(info.ProfileIndex)
				   )
			)

			''''''''''''''''''''''''''''
			' PUSH_DATA {Object Index}
			''''''''''''''''''''''''''''
			m_Compiler.Output.AddCodeInstruction(
				New ShortStackInstruction(
					ShortStackInstructionCode.PushData,
					String.Format("Push {0} to specify the index of the element's object to {1} ({2}).", info.ProfileLonMarkObject.Index, prefix.ToLower(), info.ProfileLonMarkObject.Name),
					New ShortStackDataParameter(info.ProfileLonMarkObject.Index)
				   )
			)

			''''''''''''''''''''''''''''
			' READ_LONMARK_OBJECT / WRITE_LONMARK_OBJECT
			''''''''''''''''''''''''''''
			Dim instructionCode As ShortStackInstructionCode = If(TypeOf port Is InputPort, ShortStackInstructionCode.WriteLonMarkObject, ShortStackInstructionCode.ReadLonMarkObject)

			' The final instruction carries the IO instruction and paramCount. paramCount equals
			' the number of PushData instructions just emitted, which came in the order field,
			' profile, object.
			m_Compiler.Output.AddCodeInstruction(
				New ShortStackInstruction(
					instructionCode,
					String.Format("{2} {0} {1} with instructions IO {3} and code {4}.", node.Block.Name, port.DisplayName, prefix, info.IOInstruction.ToString(), instructionCode.ToString()),
					New LiteralParameter(info.IOInstruction, 1),
					New LiteralParameter(paramCount, 1)
				   )
			)
		End Sub

#End Region

	End Class

End Namespace
