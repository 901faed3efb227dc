Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Info

Namespace Compilation.ShortStack
  Partial Public Class ShortStackCompilation

#Region " Inputs and Outputs "

#Region " Instructions "


#Region " Network Variables (application layer interface) "

    ''' <summary>
    ''' Generate the instructions to communicate with an input network variable.
    ''' </summary>
    ''' <param name="node">The node block containing the network variable</param>
    ''' <param name="generationMode">The operation to perform on the network variable</param>
    ''' <param name="port">The qualified id of the network variable's field</param>
    Private Sub GenerateNetworkVariableInput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)

      ' node.Block must be a ShortStackNetworkVariableInput. The implicit conversion throws
      ' InvalidCastException at run time for any other block type.
      Dim nvBlock As ShortStackNetworkVariableInput = node.Block

      ' Any generation mode other than WriteValue is compiled as a read.
      If generationMode = InstructionGenerationMode.WriteValue Then

        ' --- Write Value

        ' Write the value at the specified index
        ' --------------------------------------

        ' The index of the value to write is on TOS. The value to write is at TOS-1

        If port IsNot nvBlock.FanInNumber Then

          ' Writing the FanInNumber port emits nothing. Every other port must resolve to a field
          ' index. A result of -1 means the block has no field for the port, and compilation stops
          ' with the port's display name.
          Dim fieldIndex As Integer = nvBlock.GetInputPortFieldIndex(port)
          If fieldIndex = -1 Then Throw New Exception(String.Format("Port {0} is not supported.", port.DisplayName))
          ' These two pushes must stay in this order, field index first and element index last.
          ' That leaves the element index on TOS, the field index under it, and the value under
          ' both for the PopMultiple.
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                  "Push " & fieldIndex & " to specify the field index of the element to write.",
                                                  New ShortStackDataParameter(fieldIndex)))

          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                  "Push " & nvBlock.Index & " to specify the index of the element to write.",
                                                  New ShortStackDataParameter(nvBlock.Index)))

          ' The push actually writes the value of the field item in the fan-in element.
          ' --> Stack: <index of field item to write> <index to write> <value to write>
          Dim dataParam As New LiteralParameter(0, 1)
          ' The first operand is 0 here, while the output variable writes use 1. The second
          ' operand is 2 on every PopMultiple in this file.
          Dim indexParam As New LiteralParameter(2, 1)
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple,
                                                  "Write the nv field '" & port.Name & "'",
                                                  dataParam, indexParam))
        End If

      Else

        ' --- Read Value

        Select Case True
          ' This pushes the number itself and performs no device read. With Index 4 the value
          ' pushed is 5, the slot after the variable's own element. Output variables and internal
          ' variables follow the same Index + 1 rule.
          Case port Is nvBlock.NumberOutput
            ' This point is the number output of the block. The output value is always read from this output,
            ' there is no need to read it.
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index + 1 & " to specify the index of the Number output.",
                                                    New ShortStackDataParameter(nvBlock.Index + 1)))
          ' The typed input pushes its element index before each single-value device read. The
          ' generic input reads do not.
          Case port Is nvBlock.FanInCount
            ' The index is at TOS
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index & " to specify the index of the element to write.",
                                                    New ShortStackDataParameter(nvBlock.Index)))
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Fan-in count value",
                                                    New LiteralParameter(ShortStackReadValueCode.nvFanInCount, 1)))

          Case port Is nvBlock.TypeIndex
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index & " to specify the index of the element to write.",
                                                    New ShortStackDataParameter(nvBlock.Index)))
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the type index value",
                                                    New LiteralParameter(ShortStackReadValueCode.nvTypeIndex, 1)))
          Case port Is nvBlock.Update
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index & " to specify the index of the element to write.",
                                                    New ShortStackDataParameter(nvBlock.Index)))
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the update index value",
                                                    New LiteralParameter(ShortStackReadValueCode.nvUpdateIndex, 1)))
          Case port Is nvBlock.ComFailure
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index & " to specify the index of the element to read.",
                                                    New ShortStackDataParameter(nvBlock.Index)))
            ' Com failure and subnet/node id go through PushMultiple, with the read code as the
            ' first operand and 2 as the second. The fan-in count, type index and update index go
            ' through PushDevice instead.
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the com failure",
                                                    New LiteralParameter(ShortStackReadMultipleCode.nvComFailure, 1), New LiteralParameter(2, 1)))
          Case port Is nvBlock.SubnetNodeId
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                     "Push " & nvBlock.Index & " to specify the index of the element to read.",
                                                     New ShortStackDataParameter(nvBlock.Index)))
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the subnet and node id",
                                                    New LiteralParameter(ShortStackReadMultipleCode.nvSubnetNodeId, 1), New LiteralParameter(2, 1)))
          Case Else

            ' Any port other than the supported ports should be considered as field ports
            Dim fieldIndex As Integer = nvBlock.GetOutputPortFieldIndex(port)
            ' Any port not matched by an earlier case is treated as a field. An unknown port stops
            ' compilation here instead of emitting a read with field index -1.
            If fieldIndex = -1 Then Throw New Exception(String.Format("Port {0} is not supported.", port.DisplayName))

            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                       "Push " & fieldIndex & " to specify the field index of the element to read.",
                                                       New ShortStackDataParameter(fieldIndex)))
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index & " to specify the index of the element to read.",
                                                    New ShortStackDataParameter(nvBlock.Index)))
            ' nv field read is a multiple read.
            ' The push actually reads the value of the field item in the element.
            ' To read a field, the instruction in fact will push the <value> and <field index> on the stack
            ' --> <TOS> ... <TOS - 1>
            '               ^-- value
            '      ^----------------- field index
            ' --------------------------------------------------------------------------------------------------------------------------------------------------------------
            ' NV Structure: <value>:3[, <update index>:1, <type index>:1, <Com Failure>:1, <output value>:1, <subnet node id>:2]
            ' ShortStackNVPushMultipleIndex(0) = 3 : value
            ' ShortStackNVPushMultipleIndex(1) = 1 : update index
            ' ShortStackNVPushMultipleIndex(2) = 1 : type index
            ' ShortStackNVPushMultipleIndex(3) = 1 : Com Failure
            ' ShortStackNVPushMultipleIndex(4) = 1 : NV Output value
            ' ShortStackNVPushMultipleIndex(5) = 2 : Subnet Node Id


            Dim valueParam As New LiteralParameter(0, 1)
            ' 3 matches the <value>:3 entry in the structure listed above, and the generic input
            ' read passes 3 for the same width. The output variable field reads pass 2.
            Dim indexParam As New LiteralParameter(3, 1)
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple,
                                                    "Read the nv field '" & port.Name & "'",
                                                    valueParam, indexParam))

        End Select

      End If

    End Sub

    ''' <summary>
    ''' Generate the instructions to communicate with an output network variable.
    ''' </summary>
    ''' <param name="node">The node block containing the network variable</param>
    ''' <param name="generationMode">The operation to perform on the network variable</param>
    ''' <param name="port">The qualified id of the network variable's field</param>
    Private Sub GenerateNetworkVariableOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)

      ' node.Block must be a ShortStackNetworkVariableOutput, or the implicit conversion throws
      ' InvalidCastException.
      Dim nvBlock As ShortStackNetworkVariableOutput = node.Block

      If generationMode = InstructionGenerationMode.WriteValue Then

        ' --- Write Value

        If port Is nvBlock.TriggerInput Then

          ' --- NVO trigger
          ' ---------------
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                  "Push " & nvBlock.Index & " to specify the index of the element to write.",
                                                  New ShortStackDataParameter(nvBlock.Index)))


          ' The trigger takes only the element index; no field index is pushed for it.
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice,
                                                        "Write the nvo trigger.",
                                                        New LiteralParameter(ShortStackWriteValueCode.nvTrigger, 1)))

        Else

          ' --- NV Field
          ' ------------

          ' Write the value at the specified index
          ' --------------------------------------
          ' The index of the value to write is on TOS.
          ' The nv Field index to write is at TOS-1
          ' The value to write is at TOS-2

          ' Find the port index
          '----------------------------------------------------------------------------------------------------------------------------------------------------------
          ' An Input port is to be considered as a field port.
          Dim fieldIndex As Integer = nvBlock.GetInputPortFieldIndex(port)

          ' Write field index
          '----------------------------------------------------------------------------------------------------------------------------------------------------------
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                  "Push " & fieldIndex & " to specify the field index of the element to write.",
                                                  New ShortStackDataParameter(fieldIndex)))
          ' Write element index
          '----------------------------------------------------------------------------------------------------------------------------------------------------------
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                  "Push " & nvBlock.Index & " to specify the index of the element to write.",
                                                  New ShortStackDataParameter(nvBlock.Index)))
          ' Write the value
          ' ---------------
          ' The push actually writes the value of the field item in the output element.
          ' --> Stack: <index of field item to write> <index to write> <value to write>
          Dim dataParam As New LiteralParameter(1, 1)
          ' The push order matches the input write, field index first and element index on TOS.
          ' The first operand is 1 here, against 0 for the input write.
          Dim indexParam As New LiteralParameter(2, 1)
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple,
                                                  "Write the network variable output value",
                                                  dataParam, indexParam))
        End If

      Else

        ' --- Read Value

        ' Read the value in the specified index
        ' -------------------------------------
        ' The output index is at TOS.

        Select Case True

          ' Index + 1, as for input variables; with Index 6 the value pushed is 7.
          Case port Is nvBlock.NumberOutput
            ' This point is the number output of the block. The output value is always read from this output,
            ' there is no need to read it.
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index + 1 & " to specify the index of the Number output.",
                                                    New ShortStackDataParameter(nvBlock.Index + 1)))
          Case port Is nvBlock.TypeIndex
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                    "Push " & nvBlock.Index & " to specify the index of the element to write.",
                                                    New ShortStackDataParameter(nvBlock.Index)))
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Write the type index value",
                                                  New LiteralParameter(ShortStackWriteValueCode.nvoTypeIndex, 1)))

          Case Else
            ' To read a field, the instruction in fact will push the <value> and <field index> on the stack
            ' --> <TOS> ... <TOS - 1>
            '               ^-- value
            '      ^----------------- field index

            ' Find the port index
            '----------------------------------------------------------------------------------------------------------------------------------------------------------
            ' An Output port is to be considered as a field port.
            Try
              Dim fieldIndex As Integer = nvBlock.GetOutputPortFieldIndex(port)

              ' Write field index
              '----------------------------------------------------------------------------------------------------------------------------------------------------------
              Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                      "Push " & fieldIndex & " to specify the field index of the element to read.",
                                                      New ShortStackDataParameter(fieldIndex)))
              ' Write element index
              '----------------------------------------------------------------------------------------------------------------------------------------------------------
              Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                      "Push " & nvBlock.Index & " to specify the index of the element to read.",
                                                      New ShortStackDataParameter(nvBlock.Index)))
              ' Read the value
              '-----------------------------
              ' nv field read is a multiple read.
              ' The push actually reads the value of the field item in the element.
              ' To read a field, the instruction in fact will push the <value> and <field index> on the stack
              ' --> <TOS> ... <TOS - 1>
              '               ^-- value
              '      ^----------------- field index
              ' --------------------------------------------------------------------------------------------------------------------------------------------------------------
              ' NV Structure: <value>:1, <update index>:1, <type index>:1, <Com Failure>:1, <input value>:3, <subnet node id>:2]
              ' ShortStackNVPushMultipleIndex(0) = 3 : value
              ' ShortStackNVPushMultipleIndex(1) = 1 : update index
              ' ShortStackNVPushMultipleIndex(2) = 1 : type index
              ' ShortStackNVPushMultipleIndex(3) = 1 : Com Failure
              ' ShortStackNVPushMultipleIndex(4) = 1 : NV Output value
              ' ShortStackNVPushMultipleIndex(5) = 2 : Subnet Node Id

              Dim valueParam As New LiteralParameter(1, 1)
              ' Output variable field reads pass 2 as the second operand, where the input variable
              ' field read passes 3.
              Dim indexParam As New LiteralParameter(2, 1)
              Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple,
                                                      "Read the network variable output value",
                                                      valueParam, indexParam))
            Catch exp As KeyNotFoundException
              ' A KeyNotFoundException raised while emitting this read is reported as
              ' NotImplementedException carrying the port's display name. Callers therefore see a
              ' different exception type here than the plain Exception thrown for an unknown port
              ' on the input variable.
              Throw New NotImplementedException(String.Format("Port {0} is not supported.", port.DisplayName))
            End Try

        End Select

      End If

    End Sub

    ''' <summary>
    ''' Generate the instructions to communicate with the generic input network variable.
    ''' </summary>
    ''' <param name="node">The node block containing the network variable</param>
    ''' <param name="generationMode">The operation to perform on the network variable</param>
    ''' <param name="port">The qualified id of the network variable's field</param>
    Private Sub GenerateGenericNetworkVariableInput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)

      ' node.Block must be a GenericShortStackNetworkVariableInput, or the implicit conversion
      ' throws InvalidCastException.
      Dim genericNvBlock As GenericShortStackNetworkVariableInput = node.Block

      If generationMode = InstructionGenerationMode.WriteValue Then

        '--- Write Value

        Select Case True
          ' Visual Basic Select Case does not fall through. FanInNumberInput, FieldNumberInput and
          ' NumberInput each match an empty case and emit nothing, and only InputInput produces
          ' the PopMultiple below. A statement added under one of the empty cases applies to that
          ' port alone.
          Case port Is genericNvBlock.FanInNumberInput
          Case port Is genericNvBlock.FieldNumberInput
          Case port Is genericNvBlock.NumberInput
          Case port Is genericNvBlock.InputInput
            ' There is no network variable set, simply write to the specified position
            Dim valueParam As New LiteralParameter(0, 1)
            ' No field or element index is pushed here. The PopMultiple works on whatever the
            ' preceding code left on the stack.
            Dim indexParam As New LiteralParameter(2, 1)
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple,
                                                    "Write the nv field '" & port.Name & "'",
                                                    valueParam, indexParam))
        End Select

      Else

        '--- Read Value

        Select Case True
          ' Unlike the typed input variable, no element index is pushed before any of these reads.
          Case port Is genericNvBlock.FanInCount
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the Fan-in count value",
                                                   New LiteralParameter(ShortStackReadValueCode.nvFanInCount, 1)))

          Case port Is genericNvBlock.TypeIndexOutput
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the type index value",
                                                    New LiteralParameter(ShortStackReadValueCode.nvTypeIndex, 1)))
          Case port Is genericNvBlock.UpdateOutput
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the update index value",
                                                    New LiteralParameter(ShortStackReadValueCode.nvUpdateIndex, 1)))
          Case port Is genericNvBlock.ComFailureOutput
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the com failure",
                                                    New LiteralParameter(ShortStackReadMultipleCode.nvComFailure, 1), New LiteralParameter(2, 1)))
          Case port Is genericNvBlock.SubnetNodeIdOutput
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple, "Read the subnet and node id",
                                                    New LiteralParameter(ShortStackReadMultipleCode.nvSubnetNodeId, 1), New LiteralParameter(2, 1)))
          Case port Is genericNvBlock.OutputOutput
            ' To read a field, the instruction in fact will push the <value> and <field index> on the stack
            ' --> <TOS> ... <TOS - 1>
            '               ^-- value
            '      ^----------------- field index
            ' since this is a generic nvi returning always float values(3), the field index will be set to 0
            Dim valueParam As New LiteralParameter(0, 1)
            Dim indexParam As New LiteralParameter(3, 1)
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple,
                                                    "Read the nv field '" & port.Name & "'",
                                                    valueParam, indexParam))
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Generate the instructions to communicate with the generic output network variable.
    ''' </summary>
    ''' <param name="node">The node block containing the network variable</param>
    ''' <param name="generationMode">The operation to perform on the network variable</param>
    ''' <param name="port">The qualified id of the network variable's field</param>
    Private Sub GenerateGenericNetworkVariableOutput(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)

      ' node.Block must be a GenericShortStackNetworkVariableOutput, or the implicit conversion
      ' throws InvalidCastException.
      Dim genericNvBlock As GenericShortStackNetworkVariableOutput = node.Block

      If generationMode = InstructionGenerationMode.WriteValue Then

        '--- Write Value

        Select Case True
          ' Neither Select in this method has a Case Else, so an unlisted port emits nothing and
          ' raises no error. The generic input behaves the same way.
          Case port Is genericNvBlock.InputInput
            Dim valueParam As New LiteralParameter(1, 1)
            Dim indexParam As New LiteralParameter(2, 1)
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopMultiple, "Write the network variable output value",
                                                    valueParam, indexParam))
          ' No element index is pushed before this trigger, unlike the typed output trigger.
          Case port Is genericNvBlock.TriggerInput
            ' Write the NVO trigger
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the nvo trigger.",
                                                     New LiteralParameter(ShortStackWriteValueCode.nvTrigger, 1)))
        End Select

      Else

        '--- Read Value

        Select Case True
          Case port Is genericNvBlock.TypeIndexOutput
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Write the type index value",
                                                  New LiteralParameter(ShortStackWriteValueCode.nvoTypeIndex, 1)))

          Case port Is genericNvBlock.OutputOutput
            ' To read a field, the instruction in fact will push the <value> and <field index> on the stack
            ' --> <TOS> ... <TOS - 1>
            '               ^-- value
            '      ^----------------- field index
            Dim valueParam As New LiteralParameter(1, 1)
            Dim indexParam As New LiteralParameter(2, 1)
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushMultiple,
                                                    "Read the network variable output value",
                                                    valueParam, indexParam))
        End Select

      End If
    End Sub

