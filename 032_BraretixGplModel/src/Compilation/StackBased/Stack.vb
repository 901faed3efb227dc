Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.StackBased

  ''' <summary>
  ''' Compile-time model of the controller's value stack, with index 0 as the top of stack. Every
  ''' emitted Push, Exchange, Move, Drop, PushReverse or PopReverse must be matched by the same
  ''' change to m_Values, or later stack pointers will be wrong.
  ''' </summary>
  Public Class Stack

    '''<summary>
    ''' Information on the usage of each value on the stack.
    '''</summary>
    Protected Class OutputUsageInfo

      Private m_Output As IOutputPort
      '''<summary>
      ''' Get the port that computed the output value.
      '''</summary>
      Public ReadOnly Property Output() As IOutputPort
        Get
          Return (m_Output)
        End Get
      End Property

      ''' <summary>
      ''' Decremented once per copy made. A value at 1 is moved rather than copied the next time it
      ''' is requested.
      ''' </summary>
      Private m_UsageCount As Integer
      '''<summary>
      ''' Get the number of times the value must be consumed.
      '''</summary>
      Public ReadOnly Property UsageCount() As Integer
        Get
          Return (m_UsageCount)
        End Get
      End Property

      '''<summary>
      ''' Get or set the port that consumed this value.
      '''</summary>
      Private m_ComsumedBy As IInputPort
      ''' <summary>
      ''' A value with a consumer counts as claimed, and GetOutputStackIndex skips it unless told to
      ''' include consumed values.
      ''' </summary>
      Public Property ConsumedBy() As IInputPort
        Get
          Return m_ComsumedBy
        End Get
        Set(ByVal value As IInputPort)
          m_ComsumedBy = value
        End Set
      End Property

      '''<summary>
      ''' Initialize a new instance of the <see cref="OutputUsageInfo" /> class.
      '''</summary>
      '''<param name="output">the port that computed the value.</param>
      '''<param name="numberOfOutgoingConnections">the number of outgoing connections.</param>
      Public Sub New(ByVal output As IOutputPort, ByVal numberOfOutgoingConnections As Integer)
        ' The number of outgoing connections becomes the initial usage count.
        m_Output = output
        m_UsageCount = numberOfOutgoingConnections
      End Sub

      Public Sub DecrementUsage()
        m_UsageCount -= 1
      End Sub

    End Class

    '''<summary>
    ''' Stores information on the pushed and pulled values.
    '''</summary>
    Private m_Values As New List(Of OutputUsageInfo)

#Region "Constructors"

    Public Sub New(ByVal compiler As StackBasedCodeCompiler)
      MyBase.New()
      m_Compiler = compiler
    End Sub

#End Region

#Region "Public methods"

    '''<summary>
    ''' Get or set the CompilationOutput
    '''</summary>
    Private m_Output As CompilationOutput
    Public Property Output() As StackBasedOutput
      Get
        Return (m_Output)
      End Get
      Set(ByVal value As StackBasedOutput)
        m_Output = value
      End Set
    End Property

    Private m_Compiler As StackBasedCodeCompiler

    Public ReadOnly Property Compiler() As StackBasedCodeCompiler
      Get
        Return m_Compiler
      End Get
    End Property

    '''<summary>
    ''' Place values in the stack in a proper order.
    '''</summary>
    '''<param name="fromNode">the node from where the place values in right order.</param>
    Public Overridable Sub PlaceValuesInProperOrder(ByVal fromNode As CompilationNode)
      ' Trailing child nodes with priority 0 may end anywhere from #0 to their own slot, and the
      ' remaining nodes get exact slots in reverse order. With three ranked nodes, node 2 goes to
      ' #0, node 1 to #1 and node 0 to #2, so node 0 ends deepest.
      Dim node As CompilationNode

      ' As we must push the values starting with the right-most parameter,
      ' the nodes are organized starting with the one with the highest output priority.
      Dim currentLocation As Integer = fromNode.Nodes.Count - 1
      Dim firstConsumable As Integer = fromNode.Nodes.Count - 1

      Dim emptyNodes As New List(Of CompilationNode)

      ' Scans from the last node and stops at the first non-zero priority. If every node has
      ' priority 0, firstConsumable ends at -1 and the second loop does nothing.
      For i As Integer = fromNode.Nodes.Count - 1 To 0 Step -1
        node = fromNode.Nodes(i)
        If node.Priority = 0 Then
          ' Inserting at 0 keeps the empty nodes in their original order.
          emptyNodes.Insert(0, node)
          firstConsumable = i - 1
        Else
          firstConsumable = i
          Exit For
        End If
      Next

      For Each node In emptyNodes
        If node.ToPort.HasConfiguration AndAlso TypeOf (node.ToPort.Configuration) Is InputPortConfiguration AndAlso CType(node.ToPort.Configuration, InputPortConfiguration).DependencyOnly Then
          ' This port should not be pushed or exchanged on the stack.
          Continue For
        End If
        ' A range from 0 to currentLocation leaves an already acceptable value in place; any other
        ' value is moved to #0.
        RequestValueFromOutput(node, 0, currentLocation, node.ToPort)
        ' Nodes are popped from the stack in reverse order : so we decrease the target index for the next nodes.
        currentLocation -= 1
      Next

      ' Now we can do the other inputs
      Dim theIndex As Integer
      For index As Integer = firstConsumable To 0 Step -1

        If fromNode.Nodes(index).ToPort.HasConfiguration AndAlso TypeOf (fromNode.Nodes(index).ToPort.Configuration) Is InputPortConfiguration AndAlso CType(fromNode.Nodes(index).ToPort.Configuration, InputPortConfiguration).DependencyOnly Then
          ' This port should not be pushed or exchanged on the stack.
          firstConsumable -= 1
          Continue For
        End If

        ' A skipped node lowers firstConsumable, so the next node takes the slot the skipped one
        ' would have used. With firstConsumable 2 and node 1 skipped, node 0 goes to #1 instead of
        ' #2.
        theIndex = firstConsumable - index

        node = fromNode.Nodes(index)
        RequestValueFromOutput(node, theIndex, theIndex, node.ToPort)
      Next

      ' Verify whether some outputs must be removed from the allocated ranged.
      MoveNotConsumedOutputsOutsideRange(fromNode.Block)

      ' Conversions run after all inputs are placed, because each value is looked up by its
      ' consumer.
      ApplyInputPortsConversion(fromNode)

    End Sub

    '''<summary>
    ''' Request a value computed by a node and move it in a specific range, eventually duplicate it.
    '''</summary>
    '''<param name="node">the node that computed the value.</param>
    '''<param name="minIndex">the minimum index for the value to be at the end of the process.</param>
    '''<param name="maxIndex">the maximum index for the value to be at the end of the process.</param>
    '''<param name="consumedBy">The endpoint that consumed this value.</param>
    Public Sub RequestValueFromOutput(ByVal node As CompilationNode, ByVal minIndex As Integer, ByVal maxIndex As Integer, ByVal consumedBy As IInputPort)
      ' Get the current stack index of the desired value.
      Dim stackIndex As Integer = GetOutputStackIndex(node.FromPort, 0, False)
      ' A value that is not on the stack, or is already claimed by another input, is a compiler
      ' error.
      If stackIndex = -1 Then
        Throw New ApplicationException(My.Resources.Model_Strings.NeuronChipStack_RequestValueFromOutput_CompilerError)
      End If

      Dim valueInfo As OutputUsageInfo = Me.m_Values(stackIndex)
      ' A copy is pushed onto #0 for this consumer, so the original shifts one slot deeper and
      ' keeps its place with one use fewer.
      If valueInfo.UsageCount > 1 Then
        ' If the value is needed more than once, we must duplicate it first.
        Dim pushInstruction As Instruction = Me.m_Compiler.CreateInstruction(InstructionCode.Push)
        pushInstruction.Comment = "Copy output '" & node.FromPort.Name & "' of block '" & node.FromPort.Block.NamePath & "'  (#" & stackIndex & " on the stack)"
        pushInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(stackIndex))

        Output.AddCodeInstruction(pushInstruction)

        ' The value is now at the head of the stack (#0).
        ' The duplicate value is now in index #0
        ' and the consumed value is now in index #1 and will be move in the right place.
        WriteAndVerifyValue(0, New OutputUsageInfo(node.FromPort, 1))

        valueInfo.DecrementUsage()

        ' Now that a copy of the value is made, we must move the value that is at the top of the stack.
        stackIndex = 0
        valueInfo = Me.m_Values(0)
      End If

      ' Verify whether the value must be moved.
      If stackIndex < minIndex Or stackIndex > maxIndex Then
        ' An Exchange is used when the value is one slot from minIndex, and any other distance
        ' uses a Move. The value always lands on minIndex, never elsewhere in the range.
        Dim moveInstruction As Instruction

        ' Verify whether it is more adequate to exchange the node with its preceding node.
        If Math.Abs(stackIndex - minIndex) = 1 Then
          ' The exchange will move the node output up or down on the stack while the other node's output is replaced.
          moveInstruction = Me.m_Compiler.CreateInstruction(InstructionCode.Exchange)
          moveInstruction.Comment = "Exchange output '" & node.FromPort.Name & "' of block '" & node.FromPort.Block.NamePath & "'  (#" & stackIndex & " on the stack) with #" & minIndex
        Else
          moveInstruction = Me.m_Compiler.CreateInstruction(InstructionCode.Move)
          moveInstruction.Comment = "Move output '" & node.FromPort.Name & "' of block '" & node.FromPort.Block.NamePath & "'  (#" & stackIndex & " on the stack) to #" & minIndex
        End If

        moveInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(stackIndex))
        moveInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(minIndex))

        Output.AddCodeInstruction(moveInstruction)

        ' Move the output
        Me.m_Values.RemoveAt(stackIndex)
        ' Removing before inserting follows the Move, with the entries between the two indices
        ' shifting by one.
        WriteAndVerifyValue(minIndex, valueInfo)
        stackIndex = minIndex
      End If

      ' Marking the consumer stops later requests from picking this same entry.
      Me.m_Values(stackIndex).ConsumedBy = consumedBy
    End Sub

    ''' <summary>
    ''' Gathers the values consumed by a block at the top of the stack and pushes every other value
    ''' below them. Example: [A, X, B], with A and B consumed by the block, becomes [A, B, X] after
    ''' one Exchange of #1 and #2.
    ''' </summary>
    Public Sub MoveNotConsumedOutputsOutsideRange(ByVal consumedBy As Block)
      ' Look for the limit of the range.
      Dim inputRangeEnd As Integer = -1
      ' The deepest value consumed by the block marks the end of the range. When there is none,
      ' inputRangeEnd stays -1 and nothing is moved.
      For i As Integer = m_Values.Count - 1 To 0 Step -1
        If Me.m_Values(i).ConsumedBy IsNot Nothing AndAlso Me.m_Values(i).ConsumedBy.Block Is consumedBy Then
          inputRangeEnd = i
          Exit For
        End If
      Next

      Dim nextAvailableIndex As Integer = inputRangeEnd
      For i As Integer = inputRangeEnd To 0 Step -1
        If Me.m_Values(i).ConsumedBy Is Nothing OrElse Me.m_Values(i).ConsumedBy.Block IsNot consumedBy Then
          ' A value one slot above the free index is exchanged, and one further up is moved.
          If i = nextAvailableIndex - 1 Then
            Dim moveInstruction = Me.m_Compiler.CreateInstruction(InstructionCode.Exchange)
            moveInstruction.Comment = "Move not consumed value outside inputs range"
            moveInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(i))
            moveInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(nextAvailableIndex))

            Output.AddCodeInstruction(moveInstruction)
          ElseIf i <> nextAvailableIndex Then
            ' Move the output
            Dim moveInstruction = Me.m_Compiler.CreateInstruction(InstructionCode.Move)
            moveInstruction.Comment = "Move not consumed value outside inputs range"
            moveInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(i))
            moveInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(nextAvailableIndex))

            Output.AddCodeInstruction(moveInstruction)
          End If
          ' Each value taken out takes the deepest free slot, and the free slot then shifts one
          ' step toward the top.
          Dim valueInfo As OutputUsageInfo = Me.m_Values(i)
          Me.m_Values.RemoveAt(i)
          WriteAndVerifyValue(nextAvailableIndex, valueInfo)
          nextAvailableIndex -= 1
        End If
      Next

    End Sub

    '''<summary>
    ''' Request a permanent value. Place it at the top of the stack.
    '''</summary>
    '''<param name="node">The compilation node responsible for the output.</param>
    Public Sub RequestPermanentValue(ByVal node As CompilationNode)
      Dim port As IOutputPort = node.FromPort

      port = AddPermanentPort(node, port)

      ' PushReverse reads the port's slot, which is its index in PersistentValuePorts.
      ' AddPermanentPort must run first so that the index exists and the init instruction is
      ' emitted.
      Dim pushInstruction As Instruction = Me.Compiler.CreateInstruction(InstructionCode.PushReverse)
      pushInstruction.Comment = "Get the value of a permanent output port. (Port '" & port.Name & "' of block '" & port.Block.NamePath & "')"
      pushInstruction.Parameters.Add(Compiler.CreateCollectionIndexParameter(Output.PersistentValuePorts, port))

      Output.AddCodeInstruction(pushInstruction)

      ' Recorded with usage count 0, so a later request moves this entry without copying it.
      Me.WriteAndVerifyValue(0, New OutputUsageInfo(node.FromPort, 0))
    End Sub

    '''<summary>
    ''' Get the index of a specific output value on the stack.
    '''</summary>
    '''<param name="output">the port whose stack index in needed.</param>
    '''<param name="startIndex">the index that should be used as the start index. The search will be done from this index to the top of the stack.</param>
    '''<param name="includeValuesToConsume">indicates whether to search in the values that should be consumed out of the current expression.</param>
    '''<returns>-1 if the value is not found; otherwise the stack index of the requested value.</returns>
    Private Function GetOutputStackIndex(ByVal output As IOutputPort, ByVal startIndex As Integer, ByVal includeValuesToConsume As Boolean) As Integer

      ' With includeValuesToConsume False, claimed entries are skipped, so two inputs fed by one
      ' output find two separate entries.
      For i As Integer = startIndex To m_Values.Count - 1
        If includeValuesToConsume Then
          If m_Values(i).Output Is output Then
            Return (i)
          End If
        Else
          If m_Values(i).ConsumedBy Is Nothing AndAlso m_Values(i).Output Is output Then
            Return (i)
          End If
        End If
      Next
      Return (-1)
    End Function

    '''<summary>
    ''' Get the index of a specific input on the stack.
    '''</summary>
    '''<param name="consumedBy">the input port whose stack index in needed.</param>
    '''<param name="startIndex">the index that should be used as the start index. The search will be done from this index to the top of the stack.</param>
    '''<returns>-1 if the value is not found; otherwise the stack index of the requested value.</returns>
    Protected Function GetStackIndexOfConsumedValue(ByVal consumedBy As IInputPort, ByVal startIndex As Integer) As Integer
      For i As Integer = startIndex To m_Values.Count - 1
        If m_Values(i).ConsumedBy Is consumedBy Then
          Return (i)
        End If
      Next
      Return (-1)
    End Function

    '''<summary>
    ''' Write an output value in permanent memory.
    '''</summary>
    '''<param name="node">The compilation node responsible for the output.</param>
    '''<param name="port">The port for which the value is written.</param>
    Public Sub WritePermanentValue(ByVal node As CompilationNode, ByVal port As IOutputPort)
      ' The reset and write sequence runs only when both the node and the port persist.
      If node.PersistValue AndAlso port.Persist Then
        Dim pushInstruction As Instruction = Me.m_Compiler.CreateInstruction(InstructionCode.Push)
        pushInstruction.Comment = "Copy TOS for writing to persistent value."
        pushInstruction.Parameters.Add(Me.Compiler.CreateStackPointerParameter(0))

        Dim readResetFlagInstruction As Instruction = Me.Compiler.CreateInstruction(InstructionCode.ReadResetPersistentValueFlag)
        readResetFlagInstruction.Comment = "Read the reset flag for persistent value #" & port.PersistentValueIndex
        readResetFlagInstruction.Parameters.Add(Me.Compiler.CreateStackPointerParameter(port.PersistentValueIndex))

        Dim writePersistentDataInstruction As Instruction = Me.Compiler.CreateInstruction(InstructionCode.WritePersistentData)
        writePersistentDataInstruction.Comment = "Write to persistent value #" & port.PersistentValueIndex
        writePersistentDataInstruction.Parameters.Add(Me.Compiler.CreateStackPointerParameter(port.PersistentValueIndex))

        ' Branches to the copy when the flag is zero, which skips the Drop and the PushData.
        Dim branchInstruction As Instruction = Me.Compiler.CreateBranchInstruction(InstructionCode.BranchZero, _
                                                                                   "If the reset flag is not set, skip the next instructions.", _
                                                                                   pushInstruction)

        Dim dropInstruction As Instruction = Me.Compiler.CreateInstruction(InstructionCode.Drop)
        dropInstruction.Comment = "Drop the value that is currently on TOS."
        dropInstruction.Parameters.Add(Me.Compiler.CreateStackPointerParameter(0))

        Dim pushDataInstruction As Instruction = Me.Compiler.CreateInstruction(InstructionCode.PushData)
        pushDataInstruction.Comment = "Push 0 to reset the value"
        pushDataInstruction.Parameters.Add(Me.Compiler.CreateDataParameter(0.0))

        ' Emitted order is read flag, branch, drop TOS, push 0, copy TOS, write. When the flag is
        ' set, TOS is replaced by 0 before it is copied and written. None of these instructions
        ' change m_Values; only the PopReverse below is recorded.
        Output.AddCodeInstruction(readResetFlagInstruction)
        Output.AddCodeInstruction(branchInstruction)
        Output.AddCodeInstruction(dropInstruction)
        Output.AddCodeInstruction(pushDataInstruction)
        Output.AddCodeInstruction(pushInstruction)
        Output.AddCodeInstruction(writePersistentDataInstruction)
      End If

      ' The pop uses the slot of the port returned by AddPermanentPort, which may differ from the
      ' port passed in.
      port = AddPermanentPort(node, port)

      Dim popInstruction As Instruction = Me.Compiler.CreateInstruction(InstructionCode.PopReverse)
      popInstruction.Comment = "Write permanent output port to reverse stack"
      popInstruction.Parameters.Add(Me.Compiler.CreateCollectionIndexParameter(Output.PersistentValuePorts, port))

      Output.AddCodeInstruction(popInstruction)

      ' The value is consumed.
      Me.m_Values.RemoveAt(0)
    End Sub

    '''<summary>
    ''' Write an output value at the top of the stack, consuming all the inputs.
    '''</summary>
    '''<param name="node">the node of whose output is the value to push.</param>
    '''<param name="usageCount">the number of times the output value can be used as input of another block.</param>
    Public Sub WriteValue(ByVal node As CompilationNode, ByVal usageCount As Integer)
      ' An output with no consumer is neither recorded, converted nor persisted.
      If usageCount = 0 Then Exit Sub

      Dim value As New OutputUsageInfo(node.FromPort, usageCount)

      ' Push the value at the top of the stack
      WriteAndVerifyValue(0, value)
      ' Conversion is applied to the new TOS after it is recorded.
      ApplyOutputPortConversion(node.FromPort)

      If node.PersistValue Then
        If node.ReadFromPersistent Then
          ' Make a copy of the value at the top of the stack
          Dim dupInstruction As Instruction = Me.m_Compiler.CreateInstruction(InstructionCode.Push)
          dupInstruction.Comment = "Copy TOS for writing to reverse stack."
          dupInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(0))

          Output.AddCodeInstruction(dupInstruction)

          ' Since we have just pushed a copy of the value, the value must be consumed one more time.
          value.DecrementUsage()

          ' The same OutputUsageInfo is inserted twice, so both entries share one usage count.
          ' WritePermanentValue then removes the top entry, and the decrement stays on the entry
          ' left below.
          WriteAndVerifyValue(0, value)
        End If

        WritePermanentValue(node, node.FromPort)
      End If
    End Sub

    Public Sub WriteValue(ByVal port As IOutputPort, ByVal usageCount As Integer)
      Dim value As New OutputUsageInfo(port, usageCount)

      ' Push the value at the top of the stack
      ApplyOutputPortConversion(port)
      ' This overload records the value even when usageCount is 0, and it converts before
      ' recording.
      WriteAndVerifyValue(0, value)
    End Sub

    '''<summary>
    ''' Get the stack index needed to consume a constant in the right order of the inputs.
    '''</summary>
    '''<param name="consumedBy">the block that consumes the constant value.</param>
    '''<param name="constant">The constant value.</param>
    '''<param name="index">the index at which the constant value should be pushed.</param>
    Public Sub WriteConstantToConsumeAtIndex(ByVal consumedBy As Block, ByVal constant As Double, ByVal index As Integer, ByVal comment As String)
      ' Push the value in the stack (index #0)
      Dim instruction As Instruction = Me.m_Compiler.CreateInstruction(InstructionCode.PushData)
      ' Only instructions are emitted; m_Values is not changed here. Index 0 needs no move, index
      ' 1 an Exchange, and any higher index a Move.
      instruction.Comment = comment
      instruction.Parameters.Add(Me.m_Compiler.CreateDataParameter(constant))

      Output.AddCodeInstruction(instruction)

      If index = 1 Then
        instruction = Me.m_Compiler.CreateInstruction(InstructionCode.Exchange)
        instruction.Comment = "Move constant value to index #" & index
        instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(0))
        instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(1))

        Output.AddCodeInstruction(instruction)
      ElseIf index > 1 Then
        instruction = Me.m_Compiler.CreateInstruction(InstructionCode.Move)
        instruction.Comment = "Move constant value to index #" & index
        instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(0))
        instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(index))

        Output.AddCodeInstruction(instruction)
      End If
    End Sub

    '''<summary>
    ''' Move an output value to index
    '''</summary>
    '''<param name="output">Value to move</param>
    '''<param name="index">Target index</param>
    Public Sub MoveOutputValueAtIndex(ByVal output As IOutputPort, ByVal index As Integer)
      ' Includes entries already claimed by an input, unlike RequestValueFromOutput.
      Dim outputIndex As Integer = GetOutputStackIndex(output, 0, True)
      If outputIndex <> index Then
        Dim instruction As Instruction
        If Math.Abs(outputIndex - index) = 1 Then
          instruction = Me.m_Compiler.CreateInstruction(InstructionCode.Exchange)
          instruction.Comment = "Move value from index #" & outputIndex & " to index #" & index
          instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(outputIndex))
          instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(index))
        Else
          instruction = Me.m_Compiler.CreateInstruction(InstructionCode.Move)
          instruction.Comment = "Move value from index #" & outputIndex & " to index #" & index
          instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(outputIndex))
          instruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(index))
        End If
        Me.Output.AddCodeInstruction(instruction)

        Dim val As OutputUsageInfo = Me.m_Values(outputIndex)
        Me.m_Values.RemoveAt(outputIndex)
        WriteAndVerifyValue(index, val)
      End If
    End Sub

    '''<summary>
    ''' Write a value that is a permanent value (that is, values that should be remembered from one step to another), possibly from a permanent port.
    '''</summary>
    '''<param name="node">The node for which the inputs must be consumed.</param>
    Public Sub WritePermanentValueFromStack(ByVal node As CompilationNode)
      ' Registers the port first so that its slot and init instruction exist before the value is
      ' requested and written.
      AddPermanentPort(node, node.FromPort)

      ' The permanent value is read and pushed on the stack.
      Me.RequestValueFromOutput(node, 0, 0, node.ToPort)

      WritePermanentValue(node, node.FromPort)
    End Sub

