' Emits ShortStack instructions for two Mobile-specific block types whenever the stack-based
' compiler needs a value written to or read from one of their ports, and is compiled only when the
' SHORTSTACK symbol equals 1. Each generator casts node.Block to its block type, chooses by
' generationMode, and appends a short sequence to m_Compiler.Output. That sequence is one or more
' index values pushed with PushData, followed by a single instruction that moves the value. For
' the space comfort controller the sequence depends on which port object is involved; for the
' differential pressure block it depends only on the mode. Because both append to the same shared
' output, their instructions land in call order after whatever the compiler has already emitted.
#If SHORTSTACK = 1 Then
Imports Braretix.Gpl.Model.Compilation.StackBased

Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports RALNEZO.Gpl.Info.ShortStack
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Compilation

Namespace Compilation.ShortStack
	Partial Public Class ShortStackCompilation
		''' <summary>
		''' Both generators add their instructions to m_Compiler.Output. This field must be set
		''' before either runs, or the first access throws a NullReferenceException.
		''' </summary>
		' m_Compiler is declared in ShortStackCompilation.vb

#Region "Shortstack Mobile specific blocks"

		''' <summary>
		''' Maps one port of the space comfort controller to an indexed access. WriteValue matches
		''' the block's input ports and ends in PopMultiple; every other mode matches its output
		''' ports and ends in PushMultiple. A port that matches none of the cases in the chosen
		''' branch emits no instruction and raises no error, so the caller gets no signal that
		''' nothing was generated.
		''' </summary>
		Private Sub GenerateSpaceComfortController(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
			' The block is converted from node.Block without a check, so only nodes whose block is
			' a ShortStackSpaceComfortController may be routed here; a block of another type fails
			' the conversion at run time.
			Dim ssblock As ShortStackSpaceComfortController = node.Block

			' Only WriteValue is singled out, so ReadValue and any other mode all take the read
			' branch.
			Select Case generationMode
				Case InstructionGenerationMode.WriteValue
					' Each Case compares references with Is, so the port must be the very object
					' held by the block's property, not an equal copy; the first matching case
					' wins and the rest are skipped.
					Select Case True
						' Scalar element: the code pushes a single index, element 0, and then
						' emits PopMultiple with literals 4 and 1. In every case in this method
						' the second literal equals the number of index values pushed just before
						' it (1 here, 2 in the field cases).
						Case port Is ssblock.NviSpaceTempInput
							'write to nvi
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 0 to specify the index of the element to write (nviSpaceTemp).", New ShortStackDataParameter(0)))
							Dim ind As LiteralParameter = New LiteralParameter(4, 1)
							Dim nb As LiteralParameter = New LiteralParameter(1, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller nviSpaceTemp.", ind, nb))
							Return
						' Same shape as the nviSpaceTemp case, but with literal 5 instead of 4.
						' The field cases below also use literal 5, with element 1 instead of
						' element 0.
						Case port Is ssblock.NvoSpaceTempInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 0 to specify the index of the element to write (nvoSpaceTemp).", New ShortStackDataParameter(0)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(1, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller nviSpaceTemp.", ind, nb))
							Return
						' Field cases push two indexes, the field index first and then element 1,
						' followed by PopMultiple with literals 5 and 2. For example,
						' UnitHeatOutputSecondaryInput pushes 2 and then 1, so field 2 sits under
						' element 1 when PopMultiple 5, 2 is emitted.
						Case port Is ssblock.UnitModeInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 0 & " to specify the index of the field to write.", New ShortStackDataParameter(0)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller Unit Mode.", ind, nb))
							Return
						' Field indexes run from 0 to 6 in case order: Mode 0, Heat Primary 1,
						' Heat Secondary 2, Cool 3, Econ 4, Fan 5, In Alarm 6. A new field would
						' take the next index with the same element 1 push and literals 5 and 2.
						Case port Is ssblock.UnitHeatOutputPrimaryInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to specify the index of the field to write.", New ShortStackDataParameter(1)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller Unit Heat Output Primary.", ind, nb))
							Return
						Case port Is ssblock.UnitHeatOutputSecondaryInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 2 & " to specify the index of the field to write.", New ShortStackDataParameter(2)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller Unit Heat Output Secondary.", ind, nb))
							Return
						Case port Is ssblock.UnitCoolOutputInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the index of the field to write.", New ShortStackDataParameter(3)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller Unit Cool Output.", ind, nb))
							Return
						Case port Is ssblock.UnitEconOutputInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 4 & " to specify the index of the field to write.", New ShortStackDataParameter(4)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller Unit Econ Output.", ind, nb))
							Return
						Case port Is ssblock.UnitFanOutputInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 5 & " to specify the index of the field to write.", New ShortStackDataParameter(5)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller Unit Fan Output.", ind, nb))
							Return
						' This last case has no Return, but the End Select that follows leads
						' straight to the end of the Sub, so it behaves the same as the cases that
						' return.
						Case port Is ssblock.UnitInAlarmInput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 6 & " to specify the index of the field to write.", New ShortStackDataParameter(6)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the space comfort controller Unit In Alarm Output.", ind, nb))
					End Select
				' The read branch mirrors the write branch index for index. It uses the same
				' pushes and the same literals, matches output ports instead of input ports, and
				' emits PushMultiple instead of PopMultiple. Whenever an index or literal changes
				' on one side, the other side must change with it, or reads and writes will
				' address different locations.
				Case Else
					Select Case True
						' Reads element 0 under literals 4 and 1, the same location the
						' nviSpaceTemp write case addresses.
						Case port Is ssblock.NviSpaceTempOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 0 to specify the index of the element to read (nviSpaceTemp).", New ShortStackDataParameter(0)))
							Dim ind As LiteralParameter = New LiteralParameter(4, 1)
							Dim nb As LiteralParameter = New LiteralParameter(1, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller nviSpaceTemp.", ind, nb))
							Return
						' Reads element 0 under literals 5 and 1, matching the nvoSpaceTemp write
						' case.
						Case port Is ssblock.NvoSpaceTempOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 0 to specify the index of the element to read (nvoSpaceTemp).", New ShortStackDataParameter(0)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(1, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller nviSpaceTemp.", ind, nb))
							Return
						' As on the write side, the field index is pushed before element 1, and
						' only then comes PushMultiple 5, 2. Swapping the two pushes would change
						' the order the instruction receives them in.
						Case port Is ssblock.UnitModeOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 0 & " to specify the index of the field to read.", New ShortStackDataParameter(0)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to read (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller Unit Mode.", ind, nb))
							Return
						Case port Is ssblock.UnitHeatOutputPrimaryOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 1 & " to specify the index of the field to read.", New ShortStackDataParameter(1)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to read (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller Unit Heat Output Primary.", ind, nb))
							Return
						Case port Is ssblock.UnitHeatOutputSecondaryOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 2 & " to specify the index of the field to read.", New ShortStackDataParameter(2)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to read (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller Unit Heat Output Secondary.", ind, nb))
							Return
						' Pushes field 3 and element 1 with literals 5 and 2, the same location
						' the Unit Cool write case uses.
						Case port Is ssblock.UnitCoolOutputOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 3 & " to specify the index of the field to write.", New ShortStackDataParameter(3)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to write (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller Unit Cool Output.", ind, nb))
							Return
						Case port Is ssblock.UnitEconOutputOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 4 & " to specify the index of the field to read.", New ShortStackDataParameter(4)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to read (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller Unit Econ Output.", ind, nb))
							Return
						Case port Is ssblock.UnitFanOutputOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 5 & " to specify the index of the field to read.", New ShortStackDataParameter(5)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to read (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller Unit Fan Output.", ind, nb))
							Return
						' Field 6 is the last field handled. A port not matched by this or any
						' earlier case leaves the output unchanged.
						Case port Is ssblock.UnitInAlarmOutput
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & 6 & " to specify the index of the field to read.", New ShortStackDataParameter(6)))
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 1 to specify the index of the element to read (Unit Status).", New ShortStackDataParameter(1)))
							Dim ind As LiteralParameter = New LiteralParameter(5, 1)
							Dim nb As LiteralParameter = New LiteralParameter(2, 1)
							m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the space comfort controller Unit In Alarm Output.", ind, nb))
							Return
					End Select
			End Select
		End Sub

		''' <summary>
		''' The port is never examined here, so the mode alone decides what is emitted. WriteValue
		''' pushes 4 and emits PopDevice with literal 76; ReadValue pushes 4 and emits PushDevice
		''' with literal 77. Any other mode emits nothing, because this Select has no Case Else.
		''' </summary>
		Private Sub GenerateDiffPressure(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
			' Like the controller generator, this relies on node.Block being a
			' ShortStackDiffPressure; any other block type fails the conversion at run time.
			Dim ssblock As ShortStackDiffPressure = node.Block

			Select Case generationMode
				' Both branches share device input index 4 and differ only in the device
				' instruction and its literal. A change to the index must therefore be made in
				' both branches.
				Case InstructionGenerationMode.WriteValue
					' The device input index is pushed immediately before the device instruction,
					' so no other instruction comes between the index and the PopDevice that
					' follows it.
					m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 4 to specify the index of the input in the device.", New ShortStackDataParameter(4)))
					m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the zero calibration", New LiteralParameter(76, 1)))
				Case InstructionGenerationMode.ReadValue
					' Reading repeats the same index push; only PushDevice and literal 77
					' distinguish it from the write branch.
					m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push 4 to specify the index of the input in the device.", New ShortStackDataParameter(4)))
					m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the differential pressure output", New LiteralParameter(77, 1)))
			End Select
		End Sub

#End Region
	End Class
End Namespace
#End If
