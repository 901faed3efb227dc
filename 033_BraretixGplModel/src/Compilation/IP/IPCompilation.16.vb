Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools


Namespace Compilation.IP
  Partial Public Class IPCompilation

    ''' <summary>
    ''' Generates IP code for MultiSensor block elements seen as input or output port.
    ''' </summary>
    ''' <param name="compiler">The compiler calling this method.</param>
    ''' <param name="node">The compilation node.</param>
    ''' <param name="generationMode">The generation mode.</param>
    ''' <param name="port">The optional the port to generate code for.</param>
    Protected Overridable Sub GenerateMultiSensor(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
      ' The result is cached per block, so a missing resource is reported only once, however many
      ' ports of the block are generated.
      If Not VerifyResourceIndex(compiler, node.Block) Then
        Return ' stop generation
      End If

      Dim block As IPMultiSensor = DirectCast(node.Block, IPMultiSensor)
      ' Packed index layout is resource index in the upper bits and element number in the low 16
      ' bits. For example, index 2 and element 3 give (2 << 16) Or 3 = 131075. Element numbers
      ' must stay below 65536 or they overlap the index bits.
      Dim indexCopy As Integer = block.Index << 16
      Dim inputOrOutputIndex As Integer

      If generationMode = InstructionGenerationMode.WriteValue Then

        ' In write mode the element number is the port's position among the block's inputs. If the
        ' port is not in that list, IndexOf gives -1, and -1 Or anything is -1.
        indexCopy = indexCopy Or port.Block.InputPorts.IndexOf(port)

        ' The packed index is pushed immediately before the device access that consumes it.
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the index of the element to write.", New IPDataParameter(indexCopy)))
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the " & port.Name & " value.", New LiteralParameter(159, 2)))
      Else
        ' With Select Case True the first matching Case wins. GroupUpdateOutput is excluded from
        ' the "Group" name test here so that it reaches its own case further down. A port that
        ' matches no case emits nothing.
        Select Case True
          Case port Is block.SensorSpaceTempOutput,
               port Is block.SensorLuxLevelOutput,
               port Is block.SensorMotionOutput,
               port Is block.RemoteSpaceTempOutput,
               port Is block.RemoteSetpointOutput,
               port Is block.RemoteOccupancyOutput,
               port Is block.RemoteFanSpeedOutput,
               port Is block.LastGroupUpdatedOutput,
               port Is block.LastGroupCommandOutput,
               Not port Is block.GroupUpdateOutput AndAlso port.Name.StartsWith("Group", StringComparison.InvariantCultureIgnoreCase)

            inputOrOutputIndex = block.GetOutputNumberFromPort(port)
            indexCopy = indexCopy Or inputOrOutputIndex
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " for the index of the resource and the input.", New IPDataParameter(indexCopy)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the " & port.Name & " value.", New LiteralParameter(158, 2)))

          ' Reliability, fault and out-of-service outputs go through different device numbers from
          ' the plain values, but they use the same packed index.
          Case port Is block.SensorSpaceTempReliabilityOutput,
               port Is block.RemoteSpaceTempReliabilityOutput,
               port Is block.SensorLuxLevelReliabilityOutput

            inputOrOutputIndex = block.GetOutputNumberFromPort(port)
            indexCopy = indexCopy Or inputOrOutputIndex
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the index of the element to read.", New IPDataParameter(indexCopy)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the Reliability value.", New LiteralParameter(162, 2)))

          Case port Is block.SensorSpaceTempFaultOutput,
               port Is block.RemoteSpaceTempFaultOutput,
               port Is block.SensorLuxLevelFaultOutput

            inputOrOutputIndex = block.GetOutputNumberFromPort(port)
            indexCopy = indexCopy Or inputOrOutputIndex
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the index for the Fault output.", New IPDataParameter(indexCopy)))
            ' Fault is bit 1 of the status flags read here. For example, flags 6 (binary 110) >> 1
            ' = 3, and 3 And 1 = 1.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the MultiSensor", New LiteralParameter(160, 2)))
            ' shift 1 the number of bits
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 1.ToString() & " to specify the number of bits to shift.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the Fault"))
            ' Mask the bit with 0x01.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is block.SensorSpaceTempOutOfServiceOutput,
               port Is block.RemoteSpaceTempOutOfServiceOutput,
               port Is block.SensorLuxLevelOutOfServiceOutput


            inputOrOutputIndex = block.GetOutputNumberFromPort(port)
            indexCopy = indexCopy Or inputOrOutputIndex
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the index of the element to read.", New IPDataParameter(indexCopy)))
            ' Out-of-service is bit 3. For example, flags 8 >> 3 = 1, and 1 And 1 = 1. Flags 7 >>
            ' 3 = 0.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the StatusFlags of the MultiSensor", New LiteralParameter(160, 2)))
            ' shift 3 the number of bits
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & 3.ToString() & " to specify the number of bits to shift.", New IPDataParameter(3)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitShiftRight, "Shift the flags to read the OutOfService"))
            ' Mask the bit with 0x01.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push 1 to mask the bit.", New IPDataParameter(1)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.BitwiseAnd, "Mask the bit."))

          Case port Is block.RemoteSetpointUpdateOutput,
               port Is block.RemoteFanSpeedUpdateOutput,
               port Is block.RemoteOccupancyUpdateOutput

            inputOrOutputIndex = block.GetOutputNumberFromPort(port)
            indexCopy = indexCopy Or inputOrOutputIndex
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the index of the element to read.", New IPDataParameter(indexCopy)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the " & port.Name & " value.", New LiteralParameter(163, 2)))

          Case port Is block.GroupUpdateOutput
            ' GroupUpdateOutput has no element number of its own. It reads the element of
            ' LastGroupUpdatedOutput through the same device as the other update outputs.
            inputOrOutputIndex = block.GetOutputNumberFromPort(block.LastGroupUpdatedOutput)
            indexCopy = indexCopy Or inputOrOutputIndex
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the index of the element to read.", New IPDataParameter(indexCopy)))
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the GroupUpdate value.", New LiteralParameter(163, 2)))

          Case port Is block.NumberOutput
            ' No device read: the constant Index + 1 is pushed, so index 0 yields 1.
            m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & block.Index + 1 & " to specify the index for the Number output.", New IPDataParameter(block.Index + 1)))


        End Select
      End If
    End Sub

    ''' <summary>
    ''' Generates IP code for generic extension block elements seen as input or output port.
    ''' </summary>
    ''' <param name="compiler">The compiler calling this method.</param>
    ''' <param name="node">The compilation node.</param>
    ''' <param name="generationMode">The generation mode.</param>
    ''' <param name="port">The optional the port to generate code for.</param>
    Protected Overridable Sub GenerateGenericExtension(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
      If Not VerifyResourceIndex(compiler, node.Block) Then
        Return ' stop generation
      End If

      Dim extension As IPGenericExtension = DirectCast(node.Block, IPGenericExtension)
      Dim name As String = port.Name
      ' Any mode other than Write searches the read points, but only Read and Write emit code
      ' below.
      Dim accessType As ModbusPointAccessType = If(generationMode = InstructionGenerationMode.WriteValue, ModbusPointAccessType.WriteOnly, ModbusPointAccessType.ReadOnly)
      Dim resource As IPGenericExtensionResource = DirectCast(extension.IndexProperty.Resource, IPGenericExtensionResource)
      ' The point is matched by both name and access type, and the first match wins on duplicates.
      ' If no point matches, point is Nothing and the next line throws a NullReferenceException.
      Dim point As IPGenericExtensionPoint = resource.Points.Value.FirstOrDefault(Function(p As IPGenericExtensionPoint) p.Name.Value = name AndAlso p.AccessType.Value = accessType)
      ' This uses the resource's index rather than the block's index, in the same layout as the
      ' MultiSensor index. For example, resource 1 and point id 5 give 65541.
      Dim indexCopy As Integer = (resource.Index << 16) Or point.Id.Value

      ' Push the element number to select the option value
      If generationMode = InstructionGenerationMode.WriteValue Then
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the generic extension index and point id to write.", New IPDataParameter(indexCopy)))
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopDevice, "Write the value of the generic extension point " & point.Name.Value, New LiteralParameter(196, 2)))
      ElseIf generationMode = InstructionGenerationMode.ReadValue Then
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData, "Push " & indexCopy & " to specify the generic extension index and point id to read.", New IPDataParameter(indexCopy)))
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushDevice, "Read the value of the generic extension point " & point.Name.Value, New LiteralParameter(197, 2)))
      End If
    End Sub


