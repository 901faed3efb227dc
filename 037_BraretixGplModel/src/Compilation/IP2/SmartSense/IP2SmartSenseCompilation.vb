' Emits stack-machine instructions for one port of a SmartSense module block: writing a module
' property through an input port, or reading a property for an output port. The override first
' checks the block's resource index, then lets a value-reset handler claim the port, and picks a
' case by port only when that handler declines. Each case pushes an address and then a read or
' write instruction carrying a property code. The address is either a SmartSense input's index or
' an identifier built from the module index and a value index. Status-flag outputs add a
' shift-and-mask step to extract a single bit.
Imports System.Linq

Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense


Namespace Compilation.IP2.SmartSense

	''' <summary>
	''' Compiles the SmartSense modules.
	''' </summary>
	Public Class IP2SmartSenseCompilation
		Inherits IP.SmartSense.SmartSenseCompilation


		''' <summary>
		''' The generation mode selects the branch: Set writes through an input port, and every
		''' other mode reads for an output port. If a port matches no case, or its case needs an
		''' input resource or value that came back as Nothing, nothing is emitted for it.
		''' </summary>
		Protected Overrides Sub CompileSmartSenseModule(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
			' CType throws InvalidCastException if the node's block is any other type, so this
			' override expects only IP2SmartSenseModule blocks.
			Dim block As IP2SmartSenseModule = CType(node.Block, Global.Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense.IP2SmartSenseModule)

			' If the resource index fails verification, no instructions are emitted for this port
			' at all.
			If Not IPCompilation.VerifyResourceIndex(compiler, block) Then
				Return
			End If

			' When the reset handler reports True, it has already handled the port, so nothing
			' more is emitted here.
			If Not TryCompileSmartSenseModuleValueResetInputPort(compiler, node, generationMode, port) Then

				Dim resource = CType(block.IndexProperty.Resource, IP2SmartSenseModuleResource)
				' CType passes Nothing through, so a port with no associated SmartSense input
				' yields Nothing here. The input-based cases below test for that instead of
				' failing on Index.
				Dim inputResource = CType(block.GetInputResourceFromPort(CType(port, Port)), IP2SmartSenseObjectResource)
				' This is likewise Nothing for ports not tied to a SmartSense value, and the value
				' cases test it before using its Index.
				Dim senseValue = block.GetValueFromPort(CType(port, Port))

				If generationMode = InstructionGenerationMode.Set Then
					' Select Case True runs only the first case whose condition holds, so the
					' order matters if a port satisfies more than one test.
					Select Case True
						Case ReferenceEquals(port, block.EnabledInput)
							' Module-wide properties are addressed with value index 0, the same
							' identifier used for the module Reliability output in the read
							' branch.
							Dim EncodedValue = EncodeModuleValueIdentifier(block.Index, 0)
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {EncodedValue} to specify the index of the SmartSense module (Shifted by 16 bits).", New IPDataParameter(EncodedValue)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, $"Write the SmartSense Enable.", New LiteralParameter(269, 2)))


						' The four alarm cases address the individual SmartSense input by its own
						' index rather than by the module identifier. They differ only in the
						' property code written.
						Case block.IsAlarmHighLimitInputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, $"Write the Alarm high limit of the SmartSense Input", New LiteralParameter(298, 2)))

						Case block.IsAlarmLowLimitInputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, $"Write the Alarm low limit of the SmartSense Input", New LiteralParameter(299, 2)))

						Case block.IsAlarmDeadbandInputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, $"Write the Alarm deadband of the SmartSense Input", New LiteralParameter(300, 2)))

						Case block.IsAlarmInhibitInputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, $"Writes the AlarmInhibit of the SmartSense Input", New LiteralParameter(265, 2)))


						' A value is addressed by its module index combined with its own index, so
						' the one property code 267 serves every value of every module.
						Case block.IsValueInputPort(CType(port, Port)) AndAlso senseValue IsNot Nothing
							Dim encodedModuleValue = EncodeModuleValueIdentifier(block.Index, senseValue.Index)
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {encodedModuleValue} to specify the SmartSense module and value.", New IPDataParameter(encodedModuleValue)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, $"Write the value of the SmartSense value.", New LiteralParameter(267, 2)))

						' Elevation reuses the value write with a fixed value index of 8, so it
						' follows the same addressing as the other module values.
						Case ReferenceEquals(port, block.ElevationInput)
							Dim encodedElevation = EncodeModuleValueIdentifier(block.Index, 8)
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {encodedElevation} to specify the SmartSense module and value.", New IPDataParameter(encodedElevation)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.WriteResourceProperty, $"Write the value of the SmartSense value.", New LiteralParameter(267, 2)))

					End Select

				Else
					Select Case True
						' Per-input outputs push the input's index, then read a property of that
						' input.
						Case block.IsOutputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the value of the SmartSense Input.", New LiteralParameter(260, 2)))

						Case block.IsReliabilityOutputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the Reliability of the SmartSense Input", New LiteralParameter(263, 2)))

						' StatusFlags is read, shifted right by 3 and masked with 1, keeping only
						' bit 3. For flags 10 (binary 1010), 10 >> 3 = 1, and 1 And 1 = 1.
						Case block.IsOutOfServiceOutputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the StatusFlags of the SmartSense Input", New LiteralParameter(261, 2)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 3 to specify the number of bits to shift.", New IPDataParameter(3)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.And, "Mask the bit."))

						' This uses the same pattern with a shift of 1, isolating bit 1: flags 10
						' give 10 >> 1 = 5, and 5 And 1 = 1.
						Case block.IsFaultOutputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the StatusFlags of the SmartSense Input", New LiteralParameter(261, 2)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to specify the number of bits to shift.", New IPDataParameter(1)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.And, "Mask the bit."))

						' A shift of 0 leaves the flags unchanged, so only the mask matters and
						' bit 0 is kept: flags 10 give 10 And 1 = 0.
						Case block.IsInAlarmOutputPort(CType(port, Port)) AndAlso inputResource IsNot Nothing
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {inputResource.Index} to specify the index of the SmartSense input.", New IPDataParameter(inputResource.Index)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the StatusFlags of the SmartSense Input", New LiteralParameter(261, 2)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 0 to specify the number of bits to shift.", New IPDataParameter(0)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the InAlarm"))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.And, "Mask the bit."))

						' Reads use the same module-and-value identifier as the value write, with
						' property 267 for the value itself and 268 for its update.
						Case block.IsValueOutputPort(CType(port, Port)) AndAlso senseValue IsNot Nothing
							Dim encodedModuleValue = EncodeModuleValueIdentifier(block.Index, senseValue.Index)
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {encodedModuleValue} to specify the SmartSense module and value.", New IPDataParameter(encodedModuleValue)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the value of the SmartSense value", New LiteralParameter(267, 2)))

						Case block.IsValueUpdateOutputPort(CType(port, Port)) AndAlso senseValue IsNot Nothing
							Dim encodedModuleValue = EncodeModuleValueIdentifier(block.Index, senseValue.Index)
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {encodedModuleValue} to specify the SmartSense module and value.", New IPDataParameter(encodedModuleValue)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the Update of the SmartSense value", New LiteralParameter(268, 2)))


						' Module-level reliability uses the module identifier with value index 0
						' and reads property 295. The per-input reliability case above instead
						' addresses the input index and reads property 263.
						Case ReferenceEquals(port, block.ReliabilityOutput)
							Dim encodedReliability = EncodeModuleValueIdentifier(block.Index, 0)
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {encodedReliability} to specify the SmartSense module Number.", New IPDataParameter(encodedReliability)))
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.ReadResourceProperty, $"Read the Reliability of the SmartSense module", New LiteralParameter(295, 2)))

						' The number is known at compile time, so only a constant is pushed and
						' nothing is read from the device. It is one-based, so block index 0 gives
						' number 1.
						Case ReferenceEquals(port, block.NumberOutput)
							compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, $"Push {block.Index + 1} to specify the SmartSense module Number.", New IPDataParameter(block.Index + 1)))

					End Select
				End If
			End If
		End Sub


	End Class

End Namespace
