' Turns one port of a sunblind output block into stack-based IP instructions, which are appended
' to m_Compiler.Output. A write port pushes an element index and then pops into a device property.
' A read port pushes an index and reads a device property, and some reads then isolate a single
' status bit. Indexes come from two sources: block.Index, and the Translation and Rotation output
' objects of the block's selected BacnetIPSunblindOutputResource. A missing resource is reported
' once per block through a Boolean compilation state, and generation then carries on. The
' trend-log ports are handed to GenerateTriggerTrendLogInstructions, the only call that receives
' the compiler argument.
Imports Braretix.Gpl.Info.Objects
Imports Braretix.Gpl.Model.Compilation.IO
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.BacnetIPSCOutputResource.COVIncrementConstants
Imports Braretix.Gpl.Model.Configuration.IP.BacnetIPSCPIDLoopResource
Imports Braretix.Gpl.Model.Configuration.IP.BacnetIPSCPIDLoopResource.EngineeringUnitsConstants
Imports Braretix.Gpl.Model.Configuration.IP.BacnetIPSCPIDLoopResource.VariableOutputRangeConstants
Imports Braretix.Gpl.Model.Configuration.IP.BacnetIPSCTableResource
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPSCPIDLoop
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPSCTable

Namespace Compilation.IP
  Partial Public Class IPCompilation

#Region " Fields "