#Region "Common Generation Functions"

    ''' <summary>
    ''' Returns whether the block has a resource, caching the answer in the compiler's per-block
    ''' state. A state with no value means the block has not been checked yet. The block must also
    ''' be a Block, because of the casts used for the error.
    ''' </summary>
    Public Shared Function VerifyResourceIndex(compiler As StackBasedCodeCompiler, block As ILimitedResource) As Boolean
      Dim res As Nullable(Of Boolean) = compiler.GetCompilationState(Of Nullable(Of Boolean))(block)
      If res.HasValue Then
        Return res.Value
      End If

      ' A negative index and a missing resource are both fatal. Compilation state is set to False
      ' so later calls return without adding a second error.
      If block.Index < 0 OrElse block.IndexProperty.Resource Is Nothing Then
        compiler.Output.AddError(block, Nothing, Nothing, DirectCast(block, Block).Document, String.Format("The block '{0}' is not associated with any resource.", CObj(DirectCast(block, Block).Name)), ErrorSeverity.Critical)
        compiler.SetCompilationState(Of Nullable(Of Boolean))(block, False)

        Return False
      End If

      compiler.SetCompilationState(Of Nullable(Of Boolean))(block, True)

      Return True
    End Function

#End Region


    ''' <summary>
    ''' This function duplicates and moves the port specified at the correct position
    ''' (If the port is an input port, it moves it to inputs. If the port is an output port, it moves it to outputs)
    ''' </summary>
    ''' <param name="portname">Name of the port</param>
    ''' <param name="indexCopy">Index of the port to copy.</param>
    ''' <param name="indexMoveTarget">Index target for the move.</param>
    Private Sub CopyPort(portname As String, indexCopy As Integer, indexMoveTarget As Integer)
      ' Pushes a copy of the stack entry at indexCopy, then moves that new top entry (offset 0) to
      ' indexMoveTarget.
      m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Push, "Push the " & portname + " on stack", m_Compiler.CreateStackPointerParameter(indexCopy)))
      m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Move, "Move the " & portname + " in the correct position", m_Compiler.CreateStackPointerParameter(0), m_Compiler.CreateStackPointerParameter(indexMoveTarget)))
    End Sub

    ''' <summary>
    ''' This function orders stack base on the inputs and outputs ports connected or not
    ''' In some situations, we have to add input or output on the stack
    ''' </summary>
    ''' <param name="portToCopy">InputPort to copy</param>
    ''' <param name="inputOnly">True if only inputs port</param>
    ''' <param name="listConnectedInputs">List of the inputs connected</param>
    ''' <param name="listConnectedOutputs">List of the Outputs connected</param>
    ''' <param name="listExcludedInputs">Port that are not physically connected on the GPLWire</param>
    ''' <param name="indexToCopy">Index to copy</param>
    Private Sub OrderStack(portToCopy As InputPort, inputOnly As Boolean, listConnectedInputs As PortCollection, listConnectedOutputs As PortCollection, listExcludedInputs As List(Of InputPort), indexToCopy As Integer)
      ' These counts start as the sizes of the connected lists, whatever their names say.
      Dim nOutputNotConnected, nInputNotConnected, nExlucedPort As Integer
      Dim createCopy As Boolean
      nOutputNotConnected = listConnectedOutputs.Count
      nInputNotConnected = listConnectedInputs.Count
      nExlucedPort = listExcludedInputs.Count

      ' Count inputs ports not physically connected.
      For Each inputPort As InputPort In listExcludedInputs
        If Not inputPort.IsConnectedPhysically() Then
          nExlucedPort -= 1
        End If
      Next

      ' Offset for the starting of the loop
      Dim offset As Short = 1
      ' Output copies are made when there is more than one output, or one output fed by at least
      ' one contributing input.
      If Not inputOnly Then
        ' Add the outputs if not already connected
        If nOutputNotConnected > 1 OrElse (nOutputNotConnected = 1 AndAlso nInputNotConnected - nExlucedPort > 0) Then
          ' If no data is coming from the left, the copy of the input data targeting the right output is not necessary.
          ' The wire will automatically propagate the data.
          If nInputNotConnected - nExlucedPort = 0 Then
            ' The loop runs nOutputNotConnected - offset + 1 times. With 3 outputs that is 3
            ' copies at offset 1, and 2 copies at offset 2.
            offset = 2
          End If
          For i = offset To CShort(nOutputNotConnected)
            ' Add the output at the top of the stack.
            CopyPort(CType(portToCopy, Port).DisplayName, indexToCopy, nInputNotConnected)
          Next
        End If
      End If
      ' Add the inputs at the top of the stack (that are already not in the list of inputs)
      createCopy = False
      Dim indexToInsert = 0

      ' If no data is coming from the left, the copy of the input data targeting the right output is not necessary.
      ' The wire will automatically propagate the data.
      If nInputNotConnected - nExlucedPort > 1 Then

        ' The loop runs over the original input count while Insert grows the list. indexToInsert
        ' shifts each read past the copies already inserted.
        For i = 1 To nInputNotConnected
          Dim found As Boolean
          found = True
          For Each inputPort As InputPort In listExcludedInputs
            ' Excluded ports are matched by name, not by reference.
            If listConnectedInputs(i - 1 + indexToInsert).Name = inputPort.Name Then
              found = False
            End If
          Next
          If found Then
            ' The first contributing input reuses the value already on the stack. Each later one
            ' gets a copy inserted before it. For inputs A, B, C this yields A, P, B, P, C. The
            ' caller's listConnectedInputs is modified.
            If createCopy Then
              CopyPort(CType(portToCopy, Port).DisplayName, indexToCopy, i - 1 + indexToInsert)
              listConnectedInputs.Insert(i - 1 + indexToInsert, portToCopy)
              indexToInsert += 1
            Else
              createCopy = True
            End If
          End If
        Next
      End If

    End Sub

    ''' <summary>
    ''' Generate the instructions needed for the reset of specified variable for the Generic Extension block
    ''' </summary>
    ''' <param name="compiler">The compiler.</param>
    ''' <param name="elementResetInfos">The list of resets to perform. Must contain at least one reset info.</param>
    Public Shared Sub GenerateResetElementValuesInstructions(compiler As StackBasedCodeCompiler, elementResetInfos As IPMemoryElementResetInfoCollection)
      ' An empty collection would emit only a PopMultiple of zero values.
      If elementResetInfos.Count = 0 Then
        ' We cannot reset anything.
        Throw New ArgumentException("At least one element must be specify when generating ResetElementValues instructions.")
      End If

      Dim indexParameter, nbParameter As LiteralParameter

      ' Each reset pushes three values in this order: reset value, element index, element type.
      ' The count below depends on this.
      For Each resetInfo As IPMemoryElementResetInfo In elementResetInfos
        ' Push the value for reset and the index element
        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                             "Push " & resetInfo.ResetValue & " to specify the value at which to reset the element.",
                                                             New IPDataParameter(resetInfo.ResetValue)))
        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                              "Push " & resetInfo.ElementIndex & " to specify the index of the element to reset",
                                                             New IPDataParameter(resetInfo.ElementIndex)))
        compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PushData,
                                                             "Push " & resetInfo.ElementType & " to specify the type of the element to reset.",
                                                              New IPDataParameter(resetInfo.ElementType)))
      Next

      indexParameter = New LiteralParameter(0, 1)
      ' For example, 2 resets give a count of 6. The count is a one-byte literal, so more than 85
      ' resets (255 values) no longer fit.
      nbParameter = New LiteralParameter(3 * elementResetInfos.Count, 1)
      compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.PopMultiple, "Write ResetElementValues.",
                                                           indexParameter, nbParameter))
    End Sub

    Protected Overridable Sub GenerateDynamicAssemblyLoader(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As IPort)
      Dim loader As DynamicAssemblyLoader = DirectCast(node.Block, DynamicAssemblyLoader)
      ' Code is emitted only once per loader, when its first input is written. All other ports and
      ' modes produce nothing.
      If generationMode <> InstructionGenerationMode.WriteValue OrElse port IsNot loader.InputPorts(0) Then
        Return
      End If

      ' The number of connected dynamic inputs is encoded as a one-byte literal.
      Dim paramNb As Integer = loader.GetNumberOfConnectedDynamicInputs()
      m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.LoadDynamicConfig, "Loads the dynamic config, number specified at TOS", New LiteralParameter(paramNb, 1)))
      ' The drop keeps the stack balanced when no wire consumes the loader's output.
      If Not DirectCast(loader.OutputPorts(0), OutputPort).IsConnectedPhysically() Then
        ' If not connected, drop the unused value.
        m_Compiler.Output.AddCodeInstruction(New IPInstruction(IPInstructionCode.Drop, New LiteralParameter(0, 2)))
      End If
    End Sub


  End Class
End Namespace