#End Region

#Region "Private methods"

    '''<summary>
    ''' Write a value on the stack, verifying whether the index is valid.
    '''</summary>
    '''<param name="index">the index at which the value should be pushed.</param>
    '''<param name="value">the value to push.</param>
    Private Sub WriteAndVerifyValue(ByVal index As Integer, ByVal value As OutputUsageInfo)
      ' An index at or past Count appends the value at the deepest position.
      If index >= Me.Count Then
        ' If the index is not valid, add the value at the end of the stack.
        Me.m_Values.Add(value)
      Else
        Me.m_Values.Insert(index, value)
      End If

    End Sub

    '''<summary>
    ''' Remove the inputs of a specific node from the stack.
    '''</summary>
    '''<param name="node">the node whose inputs must be removed from the stack.</param>
    Public Sub RemoveInputsOfNode(ByVal node As CompilationNode)
      ' Only entries at the top are removed, stopping at the first one not consumed by this block,
      ' and no instruction is emitted.
      While m_Values.Count > 0 AndAlso m_Values(0).ConsumedBy IsNot Nothing AndAlso m_Values(0).ConsumedBy.Block Is node.Block
        m_Values.RemoveAt(0)
      End While
    End Sub

    '''<summary>
    ''' Remove a specific value from the stack.
    '''</summary>
    '''<param name="index">the index of the value to remove.</param>
    Public Sub RemoveValueAt(ByVal index As Integer)
      m_Values.RemoveAt(index)
    End Sub

    '''<summary>
    ''' Remove all values that are not rompletely computed by a list of nodes (typically, the end-point nodes).
    '''</summary>
    '''<param name="rootNodes">The collection of nodes for which the output values must be the only remaining variables on the stack.</param>
    Public Sub RemoveValuesNotInRootNodes(ByVal rootNodes As List(Of CompilationNode))
      Dim rootNodesPositions As New List(Of Integer)
      Dim outputPosition As Integer
      ' Claims are cleared so every value can be found again. Each root then claims one entry, so
      ' two roots on one output need two separate entries.
      For Each value As OutputUsageInfo In m_Values
        value.ConsumedBy = Nothing
      Next

      For Each rootNode As CompilationNode In rootNodes
        outputPosition = Me.GetOutputStackIndex(rootNode.FromPort, 0, False)

        If outputPosition <> -1 Then
          Me.m_Values(outputPosition).ConsumedBy = rootNode.ToPort
          rootNodesPositions.Add(outputPosition)
        End If
      Next

      ' Dropping from the deepest index upward keeps the recorded positions valid, because
      ' removing index i never shifts a smaller index.
      For index As Integer = Me.m_Values.Count - 1 To 0 Step -1
        If rootNodesPositions.Contains(index) = False Then
          ' The value must be removed from the stack, because it was not just read as a part of
          ' a parameter list.
          ' Create the drop instruction.
          Dim dropInstruction As Instruction
          Dim valueInfo As OutputUsageInfo = Me.m_Values(index)
          If valueInfo.Output IsNot Nothing Then
            dropInstruction = Me.m_Compiler.CreateInstruction(InstructionCode.Drop)
            dropInstruction.Comment = "Drop unused output '" & valueInfo.Output.Name & "' of block '" & valueInfo.Output.Block.NamePath & "'  (#" & index & " on the stack)"
          Else
            dropInstruction = Me.m_Compiler.CreateInstruction(InstructionCode.Drop)
            dropInstruction.Comment = "Drop output unknown unused output (#" & index & " on the stack)"
          End If
          dropInstruction.Parameters.Add(Me.m_Compiler.CreateStackPointerParameter(index))

          Output.AddCodeInstruction(dropInstruction)

          Me.m_Values.RemoveAt(index)
        End If
      Next
    End Sub

    '''<summary>
    ''' Add a permanent port that will be written to persistent value (EEPROM).
    '''</summary>
    '''<param name="port">the output port to add.</param>
    Public Function AddPermanentPort(ByVal node As CompilationNode, ByVal port As IOutputPort) As IOutputPort
      ' Exported outputs and output buffers map to one port, so the same value gets a single
      ' reverse-stack slot.
      If TypeOf (port) Is ExportedOutputPort Then
        port = CType(port, ExportedOutputPort).PhysicalConnectionPort
      End If

      If TypeOf (port.Block) Is OutputBuffer Then
        port = CType(port.Block, OutputBuffer).ExportedOutput
      End If

      ' The init instruction is emitted once, on the first registration of a port. It either
      ' restores from persistent data or pushes the port's InitialValue.
      If Not Output.PersistentValuePorts.Contains(port) Then
        Output.PersistentValuePorts.Add(port)

        If (node.PersistValue OrElse node.ReadFromPersistent) AndAlso port.Persist Then
          Dim theBlock As Block = node.Block
          If TypeOf theBlock Is OutputBuffer Then
            theBlock = CType(theBlock, OutputBuffer).ExportedOutput.Block
          End If

          Dim comment As String = "Read persistent value #" & port.PersistentValueIndex & " to restore the value of the block " & _
                                  theBlock.Document.Name
          Dim readInstruction As Instruction = m_Compiler.CreateInstruction(InstructionCode.ReadPersistentData)
          readInstruction.Comment = comment
          readInstruction.Parameters.Add(Me.Compiler.CreateStackPointerParameter(port.PersistentValueIndex))

          Output.AddInitInstruction(readInstruction)
        Else
          ' A permanent port should be read the first step of the compilation.
          Dim comment As String = "Push " & port.InitialValue & " to the reverse stack as the initial value for a permanent output port. (Port '" & port.Name & "' of block '" & port.Block.NamePath & "')"
          Dim readDataInstruction As Instruction = Me.Compiler.CreateInstruction(InstructionCode.PushData)
          readDataInstruction.Comment = comment
          readDataInstruction.Parameters.Add(Me.Compiler.CreateDataParameter(port.InitialValue))

          Output.AddInitInstruction(readDataInstruction)
        End If

      End If

      Return port
    End Function

    '''<summary>
    ''' Apply the conversion on all node inputs (if any).
    '''</summary>
    '''<param name="fromNode">the node from where the conversions must be applied.</param>
    Private Sub ApplyInputPortsConversion(ByVal fromNode As CompilationNode)
      Dim node As CompilationNode
      For j As Integer = fromNode.Nodes.Count - 1 To 0 Step -1
        node = fromNode.Nodes(j)
        ' Values are found by their consumer, so this relies on ConsumedBy having been set when
        ' the inputs were placed.
        If node.ToPort.HasConfiguration AndAlso node.ToPort.Configuration.UnitConversion IsNot Nothing Then
          Dim conversion As PortConversionInfo = node.ToPort.Configuration.UnitConversion

          Dim multiplier As Single = conversion.GetConversionMultiplier(fromNode.Block.Project)
          Dim offset As Single = conversion.GetConversionOffset(fromNode.Block.Project)
          ' A multiplier of 1 with an offset of 0 emits nothing.
          If multiplier <> 1 OrElse offset <> 0 Then
            ConvertValueAtIndex(GetStackIndexOfConsumedValue(node.ToPort, 0), multiplier, offset, False)
          End If
        End If
      Next

    End Sub

    '''<summary>
    ''' Apply the conversion on all node inputs (if any).
    '''</summary>
    '''<param name="port">the node from where the conversions must be applied.</param>
    Private Sub ApplyOutputPortConversion(ByVal port As IOutputPort)
      If port.HasConfiguration AndAlso port.Configuration.UnitConversion IsNot Nothing Then

        Dim conversion As PortConversionInfo = port.Configuration.UnitConversion

        Dim multiplier As Single = conversion.GetConversionMultiplier(port.Block.Project)
        Dim offset As Single = conversion.GetConversionOffset(port.Block.Project)
        If multiplier <> 1 OrElse offset <> 0 Then
          ConvertValueAtIndex(0, multiplier, offset, True)
        End If
      End If

    End Sub

    '''<summary>
    ''' Multiply and offset a value at a specific index.
    '''</summary>
    '''<param name="index">the index of the value to convert.</param>
    '''<param name="multiplier">the multiplier.</param>
    '''<param name="offset">the value that should be added after the multiplication.</param>
    '''<param name="isOutput">Tells whether the port is an output port.</param>
    Protected Overridable Sub ConvertValueAtIndex(ByVal index As Integer, ByVal multiplier As Single, ByVal offset As Single, ByVal isOutput As Boolean)
    End Sub

#End Region

#Region "Properties"

    '''<summary>
    ''' Get the number of values on the stack.
    '''</summary>
    Public ReadOnly Property Count() As Integer
      Get
        Return (Me.m_Values.Count)
      End Get
    End Property

#End Region

  End Class

End Namespace