#End Region


    ''' <summary>
    ''' Called once per port. A generationMode of WriteValue treats the port as an input to be
    ''' written; every other mode treats it as an output to be read. Only ports that match a case
    ''' below produce instructions.
    ''' </summary>
    Protected Overridable Sub GenerateSunblindOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
      ' DirectCast throws InvalidCastException if node.Block is not a BacnetIPSunblindOutput, so
      ' callers must route only sunblind output nodes here.
      Dim block As BacnetIPSunblindOutput = DirectCast(node.Block, BacnetIPSunblindOutput)

      If block.IndexProperty.Resource Is Nothing Then
        ' The per-block Boolean compilation state makes this error appear only once, even though
        ' the method runs again for each connected port of the same block. After the first call
        ' sets it to True, later calls skip the error.
        If Not m_Compiler.GetCompilationState(Of Boolean)(block) Then
          m_Compiler.SetCompilationState(Of Boolean)(block, True)
          ' The method does not return here, so instructions are still emitted for the port.
          ' Without a resource, the two broadcast indexes below keep the Integer default of 0.
          m_Compiler.Output.AddError(node.Block, Nothing, Nothing, node.Block.Document, "A valid sunblind output must be selected.")
        End If
      End If

      ' block.Index addresses command, feedback, runtime and SMI values, and the Number output
      ' derives its value from it. The two broadcast indexes address the status-style properties
      ' of the Translation and Rotation objects.
      Dim indexTranslation As Integer = block.Index
      Dim indexBroadcastTranslation As Integer
      Dim indexBroadcastRotation As Integer


      If block.IndexProperty.Resource IsNot Nothing Then
        ' Both lookups cast the result of GetOutputObjectResource to ResourceUsageInfo to take its
        ' Index. A result of another type makes DirectCast throw, and a Nothing result makes the
        ' .Index access fail.
        indexBroadcastTranslation = DirectCast(DirectCast(block.IndexProperty.Resource, BacnetIPSunblindOutputResource).GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Translation, True), ResourceUsageInfo).Index
        indexBroadcastRotation = DirectCast(DirectCast(block.IndexProperty.Resource, BacnetIPSunblindOutputResource).GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Rotation, True), ResourceUsageInfo).Index
      End If

      If generationMode = InstructionGenerationMode.WriteValue Then
        ' Select Case True runs the first Case whose comparison is True. Ports are compared by
        ' reference with Is, so only the exact port objects of this block match.
        Select Case True
          Case port Is block.FunctionInput
            ' Every write case follows the same two-step pattern: push the element index, then pop
            ' into the device property named by the literal. The Function input is the only write
            ' that uses PopDeviceWithPriority; the rest use PopDevice.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to write.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the Function value.", New LiteralParameter(141, 2)))

          Case port Is block.TranslationInput
            ' Translation, Rotation and Trigger writes all address block.Index and differ only in
            ' the literal passed to PopDevice.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to write.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the Translation value.", New LiteralParameter(143, 2)))

          Case port Is block.RotationInput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to write.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the Rotation value.", New LiteralParameter(142, 2)))

          Case port Is block.TriggerInput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to write.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the Trigger value.", New LiteralParameter(151, 2)))

          Case port Is block.TriggerTranslationTrendLogInput
            If block.IndexProperty.Resource IsNot Nothing Then
              ' Trend-log triggers are delegated with the Translation object's trend-log resource.
              ' When no resource is selected this case matches but emits nothing, so the port
              ' produces no code.
              GenerateTriggerTrendLogInstructions(compiler, node, port, DirectCast(block.IndexProperty.Resource, BacnetIPSunblindOutputResource).GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Translation, True).GetTrendLogResource())
            End If

          Case port Is block.TriggerRotationTrendLogInput
            If block.IndexProperty.Resource IsNot Nothing Then
              ' Same as the translation trend-log case, but with the Rotation object's trend-log
              ' resource.
              GenerateTriggerTrendLogInstructions(compiler, node, port, DirectCast(block.IndexProperty.Resource, BacnetIPSunblindOutputResource).GetOutputObjectResource(BacnetIPSunblindOutputObjectType.Rotation, True).GetTrendLogResource())
            End If

          Case port Is block.TriggerTranslationBroadcastInput
            ' Both broadcast trigger writes use literal 194 and are told apart only by the pushed
            ' index: indexBroadcastTranslation here, indexBroadcastRotation in the next case.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastTranslation) & " to specify the index of the element to write.", New IPDataParameter(indexBroadcastTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the value broadcast trigger", New LiteralParameter(194, 2)))

          Case port Is block.TriggerRotationBroadcastInput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastRotation) & " to specify the index of the element to write.", New IPDataParameter(indexBroadcastRotation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the value broadcast trigger", New LiteralParameter(194, 2)))

          Case port Is block.AlarmInhibitTranslationInput
            ' Both alarm-inhibit writes share literal 216 and, like the broadcast triggers, select
            ' the Translation or Rotation object through its broadcast index.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastTranslation) & " to specify the index of the element to write.", New IPDataParameter(indexBroadcastTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the sunblind output translation alarm inhibit", New LiteralParameter(216, 2)))

          Case port Is block.AlarmInhibitRotationInput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastRotation) & " to specify the index of the element to write.", New IPDataParameter(indexBroadcastRotation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Writes the sunblind output rotation alarm inhibit", New LiteralParameter(216, 2)))

        End Select
      Else
        ' Read branch. Each case pushes an index and then a device read, and the flag outputs add
        ' a shift-and-mask sequence.
        Select Case True
          Case port Is block.TranslationOutput
            ' Translation command and feedback are read at block.Index, not at the Translation
            ' object's broadcast index.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Translation command value.", New LiteralParameter(143, 2)))

          Case port Is block.TranslationFeedbackOutput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Translation Feedback value.", New LiteralParameter(145, 2)))

          Case port Is block.TranslationPriorityOutput
            ' Priority, reliability and status-flag reads go to the Translation object's own
            ' index. The literals 150, 148 and 147 are the same ones the Rotation cases use with
            ' indexBroadcastRotation.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexBroadcastTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(150, 2)))

          Case port Is block.TranslationReliabilityOutput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexBroadcastTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(148, 2)))

          Case port Is block.TranslationOutOfServiceOutput
            ' The value read with literal 147 is shifted right by 3 and ANDed with 1, which leaves
            ' only bit 3. For example, flags 10 (binary 1010) shift to 1, and 1 And 1 gives 1;
            ' flags 4 (binary 0100) shift to 0, giving 0.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexBroadcastTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Sunblind Output", New LiteralParameter(147, 2)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", New IPDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is block.TranslationFaultOutput
            ' This case reads the same literal 147 as the out-of-service case but shifts by 1,
            ' isolating bit 1. Flags 10 (binary 1010) shift to 5 (binary 101), and 5 And 1 gives
            ' 1; flags 4 shift to 2, and 2 And 1 gives 0.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastTranslation) & " to specify the index for the Fault output.", New IPDataParameter(indexBroadcastTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the sunblind output", New LiteralParameter(147, 2)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(1) & " to specify the number of bits to shift.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is block.RotationOutput
            ' Rotation command and feedback are read at block.Index, the same index the
            ' Translation command uses. Only the literals 142 and 144 tell them apart.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Rotation command value.", New LiteralParameter(142, 2)))

          Case port Is block.RotationFeedbackOutput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Rotation Feedback value.", New LiteralParameter(144, 2)))

          Case port Is block.RotationPriorityOutput
            ' Rotation priority and reliability use indexBroadcastRotation with the same literals
            ' as their Translation counterparts, 150 and 148.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastRotation) & " to specify the index of the element to read.", New IPDataParameter(indexBroadcastRotation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(150, 2)))

          Case port Is block.RotationReliabilityOutput
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastRotation) & " to specify the index of the element to read.", New IPDataParameter(indexBroadcastRotation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(148, 2)))

          Case port Is block.RotationOutOfServiceOutput
            ' This repeats the out-of-service extraction (shift right 3, AND 1) against the
            ' Rotation object's status flags.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastRotation) & " to specify the index of the element to read.", New IPDataParameter(indexBroadcastRotation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the Sunblind Output", New LiteralParameter(147, 2)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(3) & " to specify the number of bits to shift.", New IPDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is block.RotationFaultOutput
            ' This repeats the fault extraction (shift right 1, AND 1) against the Rotation
            ' object's status flags.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexBroadcastRotation) & " to specify the index for the Fault output.", New IPDataParameter(indexBroadcastRotation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the sunblind output", New LiteralParameter(147, 2)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(1) & " to specify the number of bits to shift.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is block.SmiFaultOutput
            ' The SMI fault is read at block.Index from literal 297, not 147, and bit 1 is
            ' isolated. A read value of 3 (binary 11) shifts to 1, giving 1; a value of 1 shifts
            ' to 0, giving 0.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index for the SMI Fault output.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the sunblind output", New LiteralParameter(297, 2)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(1) & " to specify the number of bits to shift.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the SMI Fault"))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is block.SmiReliabilityOutput
            ' SMI reliability is read unmodified from literal 296 at block.Index.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the SMI Reliability value.", New LiteralParameter(296, 2)))

          Case port Is block.NumberOutput
            ' The Number output emits no device read; the pushed constant itself is the value.
            ' With block.Index 5, the instruction pushes 6.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation + 1) & " to specify the index for the Number output.", New IPDataParameter(indexTranslation + 1)))
          Case port Is block.RuntimeOutput
            ' Runtime is read unmodified from literal 146 at block.Index. No bit extraction
            ' follows.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & CStr(indexTranslation) & " to specify the index of the element to read.", New IPDataParameter(indexTranslation)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Runtime value.", New LiteralParameter(146, 2)))
        End Select
      End If
    End Sub

  End Class
End Namespace