#End Region

#Region " Variables "


    ''' <summary>
    ''' Generate the instructions to communicate with a internal variable.
    ''' </summary>
    ''' <param name="node">The node block containing the internal variable</param>
    ''' <param name="generationMode">The operation to perform on the internal variable</param>
    ''' <param name="port">The qualified id of the internal variable's port</param>
    Private Sub GenerateInternalVariable(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As Blocks.IPort)

      ' node.Block must be an InternalVariable, or the implicit conversion throws
      ' InvalidCastException.
      Dim internalVar As InternalVariable = node.Block

      If generationMode = InstructionGenerationMode.WriteValue Then

        '--- Write Value

        If internalVar.Persist Then

          ' Persist the value
          '-------------------
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.Push, "Copy TOS for persisting internal variable value.",
                                                  m_Compiler.CreateStackPointerParameter(0)))
          ' The value is persisted before the element index is pushed, so the copy taken just
          ' above is the value and not the index. The persist uses up that copy and leaves the
          ' original value for the write below, which expects the value just under the index.
          Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.WritePersistentData,
                                                  "Persist value of internal variable #" & internalVar.Index & " to persistent value #" & internalVar.PersistentValueIndex,
                                                  New LiteralParameter(internalVar.PersistentValueIndex, 1)))

        End If

        ' Write the value at the specified index
        ' --------------------------------------
        ' The index of the value to write is on TOS.
        ' The value to write is at TOS-1
        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & internalVar.Index & " to specify the index of the element to write.",
                                                New ShortStackDataParameter(internalVar.Index)))
        ' The InternalVariable code from ShortStackReadValueCode selects the device for this write
        ' as well as for the reads below.
        Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the internal variable value",
                                                New LiteralParameter(ShortStackReadValueCode.InternalVariable, 1)))

      Else

        '--- Read Value

        Select Case True
          ' For a persisted variable, the restore from persistent storage goes into init code only
          ' on the first read compiled for it. The Boolean compilation state keyed by
          ' IndexProperty.Resource records this, so later reads of the same variable add no second
          ' restore. A persisted variable that is only written and never read through OutputOutput
          ' gets no restore at all.
          Case port Is internalVar.OutputOutput

            ' Restore the value of the internal variable
            ' ------------------------------------------
            If internalVar.Persist AndAlso Not Me.m_Compiler.GetCompilationState(Of Boolean)(internalVar.IndexProperty.Resource) Then
              ' If the variable is persisted, the value of the internal variable is persisted at init time.
              ' The value can be subsequently changed during execution, but since it is persisted, the value will
              ' be the same at restart time.
              Me.m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.ReadPersistentData,
                                                     "Read persistent value #" & internalVar.PersistentValueIndex & " for the internal variable #" & internalVar.Index,
                                                      New LiteralParameter(internalVar.PersistentValueIndex, 1)))
              ' When reading the persistent value, the TOS contains the value to update the internal variable.
              ' The index of the internal variable is pushed on the TOS.
              Me.m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & internalVar.Index & " to specify the index of the element to write.",
                                                       New ShortStackDataParameter(internalVar.Index)))
              ' This uses the same index-over-value layout as the write in code, except that the
              ' value comes from ReadPersistentData instead of the running stack.
              Me.m_Compiler.Output.AddInitInstruction(New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write the internal variable value",
                                                      New LiteralParameter(ShortStackReadValueCode.InternalVariable, 1)))

              ' Update the compilation state of init code to set this variable as generated
              Me.m_Compiler.SetCompilationState(Of Boolean)(internalVar.IndexProperty.Resource, True)

            End If

            ' Read the value in the specified index
            ' -------------------------------------
            ' The push actually reads the value of the given index field in the output block.
            ' To read a field, the instruction in fact will push the <value> and <field index> on the stack
            ' --> <TOS> ... <TOS - 1>
            '               ^-- value

            ' The index is at TOS.

            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & internalVar.Index & " to specify the index of the element to read.",
                                                    New ShortStackDataParameter(internalVar.Index)))
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushDevice, "Read the internal variable",
                                                    New LiteralParameter(ShortStackReadValueCode.InternalVariable, 1)))

            ' At this point the variable's value is on TOS. Only persisted variables get the reset
            ' check, and every read of a persisted variable also writes its persistent slot.
            If internalVar.Persist Then

              ' Reset the value if the reset flag is set, then persist the value
              '-------------------------------------------------------------------
              Dim pushInstruction As ShortStackInstruction
              Dim resetFlagInstruction As ShortStackInstruction
              Dim branchInstruction As ShortStackInstruction
              Dim dropInstruction As ShortStackInstruction
              Dim pushDataInstruction As ShortStackInstruction
              Dim pushOutputValueInstruction As ShortStackInstruction
              Dim pushIndexInstruction As ShortStackInstruction
              Dim writeInstruction As ShortStackInstruction
              Dim persistInstruction As ShortStackInstruction

              ' Every instruction is built before any is added because the branch needs
              ' pushInstruction as its target before that instruction is placed. pushInstruction
              ' is added after writeInstruction so the reset and no-reset paths both end on the
              ' same copy and persist.
              pushInstruction = New ShortStackInstruction(ShortStackInstructionCode.Push, "Copy TOS for persisting internal variable value.",
                                                          m_Compiler.CreateStackPointerParameter(0))

              resetFlagInstruction = New ShortStackInstruction(ShortStackInstructionCode.ReadResetPersistentValueFlag,
                                                               "Read the reset flag for persistent value #" & internalVar.PersistentValueIndex,
                                                               New LiteralParameter(internalVar.PersistentValueIndex, 1))

              branchInstruction = m_Compiler.CreateBranchInstruction(InstructionCode.BranchZero,
                                                                     "If the reset flag is not set, skip the next instructions.",
                                                                     pushInstruction)
              dropInstruction = New ShortStackInstruction(ShortStackInstructionCode.Drop,
                                                          "Drop the value that is currently on TOS.",
                                                          m_Compiler.CreateStackPointerParameter(0))
              pushDataInstruction = New ShortStackInstruction(ShortStackInstructionCode.PushData,
                                                              "Push 0 to reset the value",
                                                              m_Compiler.CreateDataParameter(0))


              pushOutputValueInstruction = New ShortStackInstruction(ShortStackInstructionCode.Push, "Copy TOS for writing the internal variable.",
                                                                     m_Compiler.CreateStackPointerParameter(0))
              pushIndexInstruction = New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & internalVar.Index & " to specify the index of the element to write.",
                                                               New ShortStackDataParameter(internalVar.Index))
              writeInstruction = New ShortStackInstruction(ShortStackInstructionCode.PopDevice, "Write value of internal variable #" & internalVar.Index,
                                                            New LiteralParameter(ShortStackReadValueCode.InternalVariable, 1))
              persistInstruction = New ShortStackInstruction(ShortStackInstructionCode.WritePersistentData,
                                                              "Persist value of internal variable #" & internalVar.Index & " to persistent value #" & internalVar.PersistentValueIndex,
                                                              New LiteralParameter(internalVar.PersistentValueIndex, 1))
              ' Appended in this order, the run is: read the flag, branch, then the reset path
              ' (drop the value, push 0, write 0 to the variable), then the shared copy and
              ' persist. With the flag zero the branch lands on pushInstruction, so the value just
              ' read is copied and persisted again. With the flag set, the variable, the
              ' persistent slot and the value left for the reader all become 0. Example: the
              ' variable holds 12 and the flag is set, so 0 is written to variable #Index, 0 is
              ' persisted, and the read yields 0.
              Me.m_Compiler.Output.AddCodeInstruction(resetFlagInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(branchInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(dropInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(pushDataInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(pushOutputValueInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(pushIndexInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(writeInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(pushInstruction)
              Me.m_Compiler.Output.AddCodeInstruction(persistInstruction)
            End If

          ' Index + 1, as for the network variables; with Index 9 the value pushed is 10.
          Case port Is internalVar.NumberOutput

            ' This point is the number output of the block. The output value is always read from this output,
            ' there is no need to read it.
            Me.m_Compiler.Output.AddCodeInstruction(New ShortStackInstruction(ShortStackInstructionCode.PushData, "Push " & internalVar.Index + 1 & " to specify the index for the Number output.",
                                                    New ShortStackDataParameter(internalVar.Index + 1)))

        End Select
      End If
    End Sub


#End Region

#End Region

#End Region

  End Class

End Namespace
