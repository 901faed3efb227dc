' Emits stack-based IP instructions for one port of a ByteLightGroup block. RegisterMethods files
' CompileByteLightGroup in a platform extension's compilation table under the ByteLightGroup type,
' and the compiler then calls it with a node, a generation mode and a port. In WriteValue mode the
' port is one of the block's inputs, and the code writes to the device with a pop. In any other
' mode the port is an output, and the code reads from the device with a push. Most cases first
' push the block's index, then name a ByteLight memory element as a literal operand of the device
' instruction.
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Optimization
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Generation
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.ByteLight
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.IP.ByteLight

Namespace Model.Compilation.IP.ByteLight
''' <summary>
''' Holds no state; an instance exists only so that its method can be handed to a platform extension
''' as a callback.
''' </summary>
Public Class ByteLightCompilation

	Public Sub New()
	End Sub

	Public Sub RegisterMethods(ByVal platformExtension As StackBasedPlatformExtension)
		' The delegate is bound to this instance, and CompileByteLightGroup is Overridable, so a
		' subclass that overrides it gets its own version called through this registration.
		platformExtension.CompilationMethods.Add(GetType(ByteLightGroup), New BlockCompilationCallback(AddressOf CompileByteLightGroup))
	End Sub


	''' <summary>
	''' Each call handles a single port. Select Case True compares the port by reference against the
	''' block's ports in order, so the first matching Case wins, and a port that matches no Case
	''' produces no instructions.
	''' </summary>
	Protected Overridable Sub CompileByteLightGroup(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
    '***************************************************************************************************************************
		'Add instructions to read or writeproperty on the object.
    '***************************************************************************************************************************
		Dim block As ByteLightGroup = CType(node.Block, ByteLightGroup)

		' When the resource index check fails, the method returns before any case runs, so no
		' instruction ever uses block.Index for that block.
		If IPCompilation.VerifyResourceIndex(compiler, node.Block) = False Then
			Return
		End If

       ' Only WriteValue selects the input cases; every other generation mode falls through to the
       ' output cases.
       If (generationMode = InstructionGenerationMode.WriteValue) Then
			Select Case True
				Case port Is block.InputInput
					'Add instructions to write the value of this port on the property
					compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(block.Index)}))
					' This is the only case that uses the priority-aware pop; the other input
					' ports write with a plain PopDevice.
					compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the Input value.", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroup), 2)}))
				Case port Is block.PriorityInput
					' The Priority port emits no instructions of its own. Its only effect is this
					' check, which reports an error on the Input port when Priority is connected
					' without Input.
					If (block.IsInputConnected() = False) Then
						compiler.Output.AddError(node.Block, Nothing, block.InputInput, block.Document, "Input port must also be connected when priority port is connected", ErrorSeverity.Error)
						Return
					End If
				Case port Is block.FeedbackInput
					compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))
					' The element here is the literal 204, not a ByteLightMemoryElement value like
					' the other cases.
					compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the Feedback Input", New InstructionParameter() {New LiteralParameter(204, 2)}))
				Case port Is block.TriggerTrendLogInput
					' Trend-log triggering is handed to the shared IP helper, which receives the
					' trend log resource of the block's resource after a cast to
					' BacnetIPObjectResource.
					IPCompilation.GenerateTriggerTrendLogInstructions(compiler, node, port, CType(block.IndexProperty.Resource, BacnetIPObjectResource).GetTrendLogResource())
              ' Broadcast trigger and alarm inhibit follow the same index-then-PopDevice pattern
              ' as Input, each with its own memory element.
              Case port Is block.TriggerBroadcastInput
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the hardware output value broadcast trigger", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupTriggerBroadcast), 2)}))
              Case port Is block.AlarmInhibitInput
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to write.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the bytelight group alarm inhibit value", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupAlarmInhibit), 2)}))
          End Select
       Else
          Select Case True
              Case port Is block.OutOutput
                  'Add instructions to read the value of this port on the property
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  ' Reads the same ByteLightGroup memory element that the Input case writes.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Output value.", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroup), 2)}))
              Case port Is block.NumberOutput
                  ' No device read happens here: the output is the constant Index + 1, so a block
                  ' with Index 4 yields 5.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index + 1 & " to specify the index for the Number output.", New InstructionParameter() {New IPDataParameter(block.Index + 1)}))
              Case port Is block.OutOfServiceOutput
                  'Add instructions to read the value of this port on the property
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  ' OutOfService, Fault and InAlarm all read the one ByteLightGroupFlag word and
                  ' each isolates a single bit with a right shift followed by AND 1.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupFlag), 2)}))
                  ' The shift count is pushed after the flag word and the mask only after the
                  ' shift, so each binary instruction finds its operands in place. With flags 10
                  ' (binary 1010), shifting right 3 gives 1 and masking gives 1, so OutOfService
                  ' is bit 3.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & 3 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(3)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService", New InstructionParameter() {}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))
              Case port Is block.ReliabilityOutput
                  'Add instructions to read the value of this port on the property
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  ' Reliability is returned as the whole element value, with no shift or mask.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability of the Hardware Output", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupReliability), 2)}))
              Case port Is block.FaultOutput
                  'Add instructions to read the value of this port on the property
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Hardware Output", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupFlag), 2)}))
                  ' Same flag word, bit 1: flags 10 shifted right 1 gives 5, and 5 AND 1 gives 1.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & 1 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(1)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault", New InstructionParameter() {}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))
              Case port Is block.PriorityOutput
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  ' Reads ByteLightGroupPriorityOverride, an element that none of the input cases
                  ' here writes to.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupPriorityOverride), 2)}))
              Case port Is block.InAlarmOutput
                  'Add instructions to read the value of this port on the property
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & block.Index & " to specify the index of the element to read.", New InstructionParameter() {New IPDataParameter(block.Index)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the ByteLight Group", New InstructionParameter() {New LiteralParameter(CInt(ByteLightMemoryElement.ByteLightGroupFlag), 2)}))
                  ' A shift of 0 leaves the word unchanged, so the mask takes bit 0: flags 10
                  ' gives 0.
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push " & 0 & " to specify the number of bits to shift.", New InstructionParameter() {New IPDataParameter(0)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm", New InstructionParameter() {}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push 1 to mask the bit.", New InstructionParameter() {New IPDataParameter(1)}))
                  compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit.", New InstructionParameter() {}))
          End Select
      End If
    End Sub
End Class
End Namespace
