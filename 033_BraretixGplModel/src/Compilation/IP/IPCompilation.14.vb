' Emits stack-machine instructions for several IP block types, with one handler per block kind,
' each given the node being compiled, whether a port is being written or read, and the port
' itself. Most handlers follow one pattern: a PushData instruction places a numeric index on the
' stack, then a PopDevice, PopDeviceWithPriority or PushDevice instruction with a literal operand
' does the write or read, so the two are emitted together and in that order. In the Select Case
' handlers, a port that matches no case produces no instructions. The Modbus handler finds a
' configured point from the port and packs the device index and point id into one integer, while
' the device-info handler pushes resource counts taken from the project at compile time. Errors go
' to the compiler output and stop emission for that port.
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration

Namespace Compilation.IP
   Partial Public Class IPCompilation

      ''' <summary>
      ''' Writes are chosen by port. Reads ignore the port and always emit the same read with index
      ''' 104. A generation mode other than WriteValue or ReadValue emits nothing.
      ''' </summary>
      Protected Overridable Sub GenerateDiffPressure(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
         Dim lBlock = CType(node.Block, Shapes.Blocks.IP.BacnetIPVavDiffPressure)

         If generationMode = InstructionGenerationMode.WriteValue Then
            ' Select Case True compares the port reference with each case in turn using Is, so the
            ' first case holding the same object wins, and an unlisted port emits nothing.
            Select Case True
               Case port Is lBlock.AlarmInhibitInput
                  ' Both writes push index 104 and differ only in the literal operand given to
                  ' PopDevice.
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 104 to specify the index of the input in the device.", New IPDataParameter(104)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the diff pressure alarm inhibit", New LiteralParameter(217, 2)))

               Case port Is lBlock.DoZeroInput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 104 to specify the index of the input in the device.", New IPDataParameter(104)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the zero calibration", New LiteralParameter(76, 2)))

            End Select
         ElseIf generationMode = InstructionGenerationMode.ReadValue Then
            ' The port is not tested here, so reading any port of this block produces this pair
            ' with index 104 and operand 77.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 104 to specify the index of the input in the device.", New IPDataParameter(104)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the differential pressure output", New LiteralParameter(77, 2)))

         End If
      End Sub

      ''' <summary>
      ''' Writes and reads are split by port. Unlike GenerateDiffPressure, every mode other than
      ''' WriteValue falls into the read branch. Most ports push index 106, while the alarm inhibit
      ''' position write and the feedback, opening and closing reads push 105.
      ''' </summary>
      Protected Overridable Sub GenerateInternalActuator(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
         Dim lBlock = CType(node.Block, Shapes.Blocks.IP.BacnetIPVavInternalActuator)

         If generationMode = InstructionGenerationMode.WriteValue Then
            Select Case True
               Case port Is lBlock.DamperCmdInput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 106 to specify the index of the input in the device.", New IPDataParameter(106)))
                  ' The damper command is the only write here that uses PopDeviceWithPriority; the
                  ' other writes use plain PopDevice.
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDeviceWithPriority, "Write the damper cmd input", New LiteralParameter(78, 2)))

               Case port Is lBlock.SpeedInput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 106 to specify the index of the input in the device.", New IPDataParameter(106)))
                  ' The speed write uses operand 81. The direction (82) and initialize (109)
                  ' writes below have the same two-instruction shape with index 106.
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the fast input", New LiteralParameter(81, 2)))

               Case port Is lBlock.DirectionInput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 106 to specify the index of the input in the device.", New IPDataParameter(106)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the direction input", New LiteralParameter(82, 2)))

               Case port Is lBlock.InitializeInput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 106 to specify the index of the input in the device.", New IPDataParameter(106)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Initialize the damper", New LiteralParameter(109, 2)))

               Case port Is lBlock.PriorityInput
                  ' A connected priority port is accepted only when the damper command port is
                  ' also physically connected. Otherwise an error is reported against the damper
                  ' command port and the method returns. When the check passes, this case emits no
                  ' instructions of its own.
                  If Not lBlock.DamperCmdInput.IsConnectedPhysically Then
                     m_Compiler.Output.AddError(node.Block, Nothing, lBlock.DamperCmdInput, node.Block.Document, "Damper Command port must also be connected when priority port is connected", ErrorSeverity.Error)
                     Return
                  End If
                  'Prioritized write
               Case port Is lBlock.AlarmInhibitCommandInput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 106 to specify the index of the input in the device.", New IPDataParameter(106)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the internal actuator alarm inhibit", New LiteralParameter(219, 2)))

               Case port Is lBlock.AlarmInhibitPositionInput
                  ' This write pushes 105 rather than the 106 used by the other writes in this
                  ' block.
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 105 to specify the index of the input in the device.", New IPDataParameter(105)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the internal actuator alarm inhibit", New LiteralParameter(218, 2)))

            End Select
         Else
            Select Case True
               Case port Is lBlock.DamperCmdOutput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 106 to specify the index of the input in the device.", New IPDataParameter(106)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the damper command output", New LiteralParameter(78, 2)))

               Case port Is lBlock.DamperFeedbackOutput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 105 to specify the index of the input in the device.", New IPDataParameter(105)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the damper feedback output", New LiteralParameter(90, 2)))

               Case port Is lBlock.OpeningOutput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 105 to specify the index of the input in the device.", New IPDataParameter(105)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the get open output", New LiteralParameter(79, 2)))

               Case port Is lBlock.ClosingOutput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 105 to specify the index of the input in the device.", New IPDataParameter(105)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the get close output", New LiteralParameter(80, 2)))

               ' The priority read pushes 106 with operand 91, separate from the damper command
               ' read that uses 78 with the same index.
               Case port Is lBlock.PriorityOutput
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 106 to specify the index of the input in the device.", New IPDataParameter(106)))
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Priority value.", New LiteralParameter(91, 2)))

            End Select
         End If

      End Sub

      ''' <summary>
      ''' Resolves the configured Modbus point behind the port, then emits one index push and one
      ''' device access whose operand depends on the generation mode and on the port name's suffix.
      ''' </summary>
      Protected Overridable Sub GenerateModbusDevice(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
         ' When VerifyResourceIndex returns False, nothing is emitted for this port. It receives
         ' the compiler argument, while every instruction and error below goes through the
         ' m_Compiler field.
         If VerifyResourceIndex(compiler, node.Block) = False Then Return


         'Retrieve the name of the point to identify from the name of the port
         Dim lIndex As Integer
         ' A suffix on the port name selects which part of the point is accessed. It is stripped
         ' here only to find the point, and port.Name keeps it for the branch tests below; for
         ' example 'Supply Temp.Status' becomes 'Supply Temp'.
         Dim lPointName As String = port.Name
         If lPointName.EndsWith(".Update") OrElse lPointName.EndsWith(".Status") OrElse lPointName.EndsWith(".Trigger") Then
            lPointName = lPointName.Remove(lPointName.LastIndexOf("."))
         End If

         Dim lDeviceResource As Configuration.IP.IPModbusDeviceResource = CType(node.Block, Shapes.Blocks.IP.IPModbusDevice).IndexProperty.Resource
         ' The first choice is a point whose id equals the port's DisambiguationIndex. The name
         ' search below runs only when no point has that id.
         Dim lPoint As Configuration.IP.IPModbusPoint = lDeviceResource.Points.Value.FirstOrDefault(Function(p) p.Id.Value = port.DisambiguationIndex)

         If lPoint Is Nothing Then
            ' Trimming lets a port name such as ' Supply Temp ' match a configured name of 'Supply
            ' Temp'.
            lPointName = lPointName.Trim

            ' The trimmed port name is compared with the trimmed configured names, so two points
            ' with the same name report an ambiguity error and emit nothing.
            Dim candidates As List(Of Configuration.IP.IPModbusPoint) = (From p In lDeviceResource.Points.Value Where p.Name.Value.Trim = lPointName).ToList()
            ' With no candidate, the error names the trimmed point name and no instruction is
            ' emitted.
            If candidates.Count = 0 Then
               m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, "No point named '" & lPointName & "' can be found.", ErrorSeverity.Error)

               Return

            ElseIf candidates.Count > 1 Then
               m_Compiler.Output.AddError(node.Block, Nothing, port, node.Block.Document, "'" & lPointName & "' is ambiguous. Please ensure that point names do not include leading or trailing spaces.", ErrorSeverity.Error)

               Return
            Else
               ' With exactly one match, that point is used just as if it had been found by id.
               lPoint = candidates(0)

            End If
         End If

         ' The device resource index fills the upper bits and the point id the low 16 bits of one
         ' integer. For index 3 and id 5: 3 << 16 = 196608, Or 5 = 196613. The id has to stay
         ' below 65536 for the two parts to remain separate.
         lIndex = (lDeviceResource.Index << 16) Or lPoint.Id.Value

         If generationMode = InstructionGenerationMode.WriteValue Then
            ' The instruction comment embeds the packed number, so 196613 in the listing reads
            ' back as index 3, id 5.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lIndex & " to specify the device index and point id to write.", New IPDataParameter(lIndex)))
            ' On write, a '.Trigger' port uses operand 192, and every other port, including
            ' '.Update' or '.Status', writes the value with 189.
            If port.Name.EndsWith(".Trigger") Then
               m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the Trigger for the ModbusPoint " & lPoint.Name.Value, New LiteralParameter(192, 2)))
            Else
               m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the ModbusPoint " & lPoint.Name.Value, New LiteralParameter(189, 2)))
            End If
         ElseIf generationMode = InstructionGenerationMode.ReadValue Then
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lIndex & " to specify the device index and point id to read.", New IPDataParameter(lIndex)))
            ' On read, '.Update' uses 191 and '.Status' uses 190. Any other name, '.Trigger'
            ' included, reads the value with 189, the same operand the value write uses.
            If port.Name.EndsWith(".Update") Then
               m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Update flag of ModbusPoint " & lPoint.Name.Value, New LiteralParameter(191, 2)))
            ElseIf port.Name.EndsWith(".Status") Then
               m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Status flag of ModbusPoint " & lPoint.Name.Value, New LiteralParameter(190, 2)))
            Else
               m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the value of ModbusPoint " & lPoint.Name.Value, New LiteralParameter(189, 2)))
            End If
         End If
      End Sub

      ''' <summary>
      ''' Only a read emits anything: a single IsNull instruction with no comment text and no
      ''' operand.
      ''' </summary>
      Protected Overridable Sub GenerateIsNull(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
         If generationMode = InstructionGenerationMode.ReadValue Then
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.IsNull))
         End If
      End Sub

      ''' <summary>
      ''' Each quantity output pushes a count computed during compilation from the project's
      ''' resource manager. The emitted value is therefore a constant that reflects the resources
      ''' configured when the program was compiled. Writes emit nothing.
      ''' </summary>
      Protected Overridable Sub GenerateDeviceInfo(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
         Dim lBlock = CType(node.Block, Shapes.Blocks.IP.IPDeviceInfo)

         If generationMode = InstructionGenerationMode.ReadValue Then
            Select Case True
               Case port Is lBlock.InternalVariablesQuantityOutput
                  ' The count of matching resources is pushed directly, so a project with no
                  ' resources of this type pushes 0. The cases below repeat this with other
                  ' resource types.
                  Dim lInternalVariablesQuantity As Integer = lBlock.Project.ResourceManager.GetResources(GetType(InternalVariableResource), True).Count
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lInternalVariablesQuantity & " to specify the maximum number of internal variables.", New IPDataParameter(lInternalVariablesQuantity)))

               Case port Is lBlock.AnalogValueQuantityOutput
                  Dim lAnalogValuesQuantity As Integer = lBlock.Project.ResourceManager.GetResources(GetType(Configuration.IP.BacnetIPAnalogValueResource), True).Count
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lAnalogValuesQuantity & " to specify the maximum number of analog values.", New IPDataParameter(lAnalogValuesQuantity)))

               Case port Is lBlock.BinaryValueQuantityOutput
                  Dim lBinaryValuesQuantity As Integer = lBlock.Project.ResourceManager.GetResources(GetType(Configuration.IP.BacnetIPBinaryValueResource), True).Count
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lBinaryValuesQuantity & " to specify the maximum number of binary values.", New IPDataParameter(lBinaryValuesQuantity)))

               Case port Is lBlock.MultiStateValueQuantityOutput
                  Dim lMultiStateValuesQuantity As Integer = lBlock.Project.ResourceManager.GetResources(GetType(Configuration.IP.BacnetIPMultiStateValueResource), True).Count
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lMultiStateValuesQuantity & " to specify the maximum number of multi-state values.", New IPDataParameter(lMultiStateValuesQuantity)))

               Case port Is lBlock.PidLoopQuantityOutput
                  Dim lPidLoopsQuantity As Integer = lBlock.Project.ResourceManager.GetResources(GetType(Configuration.IP.BacnetIPPidResource), True).Count
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lPidLoopsQuantity & " to specify the maximum number of PIDs.", New IPDataParameter(lPidLoopsQuantity)))

               Case port Is lBlock.OutputQuantityOutput
                  Dim lHardwareOutputs As Integer = lBlock.Project.ResourceManager.GetResources(GetType(Configuration.IP.BacnetIPHardwareOutputResource), True).Count
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lHardwareOutputs & " to specify the maximum number of outputs.", New IPDataParameter(lHardwareOutputs)))

               Case port Is lBlock.InputQuantityOutput
                  Dim lHardwareInputs As Integer = lBlock.Project.ResourceManager.GetResources(GetType(Configuration.IP.BacnetIPHardwareInputResource), True).Count
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & lHardwareInputs & " to specify the maximum number of inputs.", New IPDataParameter(lHardwareInputs)))

               ' Unlike the counts above, the scan time is not computed here. A GetScanTime
               ' instruction with a literal operand is emitted in place of a pushed constant.
               Case port Is lBlock.ScanTimeOutput
                  'Read the Scan Time
                  m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.GetScanTime, "Read code scan time", New LiteralParameter(2, 1)))

            End Select
         End If
      End Sub

   End Class


End Namespace
