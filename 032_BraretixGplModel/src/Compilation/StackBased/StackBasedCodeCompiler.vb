Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms
Imports System.Reflection
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Network.Data


Namespace Compilation.StackBased
    ''' <summary>
    ''' Base for stack-machine code generators. Each block type maps to a callback that appends
    ''' instructions to Output. The Stack model tracks where values sit, so offsets in Push, Drop
    ''' and reverse-stack instructions line up. Subclasses supply the stack, the instruction
    ''' factories, the output and the compilation tree.
    ''' </summary>
    Public MustInherit Class StackBasedCodeCompiler
        Private m_Stack As Stack
        ''' <summary>
        ''' Keyed by exact block type. Because lookups walk base types, an entry for a subclass
        ''' takes precedence over one for its base.
        ''' </summary>
        Private m_CompilationMethods As New Dictionary(Of System.Type, Braretix.Gpl.Model.Compilation.StackBased.BlockCompilationCallback)
        Private m_ConnectionVerificationMethods As New Dictionary(Of System.Type, Braretix.Gpl.Model.Compilation.StackBased.BlockConnectionVerificationCallback)
        ''' <summary>
        ''' Blocks already verified in this compilation, so a block reached by several nodes is
        ''' checked once. Cleared by InitializeCompilation.
        ''' </summary>
        Private m_BlockConnectionsVerified As New List(Of Braretix.Gpl.Model.Shapes.Blocks.Block)

        Private m_GenerateDebugMessages As Boolean = True
        ''' <summary>
        ''' Shared by reference with nested composite compilers, so state set by a nested compiler
        ''' is visible to its parent.
        ''' </summary>
        Private m_CompilationStateObjects As System.Collections.Hashtable
        ''' <summary>
        ''' True inside a ForLoop whose DebugEnabled is False, and in everything nested in one.
        ''' </summary>
        Private m_IsInsideForLoop As Boolean
        Private m_Platform As Platforms.Platform

        ''' <summary>
        ''' Returns the compilation output.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property Output() As Braretix.Gpl.Model.Compilation.StackBased.StackBasedOutput

        ''' <summary>
        ''' Retrieves a reference to the compilation tree builder.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Protected MustOverride ReadOnly Property CompilationTree() As Braretix.Gpl.Model.Compilation.StackBased.CompilationTreeBuilder

        ''' <summary>
        ''' Creates a <see cref="Braretix.Gpl.Model.Compilation.StackBased.Stack">Stack</see> class instance.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function CreateStack() As Braretix.Gpl.Model.Compilation.StackBased.Stack

        ''' <summary>
        ''' Creates a <see cref="Instruction">Instruction</see> class instance.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function CreateInstruction(ByVal code As InstructionCode, ByVal comment As String, ByVal ParamArray parameters() As InstructionParameter) As Instruction

        ''' <summary>
        ''' Creates a branch <see cref="Instruction">Instruction</see> class instance.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function CreateBranchInstruction(ByVal branchCode As InstructionCode, ByVal comment As String, ByVal destinationInstruction As Instruction) As Instruction

        ''' <summary>
        ''' Creates a literal data parameter.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function CreateDataParameter(ByVal value As Double) As LiteralParameter

        ''' <summary>
        ''' Creates a stack pointer parameter.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function CreateStackPointerParameter(ByVal value As Integer) As LiteralParameter

        ''' <summary>
        ''' Creates a new collection index parameter.
        ''' </summary>
        ''' <param name="collection">Collection in which index will be searched.</param>
        ''' <param name="element">Element in which find index.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function CreateCollectionIndexParameter(ByVal collection As System.Collections.IEnumerable, ByVal element As Object) As CollectionIndexParameter

        ''' <summary>
        ''' Creates a <see cref="Braretix.Gpl.Model.Compilation.StackBased.StackBasedCompositeBlockCodeCompiler">StackBasedCompositeBlockCodeCompiler</see> class instance.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function CreateCompositeBlockCodeCompiler() As Braretix.Gpl.Model.Compilation.StackBased.StackBasedCompositeBlockCodeCompiler

        ''' <summary>
        ''' Creates a <see cref="Braretix.Gpl.Model.Compilation.StackBased.StackBasedOutput">StackBasedOutput</see> class instance.
        ''' </summary>
        ''' <param name="document"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function CreateCompilationOutput(ByVal document As Braretix.Gpl.Model.IDrawingDocument) As Braretix.Gpl.Model.Compilation.StackBased.StackBasedOutput

        ''' <summary>
        ''' platform storing information regarding code generation for a specific platform ( milano 13, jace ...)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Platform As platform
            Get
                Return m_Platform
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets a value indicating if the compiler will generate debug messages.
        ''' </summary>
        Public Overridable Property GenerateDebugMessages() As Boolean
            Get
                Return m_GenerateDebugMessages
            End Get
            Set(ByVal value As Boolean)
                m_GenerateDebugMessages = value
            End Set
        End Property
        ''' <summary>
        ''' Gets a reference to the currently used compilation stack.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Protected ReadOnly Property Stack() As Braretix.Gpl.Model.Compilation.StackBased.Stack
            Get
                Return m_Stack
            End Get
        End Property
        ''' <summary>
        ''' Gets a value indicating if the debug optimization will be activated or not. (default = true)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property EnableDebugPointOptimization As Boolean
            Get
                Return True
            End Get
        End Property
#Region " Initialization "
        Protected Sub New(platform As Platform)
            m_Platform = platform
            ' Initialize reads the platform's extensions, so m_Platform must be set first and must
            ' not be Nothing.
            Initialize()
        End Sub
        ''' <summary>
        ''' Initializes the current code compiler.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Initialize()
            ' Built-in callbacks are registered first. Platform extensions registered below
            ' replace them for the same type.
            Me.RegisterCompilationMethod(GetType(Braretix.Gpl.Model.Shapes.Blocks.CompositeBlock), AddressOf GenerateCompositeBlock)
            Me.RegisterCompilationMethod(GetType(InternalConstantNumeric), AddressOf GenerateInternalConstant)
            Me.RegisterCompilationMethod(GetType(InternalConstantEnum), AddressOf GenerateInternalConstant)
            Me.RegisterCompilationMethod(GetType(NullInternalConstant), AddressOf GenerateInternalConstant)
            Me.RegisterCompilationMethod(GetType(Add), AddressOf GenerateAdd)
            Me.RegisterCompilationMethod(GetType(Subtract), AddressOf GenerateSubtract)
            Me.RegisterCompilationMethod(GetType(Multiply), AddressOf GenerateMultiply)
            Me.RegisterCompilationMethod(GetType(MulDiv), AddressOf GenerateMulDiv)
            Me.RegisterCompilationMethod(GetType(Divide), AddressOf GenerateDivide)
            Me.RegisterCompilationMethod(GetType(Modulus), AddressOf GenerateModulus)
            Me.RegisterCompilationMethod(GetType(SquareRoot), AddressOf GenerateSquareRoot)
            Me.RegisterCompilationMethod(GetType(Absolute), AddressOf GenerateAbsolute)
            Me.RegisterCompilationMethod(GetType(Ceiling), AddressOf GenerateCeiling)
            Me.RegisterCompilationMethod(GetType(Floor), AddressOf GenerateFloor)
            Me.RegisterCompilationMethod(GetType(Round), AddressOf GenerateRound)
            Me.RegisterCompilationMethod(GetType(Minimum), AddressOf GenerateMinimum)
            Me.RegisterCompilationMethod(GetType(Maximum), AddressOf GenerateMaximum)
            Me.RegisterCompilationMethod(GetType(Average), AddressOf GenerateAverage)
            Me.RegisterCompilationMethod(GetType(Limit), AddressOf GenerateLimit)
            Me.RegisterCompilationMethod(GetType(Linear), AddressOf GenerateLinear)
            Me.RegisterCompilationMethod(GetType(Blocks.Conversion), AddressOf GenerateConversion)
            Me.RegisterCompilationMethod(GetType(UnitConversion), AddressOf GenerateUnitConversion)
            Me.RegisterCompilationMethod(GetType([Not]), AddressOf GenerateNot)
            Me.RegisterCompilationMethod(GetType([And]), AddressOf GenerateAnd)
            Me.RegisterCompilationMethod(GetType([Or]), AddressOf GenerateOr)
            Me.RegisterCompilationMethod(GetType([Xor]), AddressOf GenerateXor)
            Me.RegisterCompilationMethod(GetType(BitwiseAnd), AddressOf GenerateBitwiseAnd)
            Me.RegisterCompilationMethod(GetType(BitwiseOr), AddressOf GenerateBitwiseOr)
            Me.RegisterCompilationMethod(GetType(LeftShift), AddressOf GenerateLeftShift)
            Me.RegisterCompilationMethod(GetType(RightShift), AddressOf GenerateRightShift)
            Me.RegisterCompilationMethod(GetType(Blocks.Switch), AddressOf GenerateSwitch)
            Me.RegisterCompilationMethod(GetType(Multiplexer), AddressOf GenerateMultiplexer)
            Me.RegisterCompilationMethod(GetType(Equal), AddressOf GenerateEqual)
            Me.RegisterCompilationMethod(GetType(NotEqual), AddressOf GenerateNotEqual)
            Me.RegisterCompilationMethod(GetType(LessThan), AddressOf GenerateLessThan)
            Me.RegisterCompilationMethod(GetType(LessOrEqual), AddressOf GenerateLessOrEqual)
            Me.RegisterCompilationMethod(GetType(GreaterThan), AddressOf GenerateGreaterThan)
            Me.RegisterCompilationMethod(GetType(GreaterOrEqual), AddressOf GenerateGreaterOrEqual)
            Me.RegisterCompilationMethod(GetType(OutgoingTag), AddressOf GenerateOutgoingTag)
            Me.RegisterCompilationMethod(GetType(IncomingTag), AddressOf GenerateIncomingTag)
            Me.RegisterCompilationMethod(GetType(OutputBuffer), AddressOf GenerateOutputBuffer)
            Me.RegisterCompilationMethod(GetType(Startup), AddressOf GenerateStartup)
            Me.RegisterCompilationMethod(GetType(Monitor), AddressOf GenerateMonitor)
            Me.RegisterCompilationMethod(GetType(ForLoopIndex), AddressOf GenerateForLoopIndex)
            ' Registered on Block itself, so the base-type walk in VerifyBlockConnectionsForNode
            ' always finds a method for any Block-derived type.
            Me.RegisterConnectionVerificationMethod(GetType(Block), AddressOf VerifyBlockConnections)

            ' Only StackBasedPlatformExtension instances contribute. Extensions are applied in the
            ' order returned, so a later one wins for the same block type.
            For Each stackBasedExtension In Me.Platform.GetPlatformExtensions.OfType(Of StackBasedPlatformExtension)
                For Each compilationMethod In stackBasedExtension.CompilationMethods
                    Me.RegisterCompilationMethod(compilationMethod.Key, compilationMethod.Value)
                Next

                For Each connectionVerificationMethod In stackBasedExtension.ConnectionVerificationMethods
                    Me.RegisterConnectionVerificationMethod(connectionVerificationMethod.Key, connectionVerificationMethod.Value)
                Next
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Registers a compilation method.
        ''' </summary>
        ''' <param name="blockType"></param>
        ''' <param name="method"></param>
        ''' <remarks></remarks>
        Protected Sub RegisterCompilationMethod(ByVal blockType As System.Type, ByVal method As Braretix.Gpl.Model.Compilation.StackBased.BlockCompilationCallback)
            ' A duplicate registration is replaced, not rejected, so the last registration for a
            ' type wins.
            If m_CompilationMethods.ContainsKey(blockType) Then
                m_CompilationMethods.Remove(blockType)
            End If
            m_CompilationMethods.Add(blockType, method)
        End Sub
        ''' <summary>
        ''' Registers a connection verification method.
        ''' </summary>
        ''' <param name="blockType"></param>
        ''' <param name="method"></param>
        ''' <remarks></remarks>
        Protected Sub RegisterConnectionVerificationMethod(ByVal blockType As System.Type, ByVal method As Braretix.Gpl.Model.Compilation.StackBased.BlockConnectionVerificationCallback)
            ' Same last-wins rule as RegisterCompilationMethod.
            If m_ConnectionVerificationMethods.ContainsKey(blockType) Then
                m_ConnectionVerificationMethods.Remove(blockType)
            End If
            m_ConnectionVerificationMethods.Add(blockType, method)
        End Sub
        ''' <summary>
        ''' Initializes the current compilation by setting up internal references to current compilation documents, constants and other arrays.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub InitializeCompilation()
            ' Without this reset, blocks verified in a previous run would be skipped.
            m_BlockConnectionsVerified.Clear()

            m_Stack = Me.CreateStack()
            Me.Output.BeginCompilation()

            ' Composite blocks are compiled before the main tree and after the fresh stack is
            ' created. This lets GenerateCompositeBlock find each block's output in
            ' CompositeBlockOutputs and branch to its first instruction.
            Me.CompileCompositeBlocks()
        End Sub
        ''' <summary>
        ''' Creates a <see cref="Braretix.Gpl.Model.Compilation.StackBased.Instruction">Instruction</see> class instance.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CreateInstruction(ByVal code As InstructionCode) As Instruction
            Return CreateInstruction(code, String.Empty, Nothing)
        End Function
        ''' <summary>
        ''' Creates a <see cref="Braretix.Gpl.Model.Compilation.StackBased.Instruction">Instruction</see> class instance.
        ''' </summary>
        ''' <param name="code"></param>
        ''' <param name="comment"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CreateInstruction(ByVal code As InstructionCode, ByVal comment As String) As Instruction
            Return CreateInstruction(code, comment, Nothing)
        End Function
        ''' <summary>
        ''' Checks if each node can be compiled and compiles them else.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub CompileTree()
            Dim i As Integer = 0
            ' Count is reread on every pass, so root nodes appended while compiling, for example
            ' through AddCompilationRootNodes, are compiled in the same pass.
            While i < CompilationTree.RootNodes.Count
                Me.CompileTreeNode(CompilationTree.RootNodes(i))
                i += 1
            End While
        End Sub
        ''' <summary>
        ''' Compiles the specified node and all its children.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Protected Sub CompileTreeNode(ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode)
            'start by compiling all children nodes
            CompileChildrenNodes(node)

            'verify block connections if not already done
            VerifyBlockConnectionsForNode(node)

            ' Children are compiled first, so their values are on the stack before this node
            ' consumes them. Input (write-mode) code is emitted before output (read-mode) code
            ' when both flags are set.
            If (node.GenerationMode And InstructionGenerationMode.WriteValue) = InstructionGenerationMode.WriteValue Then
                'node must be compiled in write mode
                CompileNodeInWriteMode(node)
            End If

            If (node.GenerationMode And InstructionGenerationMode.ReadValue) = InstructionGenerationMode.ReadValue Then
                'node must be compiled in read mode
                CompileNodeInReadMode(node)
            ElseIf node.ReadFromPersistent Then
                ' Used only when the read flag is clear. The value then comes from a permanent
                ' buffer and is not recomputed.
                CompileNodeInPersistentReadMode(node)
            End If
        End Sub
        ''' <summary>
        ''' Compiles the children nodes of the specified node.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Private Sub CompileChildrenNodes(ByVal node As CompilationNode)
            ' Recursion is depth first, so tree depth becomes call depth.
            For Each subNode As CompilationNode In node.Nodes
                'compile node in write mode
                CompileTreeNode(subNode)
            Next
        End Sub
        ''' <summary>
        ''' Compiles a block from its type.
        ''' </summary>
        ''' <param name="node">Node holding a reference to the block to compile.</param>
        ''' <param name="generationMode"></param>
        ''' <param name="port"></param>
        ''' <remarks></remarks>
        Private Sub CompileBlockFromType(ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode, ByVal generationMode As Braretix.Gpl.Model.Compilation.StackBased.InstructionGenerationMode, ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort)
            Dim blockType As System.Type = node.Block.GetType
            Dim method As BlockCompilationCallback = Nothing

            'retrieve proper method
            While method Is Nothing AndAlso blockType IsNot GetType(Block)
                ' The most-derived registration wins, and a miss moves the search to the base
                ' type. Block itself is never looked up here.
                If Not m_CompilationMethods.TryGetValue(blockType, method) Then
                    blockType = blockType.BaseType
                End If
            End While

            ' Reached when neither the block's type nor any base type below Block has a
            ' registration.
            If method Is Nothing Then
                'if no method is found throw an exception
                Throw New System.Exception(String.Format(My.Resources.Model_Strings.NeuronChipCodeCompiler_CompileBlockFromType_NoMethodDefined, node.Block.GetType.FullName))
            Else
                'call the method for the proper node
                Try
                    ' A KeyNotFoundException from the callback is rethrown with the block's
                    ' NamePath. Any other exception passes through unchanged.
                    method.Invoke(Me, node, generationMode, port)
                Catch ex As System.Collections.Generic.KeyNotFoundException
                    Throw New System.Exception(String.Format(My.Resources.Model_Strings.NeuronChipCodeCompiler_CompileBlockFromType_ErrorCompiling, node.Block.NamePath))
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Compiles the specified node and all its inputs in write mode.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Private Sub CompileNodeInWriteMode(ByVal node As CompilationNode)
            'remove redundant inputs
            Me.Stack.PlaceValuesInProperOrder(node)
            'place input dependencies on stack
            Dim temporaryPortsOnReverseStack As List(Of Blocks.IOutputPort) = SetupInputDependencies(node)

            'remove all node inputs from the stack
            If Not TypeOf node.Block Is OutputBuffer Then
                ' OutputBuffer keeps its inputs in the stack model. PlaceOutputDependenciesOnStack
                ' also skips dependency handling for it.
                Me.Stack.RemoveInputsOfNode(node)
            End If

            ' A childless composite has no input loop to drive its callback, so it is called once
            ' here with port Nothing.
            If TypeOf node.Block Is Braretix.Gpl.Model.Shapes.Blocks.CompositeBlock AndAlso node.Nodes.Count = 0 Then
                'this is a dead end, node is not connected so write 0 to the inputs
                'not using stack or anything like it, directly calling the block
                Me.CompileBlockFromType(node, InstructionGenerationMode.WriteValue, Nothing)
            Else
                ' place values on the stack for each inputs, compile from top to bottom
                Me.CompileNodeInputs(node, temporaryPortsOnReverseStack)
            End If

        End Sub

        ''' <summary>
        ''' For ports that are used as dependencies, writes the value from the output to the reverse stack.
        ''' </summary>
        ''' <param name="node">Node to be compiled.</param>
        ''' <returns>Collection of output values that will be put on reverse stack until this node's execution is done.</returns>
        ''' <remarks></remarks>
        Private Function SetupInputDependencies(node As CompilationNode) As List(Of Blocks.IOutputPort)
            ' Holds output ports whose values were popped to the reverse stack. A port's position
            ' in this list is its slot offset past PersistentValuePorts, and
            ' PlaceInputDependenciesOnStack finds it again with IndexOf.
            Dim temporaryPortsOnReverseStack As New List(Of Blocks.IOutputPort)
            'verify any dependencies
            For i As Integer = node.Nodes.Count - 1 To 0 Step -1
                ' A source port that feeds several inputs is staged only once. Later inputs reuse
                ' the same reverse-stack slot.
                If temporaryPortsOnReverseStack.Contains(node.Nodes(i).FromPort) Then
                    'already treated
                    Continue For
                End If
                If node.Nodes(i).ToPort.HasConfiguration Then
                    If TypeOf node.Nodes(i).ToPort.Configuration Is Blocks.InputPortConfiguration Then
                        ' Only DependencyOnly ports are staged here, and only when their source
                        ' depends on this block's inputs and is not read from a permanent buffer.
                        ' Persistent sources are read directly in PlaceInputDependenciesOnStack.
                        If CType(node.Nodes(i).ToPort.Configuration, Blocks.InputPortConfiguration).DependencyOnly AndAlso node.Nodes(i).IsBlockHasInputDependency(node.Block) AndAlso Not node.Nodes(i).ReadFromPersistent Then
                            'dependency found that must be added so put the value on the stack (generation mode is partial only so that the instruction will not be generated only placed in the executed instructions)
                            Me.Stack.RequestValueFromOutput(node.Nodes(i), 0, 0, node.Nodes(i).ToPort)
                            'write the offset value if offset is present
                            Dim offsetValue As Integer = CType(node.Nodes(i).ToPort.Configuration, Blocks.InputPortConfiguration).DependencyOffsetValue
                            ' The offset is added before the value is stored, so readers get the
                            ' adjusted value. A source of 10 with offset 2 is stored as 12.
                            If offsetValue <> 0 Then
                                Me.Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.PushData, "Push offset value of " & offsetValue & " for the port " & node.Nodes(i).ToPort.Name, Me.CreateDataParameter(offsetValue)))
                                Me.Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.Addition))
                            End If
                            Dim code As Instruction = Me.CreateInstruction(InstructionCode.PopReverse)
                            code.Comment = "Write the value to reverse stack since it is used for dependencies."
                            ' With ReturnCollectionCount set, the parameter refers to the count of
                            ' PersistentValuePorts plus CollectionCountOffset, so temporaries sit
                            ' just past the persistent values. With 5 persistent ports, the first
                            ' temporary uses 5 and the second uses 6.
                            Dim index As CollectionIndexParameter = Me.CreateCollectionIndexParameter(Me.Output.PersistentValuePorts, Nothing)
                            index.ReturnCollectionCount = True
                            ' This must be read before the Add below. Taken afterwards, it would
                            ' point one slot too far.
                            index.CollectionCountOffset = temporaryPortsOnReverseStack.Count
                            code.Parameters.Add(index)
                            temporaryPortsOnReverseStack.Add(node.Nodes(i).FromPort)
                            'write the output value, which should pop off the value from the stack and place it in reverse stack
                            Me.Output.AddCodeInstruction(code)
                            'remove the added value from offset the stack since it will be added again by following instructions to write the value
                            Me.Stack.RemoveValueAt(0)
                        End If
                    End If
                End If
            Next
            'update reverse stack temporary values
            Me.Output.AjustNumberOfTemporaryValuesOnReverseStack(temporaryPortsOnReverseStack.Count)
            Return temporaryPortsOnReverseStack
        End Function

        ''' <summary>
        ''' Writes the node inputs values on the stack in reverse order to allow easy reading.
        ''' </summary>
        ''' <param name="node">Node from which inputs will be compiled.</param>
        ''' <param name="temporaryPortsOnReverseStack">List of ports from which values are written to the reverse stack for dependencies. Use this list's index of an item to get its index on the reverse stack.</param>
        ''' <remarks></remarks>
        Private Sub CompileNodeInputs(ByVal node As CompilationNode, ByVal temporaryPortsOnReverseStack As List(Of Blocks.IOutputPort))
            'place values on the stack for each inputs, compile from top to bottom
            For i As Integer = node.Nodes.Count - 1 To 0 Step -1
                ' place values for the current input in reverse order to add values from top to bottom
                PlaceInputDependenciesOnStack(node.Nodes(i), temporaryPortsOnReverseStack)
                'compile the block that is linked (in write mode)
                Me.CompileBlockFromType(node, InstructionGenerationMode.WriteValue, node.Nodes(i).ToPort)
                ' GenerateCompositeBlock sets GenerationMode to None. A composite is therefore
                ' emitted once, for the first input processed, and not once per input.
                If node.GenerationMode = InstructionGenerationMode.None Then
                    'stop compilation of children since the current block output is on the stack, the value doesn't need to be recalculated each time.
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Places every required input dependency of the node's input in reverse stack order.
        ''' </summary>
        ''' <param name="node">Child node of the node being compiled.</param>
        ''' <param name="temporaryPortsOnReverseStack">List of ports from which values are written to the reverse stack for dependencies. Use this list's index of an item to get its index on the reverse stack.</param>
        ''' <remarks></remarks>
        Private Sub PlaceInputDependenciesOnStack(ByVal node As CompilationNode, ByVal temporaryPortsOnReverseStack As List(Of Blocks.IOutputPort))
            'place values on the stack if node or node's children are used as dependencies
            If node.ToPort.HasConfiguration AndAlso node.ToPort.Configuration.HasDependencies Then
                'place needed dependencies of the input port connected block if any
                For i As Integer = node.ToPort.Configuration.InputDependencies.Count - 1 To 0 Step -1
                    ' Each dependency adds one value. Walking from last to first leaves the first
                    ' dependency nearest the top.
                    Dim inputPort As Blocks.IInputPort = CType(node.ToPort.Configuration.InputDependencies(i), Blocks.IInputPort)
                    Dim inputNode As CompilationNode = Me.CompilationTree.GetNodeFromBlockInput(inputPort)
                    ' Unconnected dependencies are skipped and push nothing.
                    If inputNode IsNot Nothing Then
                        If inputNode.ReadFromPersistent Then
                            'we don't read the input but rather the output stored by the node that this one depend on, no need to verify the offset
                            Me.Stack.RequestPermanentValue(inputNode)
                            Me.Stack.RemoveValueAt(0)
                        Else
                            'read the output value from the reverse stack without removing it since it can be used later
                            Dim code As Instruction = Me.CreateInstruction(InstructionCode.PushReverse)
                            code.Comment = "Read value from reverse stack since it is used for dependencies."
                            Dim index As CollectionIndexParameter = Me.CreateCollectionIndexParameter(Me.Output.PersistentValuePorts, Nothing)
                            index.ReturnCollectionCount = True
                            ' Relies on SetupInputDependencies having staged inputNode.FromPort
                            ' for the parent node. Its list position is the slot that is read.
                            index.CollectionCountOffset = temporaryPortsOnReverseStack.IndexOf(inputNode.FromPort)
                            code.Parameters.Add(index)
                            Me.Output.AddCodeInstruction(code)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        '''	Compiles the specified node in read mode.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Private Sub CompileNodeInReadMode(ByVal node As CompilationNode)
            'verify if it is requested that output value is not put on the stack, but only stored in permanent buffers
            Dim writePermanentOnly As Boolean = PlaceOutputDependenciesOnStack(node)

            Me.CompileNodeOutput(node, writePermanentOnly)
        End Sub

        ''' <summary>
        ''' Places every required output port of the node before writing the node's output
        ''' </summary>
        ''' <param name="node">Node being compiled.</param>
        ''' <returns>True if node is not meant to write outside of permanent buffers, False to write to stack.</returns>
        ''' <remarks></remarks>
        Private Function PlaceOutputDependenciesOnStack(ByVal node As CompilationNode) As Boolean
            Dim writePermanentOnly As Boolean
            If Not node.FromPort.HasConfiguration Then
                'no configuration, don't verify anything
                writePermanentOnly = False
            ElseIf TypeOf node.Block Is OutputBuffer Then
                'don't verify anything, output values are placed on stack before execution
                writePermanentOnly = False
            ElseIf Not node.FromPort.Configuration.HasDependencies Then
                writePermanentOnly = False

            Else
                ' When the source is persistent and its own input is a dependency of this output,
                ' the stored value is reused. The node counts as a single consumer and its normal
                ' generation is suppressed.
                If node.ReadFromPersistent AndAlso node.FromPort.Configuration.InputDependencies.Contains(node.ToPort) Then
                    'request the persistent value, no need for more
                    'this port was already generated and can be accessed using getters
                    node.SetNumberOfConsumers(1)
                    Me.Stack.RequestPermanentValue(node)
                    'force the instruction to write with generation flag None to prevent the node from being generated
                    writePermanentOnly = True
                Else
                    'we verify each of the node's input dependencies if they are persistent to extract the value from their single value and put it on stack
                    For i As Integer = node.FromPort.Configuration.InputDependencies.Count - 1 To 0 Step -1
                        Dim inputPort As Blocks.IInputPort = CType(node.FromPort.Configuration.InputDependencies(i), Blocks.IInputPort)
                        Dim inputNode As CompilationNode = Me.CompilationTree.GetNodeFromBlockInput(inputPort)

                        If inputNode IsNot Nothing Then
                            'a valid connection is made, write the inputs dependencies' permanent buffers
                            'verify if an offset must be added
                            Dim offsetValue As Integer = CType(inputPort.Configuration, Blocks.InputPortConfiguration).DependencyOffsetValue
                            ' Persistent dependencies are read from their buffers and not from the
                            ' stack. No offset is applied on this path.
                            If inputNode.ReadFromPersistent Then
                                Me.Stack.RequestPermanentValue(inputNode)
                                Me.Stack.RemoveValueAt(0)
                            ElseIf offsetValue <> 0 Then
                                'this is a bit more complex, we need to copy the output value on the stack and add an offset
                                Me.Stack.RequestValueFromOutput(inputNode, 0, 0, inputNode.ToPort)
                                Me.Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.PushData, "Push offset value of " & offsetValue & " for the port " & inputPort.Name, Me.CreateDataParameter(offsetValue)))
                                Me.Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.Addition))
                                ' The adjusted value is built on top and then moved to slot i. It
                                ' ends in the same position that the non-offset path requests
                                ' directly.
                                Me.Stack.MoveOutputValueAtIndex(inputNode.FromPort, i)
                            Else
                                'if this dependency is not write by the node, write this output value on the stack
                                Me.Stack.RequestValueFromOutput(inputNode, i, i, inputNode.ToPort)
                            End If
                        End If
                    Next

                    'move any block output that is not supposed to be consumed (if connected to block output values only)
                    Me.Stack.MoveNotConsumedOutputsOutsideRange(node.Block)
                    'remove all the own node inputs from the stack
                    Me.Stack.RemoveInputsOfNode(node)
                    writePermanentOnly = False
                End If
            End If

            ' True only on the persistent-reuse path above.
            Return writePermanentOnly
        End Function

        ''' <summary>
        ''' Compiles the specified node output.
        ''' </summary>
        ''' <param name="node">Node from which the output will be compiled.</param>
        ''' <param name="writePermanentOnly">Value indicating if the output will be stored in permanent buffers only or on the stack and then in permanent buffers.</param>
        ''' <remarks></remarks>
        Private Sub CompileNodeOutput(ByVal node As CompilationNode, ByVal writePermanentOnly As Boolean)

            'compile the node output in read mode
            Me.CompileBlockFromType(node, InstructionGenerationMode.ReadValue, node.FromPort)

            ' Composite outputs are written by WriteCompositeBlockOutputsOnStack, and OutputBuffer
            ' stores its value in GenerateOutputBuffer. Neither gets a debug point or a stack
            ' write here.
            If Not TypeOf node.Block Is OutputBuffer AndAlso Not TypeOf node.Block Is Blocks.CompositeBlock Then
                'generate a debug point if required
                Me.GenerateDebugPoint(node)

                If writePermanentOnly Then
                    'output value is put on values buffers when writing the instruction (set Generate to None to disable instruction writing)
                    Me.Stack.WritePermanentValue(node, node.FromPort)
                Else
                    'generate code to write output value on the stack
                    Me.Stack.WriteValue(node, node.NumberOfConsumers)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Compile a node in read mode, when its value must be read from a permanent buffer.
        ''' </summary>
        ''' <param name="node">Node to compile.</param>
        ''' <remarks></remarks>
        Private Sub CompileNodeInPersistentReadMode(ByVal node As CompilationNode)
            ' A node without a ToPort produces nothing in persistent read mode.
            If node.ToPort IsNot Nothing Then
                ' DependencyOnly ports are only registered for reading and are not pushed. The
                ' CType assumes an InputPortConfiguration.
                If node.ToPort.HasConfiguration AndAlso CType(node.ToPort.Configuration, Blocks.InputPortConfiguration).DependencyOnly Then
                    'this node will not go on the stack, rather it is an input that must be accessible through the shortcut buffer.
                    Me.Stack.AddPermanentPort(node, node.FromPort)
                Else
                    Me.Stack.RequestPermanentValue(node)
                    ' On this path, debug points are added only for exported outputs of blocks
                    ' implementing IPermanentOutputs.
                    If TypeOf node.FromPort Is ExportedOutputPort AndAlso TypeOf node.Block Is IPermanentOutputs Then
                        'generate a debug point if required
                        Me.GenerateDebugPoint(node)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Generates the code to create and consume a new scope.
        ''' </summary>
        ''' <param name="compiler"></param>
        ''' <param name="node"></param>
        ''' <param name="generationMode"></param>
        ''' <param name="port"></param>
        ''' <remarks></remarks>
        Public Sub GenerateCompositeBlock(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            'cancel the write mode, value is directly written on the stack and there is no need for code generation
            'input values are written on the stack since the block will automatically remove them from the stack when it generate a new scope
            node.GenerationMode = InstructionGenerationMode.None

            'generate code
            Dim firstInstruction As Instruction = Me.Output.CompositeBlockOutputs(CType(node.Block, CompositeBlock)).FirstCodeInstruction
            ' A composite whose compiled output has no instructions emits nothing at all: no
            ' branch, no return branch and no output writes.
            If Not firstInstruction Is Nothing Then
                'add a NOP instruction to be used as a sequence starting
                Dim nopInstruction As Instruction = CreateInstruction(InstructionCode.NoOperation)
                nopInstruction.Comment = "Allow the composite block to know where to branch after"

                ' A conditional block is entered through a conditional branch. When the tested
                ' value is zero, execution falls through to the drop and continues after the nop.
                If TypeOf node.Block Is ConditionalBlock Then
                    'compile branching code
                    Output.AddCodeInstruction(CreateBranchInstruction(InstructionCode.BranchNotZero, "Branch to conditional block (" & node.Block.Name & ")  if Enabled != 0", firstInstruction)) 'go to conditional block if Enabled != 0
                    'in case the conditional block is not enabled at compile time, the pop of the inputs after the branch must be done (that's why this order is important)
                    If node.Block.InputPorts.Count > 1 Then
                        ' When the branch is taken, the block returns to the nop added after this
                        ' drop, so the drop only runs on the path where the block is skipped. It
                        ' removes one fewer value than the node has children, so 3 children drop
                        ' 2.
                        Dim dropInstruction As Instruction = CreateInstruction(InstructionCode.DropCount)
                        dropInstruction.Comment = "Drop conditional block inputs if not executed"
                        dropInstruction.Parameters.Add(CreateStackPointerParameter(node.Nodes.Count - 1))
                        Output.AddCodeInstruction(dropInstruction)
                    End If

                    'set the starting instruction to the current instruction
                    Output.AddCodeInstruction(nopInstruction)

                ElseIf TypeOf node.Block Is Blocks.ForLoop Then

                    'add a copy of the end index on the stack (is always equal to Start + NumberOfLoops)
                    Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.Push, "Create a copy of Start to be able to read the value inside the loop", Me.CreateStackPointerParameter(0)))

                    'add a branching statement to jump to the end of the for block execution
                    Dim forLoopEndInstruction As Instruction = CreateInstruction(InstructionCode.NoOperation, "NOP used to branch if the for loop has ended")

                    'create a NOP to be able to branch when starting a new loop
                    Dim beginNewLoopInstruction As Instruction = CreateInstruction(InstructionCode.NoOperation, "Branch location for the beginning of a new loop")
                    ' Loop header. Each pass copies End and the current index, tests End >=
                    ' current, and leaves the loop when the test is false, so End is inclusive.
                    ' Start 2 and End 5 run indices 2, 3, 4 and 5, four passes in all.
                    Output.AddCodeInstruction(beginNewLoopInstruction)

                    'add last value of the loop by making a copy of the value based on the number of loops
                    Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.Push, "Create a copy of End", Me.CreateStackPointerParameter(2)))

                    'add current start index by making a copy of the value based on the number of loops
                    Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.Push, "Create a copy of Start", Me.CreateStackPointerParameter(1)))

                    'compare if start >= end
                    Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.GreaterOrEqual, "If NEXT >= TOS, execute the loop"))

                    ' Branch if start>end
                    Output.AddCodeInstruction(Me.CreateBranchInstruction(InstructionCode.BranchZero, "Branch to the end of the foor loop if Start-End = 0", forLoopEndInstruction))

                    'add node inputs values ( only those that are physically linked because the inputs which are not linked will be dropped)
                    Dim linkedInputPortCollection As New List(Of IInputPort)
                    ' The last two input ports are never copied into each pass. Only the
                    ' physically linked ports before them are.
                    For i As Integer = 0 To CInt(node.Block.InputPorts.Count - 3)
                        If CType(node.Block.InputPorts(i), IInputPort).IsConnectedPhysically Then
                            linkedInputPortCollection.Add(CType(node.Block.InputPorts(i), IInputPort))
                        End If
                    Next

                    For Each linkedInputPort As IInputPort In linkedInputPortCollection
                        ' Every copy uses the same offset, the linked-input count plus 2. Each
                        ' Push adds one entry on top, so the same offset reaches a different
                        ' original value on each pass. With 2 linked inputs both pushes use offset
                        ' 4, and the copies are pushed deepest first.
                        Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.Push, "Create a copy of Input " & linkedInputPort.Name & " to use it in each loop", Me.CreateStackPointerParameter(linkedInputPortCollection.Count + 2)))
                    Next

                    ' This jump into the loop body is unconditional. The body's return branch is
                    ' appended at the end of this method and lands on the nop added next.
                    Output.AddCodeInstruction(Me.CreateBranchInstruction(InstructionCode.Branch, "Branch to For Loop(" & node.Block.Name & ")", firstInstruction))

                    ' This is the return landing for the loop body. The increment and branch after
                    ' it run once per pass.
                    Output.AddCodeInstruction(nopInstruction)

                    'addition for the new loop: add 1 to the value on NEXT, which is the Start
                    Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.PushData, "Push 1 to add to the Start", Me.CreateDataParameter(1)))
                    ' After every pass of the body the current index is incremented and control
                    ' goes back to the header test. The loop only ends through the header's
                    ' BranchZero.
                    Output.AddCodeInstruction(Me.CreateInstruction(InstructionCode.Addition, "Add 1 to the value on NEXT, which is the Start"))

                    'branch to the start of the loop
                    Output.AddCodeInstruction(Me.CreateBranchInstruction(InstructionCode.Branch, "Branch to the begining of a new loop", beginNewLoopInstruction))

                    'branching line after the loop has terminated
                    Output.AddCodeInstruction(forLoopEndInstruction)

                    'clear the inputs of the block after the execution
                    Dim dropInstruction As Instruction = CreateInstruction(InstructionCode.DropCount)
                    dropInstruction.Comment = "Drop For Loop block inputs if not executed (+1 for the Start Value)"
                    ' Runs once, after the loop ends. It removes the block's inputs plus the
                    ' current-index copy pushed before the header, so 3 input nodes drop 4 values.
                    dropInstruction.Parameters.Add(CreateStackPointerParameter(node.Nodes.Count + 1))
                    Output.AddCodeInstruction(dropInstruction)
                Else

                    ' A plain composite is called unconditionally. Its outputs are placed on the
                    ' stack on return by WriteCompositeBlockOutputsOnStack.
                    Output.AddCodeInstruction(CreateBranchInstruction(InstructionCode.Branch, "Branch to composite block (" & node.Block.Name & ")", firstInstruction))
                    Output.AddCodeInstruction(nopInstruction)

                    'write values on stack for each output port of the composite block
                    WriteCompositeBlockOutputsOnStack(CType(node.Block, CompositeBlock))
                End If

                'add a branch to the end of the composite block scope (returning from composite block)
                Me.Output.CompositeBlockOutputs(CType(node.Block, CompositeBlock)).AddCodeInstruction(CreateBranchInstruction(InstructionCode.Branch, "Return to parent sequence", nopInstruction))
            End If
        End Sub
        ''' <summary>
        ''' Generates the code to write the composite block's output on the stack before leaving its scope.
        ''' </summary>
        ''' <param name="block"></param>
        ''' <remarks></remarks>
        Private Sub WriteCompositeBlockOutputsOnStack(ByVal block As CompositeBlock)
            'write output values directly to stack since they cannot be written directly from inside the scope.
            'we must write each output (physically or not connected) to the stack in order
            Dim orderedOutputs As New GraphicalObjectCollection
            ' Outputs are written in vertical order, which fixes their order on the stack. Moving
            ' an output port in the diagram changes that order.
            For Each port As Port In block.OutputPorts
                orderedOutputs.Add(port)
            Next
            orderedOutputs.SortByVerticalLocation(True)

            For Each port As IOutputPort In orderedOutputs
                ' Only physically connected exported outputs are written. The consumer count comes
                ' from the output node, or is 0 when the tree has no node for that port.
                If TypeOf port Is ExportedOutputPort AndAlso port.IsConnectedPhysically Then
                    Dim outputNode As CompilationNode = Me.CompilationTree.GetNodeFromBlockOutput(block, port)
                    If outputNode IsNot Nothing Then
                        Me.Stack.WriteValue(port, outputNode.NumberOfConsumers)
                    Else
                        Me.Stack.WriteValue(port, 0)
                    End If
                End If
            Next

            'store the outputs that must be persisted in the permanent buffers
            For i As Integer = block.OutputPorts.Count - 1 To 0 Step -1
                ' Walks ports from last to first index. Ports that persist, or are read from
                ' persistent storage, have their stack value copied to permanent buffers.
                Dim outputPort As IOutputPort = CType(block.OutputPorts(i), IOutputPort)
                If TypeOf outputPort Is ExportedOutputPort Then
                    Dim outputNode As CompilationNode = Me.CompilationTree.GetNodeFromBlockOutput(block, outputPort)
                    If outputNode IsNot Nothing Then
                        If outputNode.PersistValue OrElse outputNode.ReadFromPersistent Then
                            Me.Stack.WritePermanentValueFromStack(outputNode)
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Generates the code to create a for loop index.
        ''' </summary>
        ''' <param name="compiler"></param>
        ''' <param name="node"></param>
        ''' <param name="generationMode"></param>
        ''' <param name="port"></param>
        ''' <remarks></remarks>
        Private Sub GenerateForLoopIndex(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' In write mode this block emits nothing.
            If Not generationMode = InstructionGenerationMode.ReadValue Then
                'the for loop index doesn't return any value outside of the for scope with WriteValue.
                Exit Sub
            End If

            ' Offsets are measured past Stack.Count, the values this scope holds. The current
            ' index lies just below them, then Start, then End.
            If TypeOf CompilationTree.Document Is ForLoop Then
                Dim forLoopIndexBlock As ForLoopIndex = CType(node.Block, ForLoopIndex)
                Select Case True
                    Case port Is forLoopIndexBlock.OutputOutput
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Push, "Read the current loop index", Me.CreateStackPointerParameter(Stack.Count)))
                    Case port Is forLoopIndexBlock.StartIndexOutput
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Push, "Read the StartIndex value", Me.CreateStackPointerParameter(Stack.Count + 1)))
                    Case port Is forLoopIndexBlock.EndIndexOutput
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Push, "Read the EndIndex value", Me.CreateStackPointerParameter(Stack.Count + 2)))
                    ' TotalLoops is End - Start + 1, so Start 2 and End 5 give 4. The second Push
                    ' reuses offset +2 because the first Push moved Start one entry deeper.
                    Case port Is forLoopIndexBlock.TotalLoopsOutput
                        'get the end index value
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Push, "Read the EndIndex value", Me.CreateStackPointerParameter(Stack.Count + 2)))
                        'get the StartIndex value
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Push, "Read the StartIndex value", Me.CreateStackPointerParameter(Stack.Count + 2)))
                        'get the value Total
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Subtraction, "Subtract End-Start"))
                        'addition : add 1 to the value on NEXT, which is the TotalLoops
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.PushData, "Push 1 to add to the Total", Me.CreateDataParameter(1)))
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Addition, "Add 1 to the value on NEXT, which is the TotalLoops"))

                    ' RemainingLoops is End - current + 1, which counts the current pass, so
                    ' current 3 and End 5 give 3. The current index is read at +1 because the End
                    ' copy is now on top.
                    Case port Is forLoopIndexBlock.RemainingLoopsOutput
                        'get the end index value
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Push, "Read the EndIndex value", Me.CreateStackPointerParameter(Stack.Count + 2)))
                        'get the value Remaining
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Push, "Read the current loop index", Me.CreateStackPointerParameter(Stack.Count + 1)))
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Subtraction, "Subtract End-CurrentLoop"))
                        'addition : add 1 to the value on NEXT, which is the RemainingLoops
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.PushData, "Push 1 to add to the Total", Me.CreateDataParameter(1)))
                        Output.AddCodeInstruction(CreateInstruction(InstructionCode.Addition, "Add 1 to the value on NEXT, which is the RemainingLoops"))

                End Select
            Else
                ' Reported as a critical error, and no instruction is emitted for the port.
                GenerateCompilationError(node.Block, Nothing, "The Loop Index block must be used inside a For Loop.", ErrorSeverity.Critical)
            End If
        End Sub

#Region " Block Compilation Methods "
        ''' <summary>
        ''' n inputs combine with n - 1 binary additions, so 4 inputs give 3. Zero or one input
        ''' emits nothing. Multiply, And, Or, Xor and the bitwise blocks follow the same pattern.
        ''' </summary>
        Private Sub GenerateAdd(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                For i As Integer = 0 To node.Nodes.Count - 2
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Addition))
                Next
            End If
        End Sub
        Private Sub GenerateSubtract(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Subtraction))
            End If
        End Sub
        Private Sub GenerateMultiply(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                For i As Integer = 0 To node.Nodes.Count - 2
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Multiplication))
                Next
            End If
        End Sub
        Private Sub GenerateMulDiv(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.MulDiv))
            End If
        End Sub
        Private Sub GenerateDivide(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Division))
            End If
        End Sub

        Private Sub GenerateSquareRoot(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.SquareRoot))
            End If
        End Sub
        Private Sub GenerateAbsolute(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Absolute))
            End If
        End Sub
        Private Sub GenerateCeiling(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Ceiling))
            End If
        End Sub
        Private Sub GenerateFloor(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Floor))
            End If
        End Sub
        Private Sub GenerateRound(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Round))
            End If
        End Sub
        Private Sub GenerateMinimum(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim instruction As Instruction = CreateInstruction(InstructionCode.Minimum)
                instruction.Comment = "MINIMUM"
                'we set the MSB (top bit of the last byte of the value) to 1 to let the compiler know that the value is not numeric but represent the number of values to read for the minimum
                Dim param As LiteralParameter = CreateStackPointerParameter(node.Nodes.Count)
                ' Setting the parameter's top bit marks the value as a count of inputs. With 3
                ' inputs and a 2-byte parameter, the value is 3 Or 32768 = 32771.
                param.ChangeValue(CInt(param.Value) Or (1 << ((param.Size * 8) - 1)))
                instruction.Parameters.Add(param)
                Me.Output.AddCodeInstruction(instruction)
            End If
        End Sub
        Private Sub GenerateMaximum(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim instruction As Instruction = CreateInstruction(InstructionCode.Maximum)
                instruction.Comment = "MAXIMUM"
                instruction.Parameters.Add(CreateStackPointerParameter(node.Nodes.Count))
                Me.Output.AddCodeInstruction(instruction)
            End If
        End Sub
        Private Sub GenerateAverage(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim instruction As Instruction = CreateInstruction(InstructionCode.Average)
                instruction.Parameters.Add(CreateStackPointerParameter(node.Nodes.Count))
                Me.Output.AddCodeInstruction(instruction)
            End If
        End Sub
        Private Sub GenerateLimit(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim limit As Limit = CType(node.Block, Limit)
                If Not limit.HighInput.IsConnected AndAlso Not limit.LowInput.IsConnected Then
                    GenerateCompilationError(limit, Nothing, My.Resources.Model_Strings.NeuronChipCodeCompiler_GenerateLimit_LimitNotConnected, ErrorSeverity.Critical)
                ElseIf limit.HighInput.IsConnected AndAlso Not limit.LowInput.IsConnected Then
                    ' The missing low limit is written at stack index 0, and a placeholder child
                    ' keeps the node's child count in step with the extra value.
                    Me.Stack.WriteConstantToConsumeAtIndex(limit, -83886.08R, 0, "Write lowest numeric value as the low limit.")
                    node.Nodes.Add(New CompilationNode(node, Nothing, Nothing, Nothing))
                ElseIf Not limit.HighInput.IsConnected AndAlso limit.LowInput.IsConnected Then
                    ' Same as above, for a missing high limit at index 1.
                    Me.Stack.WriteConstantToConsumeAtIndex(limit, 83886.07R, 1, "Write highest numeric value as the high limit.")
                    node.Nodes.Add(New CompilationNode(node, Nothing, Nothing, Nothing))
                End If
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Limit))
            End If
        End Sub
        Private Sub GenerateLinear(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Linear))
            End If
        End Sub
        Private Sub GenerateModulus(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Modulus))
            End If
        End Sub
        Private Sub GenerateConversion(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            Dim conversion As Blocks.Conversion = CType(node.Block, Blocks.Conversion)
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' Identity settings (times 1, divided by 1, plus 0) emit only a NoOperation.
                If conversion.Multiplier = 1 And conversion.Divider = 1 And conversion.Offset = 0 Then
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.NoOperation))
                Else
                    Dim instruction As Instruction
                    ' For After, the result is x * Multiplier / Divider + Offset, and any step
                    ' equal to 1 or 0 is skipped. Multiplier 9, Divider 5 and Offset 32 turn 100
                    ' into 212.
                    If conversion.OffsetProcessing = OffsetProcessing.After Then
                        If conversion.Multiplier <> 1 Then
                            'put value into temp reg for next calculation
                            instruction = CreateInstruction(InstructionCode.PushData)
                            instruction.Comment = "Put Multiplier value into TOS"
                            instruction.Parameters.Add(CreateDataParameter(conversion.Multiplier))
                            Me.Output.AddCodeInstruction(instruction)
                            'add current value to TMP REG value
                            Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Multiplication))
                        End If

                        If conversion.Divider <> 1 And conversion.Divider <> 0 Then
                            'put value into temp reg for next calculation
                            instruction = CreateInstruction(InstructionCode.PushData)
                            instruction.Comment = "Put Divider value into TOS"
                            instruction.Parameters.Add(CreateDataParameter(conversion.Divider))
                            Me.Output.AddCodeInstruction(instruction)
                            'add current value to TMP REG value
                            Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Division))
                        End If

                        If conversion.Offset <> 0 Then
                            'put value into temp reg for next calculation
                            instruction = CreateInstruction(InstructionCode.PushData)
                            instruction.Comment = "Put offset value into TOS"
                            instruction.Parameters.Add(CreateDataParameter(conversion.Offset))
                            Me.Output.AddCodeInstruction(instruction)
                            'add current value to TMP REG value
                            Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Addition))
                        End If
                    ElseIf conversion.OffsetProcessing = OffsetProcessing.Before Then
                        ' For Before, the result is (x + Offset) * Multiplier / Divider. Offset
                        ' -32, Multiplier 5 and Divider 9 turn 212 into 100. Any other
                        ' OffsetProcessing value emits nothing.
                        If conversion.Offset <> 0 Then
                            'put value into temp reg for next calculation
                            instruction = CreateInstruction(InstructionCode.PushData)
                            instruction.Comment = "Put offset value into TOS"
                            instruction.Parameters.Add(CreateDataParameter(conversion.Offset))
                            Me.Output.AddCodeInstruction(instruction)
                            'add current value to TMP REG value
                            Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Addition))
                        End If

                        If conversion.Multiplier <> 1 Then
                            'put value into temp reg for next calculation
                            instruction = CreateInstruction(InstructionCode.PushData)
                            instruction.Comment = "Put Multiplier value into TOS"
                            instruction.Parameters.Add(CreateDataParameter(conversion.Multiplier))
                            Me.Output.AddCodeInstruction(instruction)
                            'add current value to TMP REG value
                            Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Multiplication))
                        End If

                        ' On this path a zero Divider emits no division.
                        If conversion.Divider <> 1 And conversion.Divider <> 0 Then
                            'put value into temp reg for next calculation
                            instruction = CreateInstruction(InstructionCode.PushData)
                            instruction.Comment = "Put Divider value into TOS"
                            instruction.Parameters.Add(CreateDataParameter(conversion.Divider))
                            Me.Output.AddCodeInstruction(instruction)
                            'add current value to TMP REG value
                            Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Division))
                        End If
                    End If
                End If
            End If
        End Sub
        Private Sub GenerateUnitConversion(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim conversion As UnitConversion = CType(node.Block, UnitConversion)
                Dim fromUnit As Units.Unit = Units.UnitsManager.GetUnit(conversion.FromUnit)
                Dim toUnit As Units.Unit = Units.UnitsManager.GetUnit(conversion.ToUnit)

                'adjust current units if required
                If conversion.AutoSelectFrom Then
                    ' AutoSelect swaps the chosen unit for its group's base unit in the project's
                    ' measurement system. It writes the Id back to the block, so the model changes
                    ' during compilation.
                    If node.Block.Project.MeasurementSystem = MeasurementSystem.US Then
                        fromUnit = fromUnit.Group.BaseUsUnit
                    Else
                        fromUnit = fromUnit.Group.BaseSiUnit
                    End If
                    'keep values synchronized
                    conversion.FromUnit = fromUnit.Id
                End If


                If conversion.AutoSelectTo Then
                    If node.Block.Project.MeasurementSystem = MeasurementSystem.US Then
                        toUnit = toUnit.Group.BaseUsUnit
                    Else
                        toUnit = toUnit.Group.BaseSiUnit
                    End If
                    'keep values synchronized
                    conversion.ToUnit = toUnit.Id
                End If

                ' This is a reference comparison. Two distinct units still go through the steps
                ' below, each skipped only when mult is 1 or offset is 0.
                If fromUnit Is toUnit Then
                    'nothing to do when unit are the same.
                    Exit Sub
                End If
                ' Computed in Double and narrowed to Single. From Scale 2 and Offset 10 to Scale 4
                ' and Offset 2 gives mult 0.5 and offset 2, so an input of 6 becomes 5.
                Dim mult As Single = CSng(fromUnit.Scale / toUnit.Scale)
                Dim offset As Single = CSng((fromUnit.Offset - toUnit.Offset) / toUnit.Scale)

                If mult <> 1 Then
                    'put value into temp reg for next calculation
                    Output.AddCodeInstruction(CreateInstruction(InstructionCode.PushData, "Put Multiplier value (" & mult.ToString("0.####") & ") into TOS", CreateDataParameter(mult)))
                    'add current value to TMP REG value
                    Output.AddCodeInstruction(CreateInstruction(InstructionCode.Multiplication))
                End If

                If offset <> 0 Then
                    'put value into temp reg for next calculation
                    Output.AddCodeInstruction(CreateInstruction(InstructionCode.PushData, "Put Offset value (" & offset.ToString("0.####") & ") into TOS", CreateDataParameter(offset)))
                    'add current value to TMP REG value
                    Output.AddCodeInstruction(CreateInstruction(InstructionCode.Addition))
                End If
            End If
        End Sub

        Private Sub GenerateAnd(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                For i As Integer = 0 To node.Nodes.Count - 2
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.And))
                Next
            End If
        End Sub
        Private Sub GenerateOr(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                For i As Integer = 0 To node.Nodes.Count - 2
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Or))
                Next
            End If
        End Sub
        Private Sub GenerateBitwiseAnd(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                For i As Integer = 0 To node.Nodes.Count - 2
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.BitwiseAnd))
                Next
            End If
        End Sub
        Private Sub GenerateBitwiseOr(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                For i As Integer = 0 To node.Nodes.Count - 2
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.BitwiseOr))
                Next
            End If
        End Sub

        Private Sub GenerateLeftShift(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.BitShiftLeft))
            End If
        End Sub

        Private Sub GenerateRightShift(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.BitShiftRight))
            End If
        End Sub
        Private Sub GenerateNot(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Not))
            End If
        End Sub
        Private Sub GenerateXor(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                For i As Integer = 0 To node.Nodes.Count - 2
                    Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Xor))
                Next
            End If
        End Sub
        Private Sub GenerateEqual(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.Equal))
            End If
        End Sub
        Private Sub GenerateNotEqual(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.NotEqual))
            End If
        End Sub
        Private Sub GenerateLessThan(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.LessThan))
            End If
        End Sub
        Private Sub GenerateLessOrEqual(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.LessOrEqual))
            End If
        End Sub
        Private Sub GenerateGreaterThan(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.GreaterThan))
            End If
        End Sub
        Private Sub GenerateGreaterOrEqual(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.GreaterOrEqual))
            End If
        End Sub
        Private Sub GenerateInternalConstant(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            ' An out-of-range value becomes a critical error, no push is emitted and compilation
            ' continues. This runs in every generation mode.
            Try
                'check if the value is valid when converter as a float
                Platform.ValidateValue(CType(node.Block, InternalConstant).SingleValue)
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.PushData, "Put constant value of " & CType(node.Block, InternalConstant).SingleValue & " to TOS", CreateDataParameter(CType(node.Block, InternalConstant).SingleValue)))
            Catch ex As ArgumentOutOfRangeException
                GenerateCompilationError(node.Block, Nothing, ex.Message, ErrorSeverity.Critical)
            End Try

        End Sub
        Private Sub GenerateSwitch(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim instruction As Instruction = CreateInstruction(InstructionCode.Switch)
                ' The parameter is the child count minus one.
                instruction.Parameters.Add(CreateStackPointerParameter(node.Nodes.Count - 1))
                Me.Output.AddCodeInstruction(instruction)
            End If
        End Sub
        Private Sub GenerateMultiplexer(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)

            If generationMode = InstructionGenerationMode.ReadValue Then
                Dim index As Integer = -1
                Dim cpt As Integer

                ' Compile
                For i As Integer = 0 To node.Block.InputPorts.Count - 2
                    ' The last input port is excluded from the scan. When the scan ends, index
                    ' holds the highest connected port and cpt holds how many ports are connected.
                    If CType(node.Block.InputPorts(i), IInputPort).IsConnectedPhysically Then
                        index = i
                        cpt = cpt + 1
                    End If
                Next

                If index = -1 Then
                    GenerateCompilationError(node.Block, Nothing, My.Resources.Model_Strings.NeuronChipCodeCompiler_GenerateMultiplexer_NoInputConnected, ErrorSeverity.Critical)
                End If

                Dim value As Double = 0
                ' Each unconnected port up to the highest connected one gets a 0 at offset cpt -
                ' i, plus a placeholder child, so later fills land one deeper. Example: ports 0
                ' and 2 connected and port 1 open give cpt 2, a fill at offset 1, then cpt 3 and a
                ' Switch parameter of 3.
                For i As Integer = 0 To index
                    If Not CType(node.Block.InputPorts(i), IInputPort).IsConnectedPhysically Then
                        'we write the needed value and then move it to the correct place so it will be consumed by the multiplexer
                        Me.Stack.WriteConstantToConsumeAtIndex(node.Block, value, cpt - i, "Push " & value & " for a not connected input of the multiplexer.")
                        node.Nodes.Add(New CompilationNode(node, Nothing, Nothing, Nothing))
                        cpt += 1
                    End If
                Next

                Dim instruction As Instruction = CreateInstruction(InstructionCode.Switch)
                ' The parameter is the highest connected port index plus one.
                instruction.Parameters.Add(CreateStackPointerParameter(index + 1))
                Me.Output.AddCodeInstruction(instruction)
            End If
        End Sub

        Private Sub GenerateOutputBuffer(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' Only persisted outputs are written. Otherwise read mode emits nothing.
                If node.PersistValue Then
                    'writes the output value on the permanent buffers
                    Me.Stack.WritePermanentValue(node, CType(node.Block, OutputBuffer).ExportedOutput)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Generates the code corresponding to a Startup block.
        ''' </summary>
        ''' <param name="compiler"></param>
        ''' <param name="node"></param>
        ''' <param name="generationMode"></param>
        ''' <param name="port"></param>
        ''' <remarks></remarks>
        Private Sub GenerateStartup(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            If generationMode = InstructionGenerationMode.ReadValue Then
                ' Marks the output as requiring startup. The value is read from reverse-stack slot
                ' 0.
                Me.Output.RequiresStartup = True
                ' Read value of Startup
                ' PUSHR #0
                Dim instruction As Instruction = CreateInstruction(InstructionCode.PushReverse)
                instruction.Parameters.Add(CreateStackPointerParameter(0))
                Me.Output.AddCodeInstruction(instruction)

            End If
        End Sub
        ''' <summary>
        ''' Generates the instruction to drop the output value for a monitor block
        ''' </summary>
        ''' <param name="compiler"></param>
        ''' <param name="node"></param>
        ''' <param name="port"></param>
        ''' <remarks></remarks>
        Private Sub GenerateMonitor(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' Read value of Monitor
            ' DROP offset
            Dim instruction As Instruction = CreateInstruction(InstructionCode.Drop)
            ' Emitted in every generation mode. It drops the value at offset 0.
            instruction.Comment = "Drop output for block monitor"
            instruction.Parameters.Add(CreateStackPointerParameter(0))
            Me.Output.AddCodeInstruction(instruction)
        End Sub

        ''' <summary>
        ''' Generates the instruction to drop the output value for an OutgoingTag.
        ''' </summary>
        ''' <param name="compiler"></param>
        ''' <param name="node"></param>
        ''' <param name="port"></param>
        ''' <remarks></remarks>
        Private Sub GenerateOutgoingTag(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, generationMode As InstructionGenerationMode, ByVal port As IPort)
            ' Read value of OutgoingTag
            ' DROP offset
            Dim instruction As Instruction = CreateInstruction(InstructionCode.Drop)
            ' Emitted in every generation mode. It drops the value at offset 0.
            instruction.Comment = "Drop output for block OutgoingTag"
            instruction.Parameters.Add(CreateStackPointerParameter(0))
            Me.Output.AddCodeInstruction(instruction)
        End Sub

        ''' <summary>
        ''' Generates the instruction to put a constant value on stack based on the DefaultValue
        ''' </summary>
        ''' <param name="compiler"></param>
        ''' <param name="node"></param>
        ''' <param name="port"></param>
        ''' <remarks></remarks>
        Private Sub GenerateIncomingTag(ByVal compiler As StackBasedCodeCompiler, ByVal node As CompilationNode, ByVal generationMode As InstructionGenerationMode, ByVal port As IPort)
            'the value of the incoming tag will actually put temporarily a constant value on stack 
            Dim defaultValue As Single = 0
            Try
                ' Without an active default value on the target port, 0 is pushed. node.ToPort
                ' must not be Nothing here.
                If node.ToPort.DefaultValue IsNot Nothing AndAlso node.ToPort.DefaultValue.IsActive Then
                    ' Only ArgumentOutOfRangeException from ValidateValue becomes a compilation
                    ' error. Other exceptions propagate.
                    defaultValue = CType(node.ToPort.DefaultValue.Value, Single)
                End If

                'check if the value is valid when converter as a float
                Platform.ValidateValue(defaultValue)
                Me.Output.AddCodeInstruction(CreateInstruction(InstructionCode.PushData, "Put constant value of " & defaultValue & " to TOS as IncomingTag substitute", CreateDataParameter(defaultValue)))
            Catch ex As ArgumentOutOfRangeException
                GenerateCompilationError(node.Block, Nothing, ex.Message, ErrorSeverity.Critical)
            End Try
        End Sub

#End Region

#Region " Block Verification "
        ''' <summary>
        ''' Verify that all the block connections have their required connections and no invalid ones before running compilation
        ''' </summary>
        ''' <param name="node">Node currently being compiled.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub VerifyBlockConnectionsForNode(ByVal node As Braretix.Gpl.Model.Compilation.StackBased.CompilationNode)
            ' Each block is verified once per compilation, on the first node that reaches it.
            If Not m_BlockConnectionsVerified.Contains(node.Block) Then
                m_BlockConnectionsVerified.Add(node.Block)
                Dim blockType As System.Type = node.Block.GetType
                Dim method As BlockConnectionVerificationCallback = Nothing
                'retrieve proper method
                While method Is Nothing
                    ' The walk stops at the first registered type. Block is always registered, so
                    ' Block-derived types end there at the latest.
                    If Not m_ConnectionVerificationMethods.TryGetValue(blockType, method) Then
                        blockType = blockType.BaseType
                    End If
                End While

                If method IsNot Nothing Then
                    'call verify method 
                    method.Invoke(Me, node.Block)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Verify that all the block connections have their required connections and no invalid ones before running compilation.
        ''' </summary>
        ''' <param name="block"></param>
        ''' <remarks></remarks>
        Public Sub VerifyBlockConnections(ByVal compiler As StackBasedCodeCompiler, ByVal block As Braretix.Gpl.Model.Shapes.Blocks.Block)
            Dim connectionsOK As Boolean = True
            ' An InternalConstantNumeric with SkipConnectionsVerification bypasses every check.
            If Not TypeOf block Is InternalConstantNumeric OrElse Not CType(block, InternalConstantNumeric).SkipConnectionsVerification Then
                'verify that all required inputs have a connection
                For Each input As IInputPort In block.InputPorts
                    If input.MustBeConnected AndAlso Not input.IsConnected Then
                        GenerateCompilationError(block, input, String.Format(My.Resources.Model_Strings.NeuronChipCodeCompiler_VerifyBlockConnections_InputNotConnected, input.Name, block.Name), ErrorSeverity.Critical)
                        connectionsOK = False
                    ElseIf input.HasConfiguration AndAlso CType(input.Configuration, InputPortConfiguration).DependencyOnly AndAlso input.IsConnectedPhysically AndAlso Not CType(input.Configuration, InputPortConfiguration).HasDependencyConnected Then
                        GenerateCompilationError(block, input, "Port " & input.Name & " can only be used when certain ports are connected and none of them are connected.", ErrorSeverity.Critical)
                        connectionsOK = False
                    End If
                Next

                'verify that all required outputs have a connection
                For Each output As IOutputPort In block.OutputPorts
                    If output.MustBeConnected AndAlso Not output.IsConnected Then
                        GenerateCompilationError(block, output, String.Format(My.Resources.Model_Strings.NeuronChipCodeCompiler_VerifyBlockConnections_OutputNotConnected, output.Name, block.Name), ErrorSeverity.Critical)
                        connectionsOK = False
                    End If
                Next

                ' Reported only when no port error was found, so one block never gets both kinds
                ' of error.
                If connectionsOK AndAlso block.RequiresAtLeastOneConnection AndAlso Not block.HasExternalConnections Then
                    GenerateCompilationError(block, Nothing, String.Format(My.Resources.Model_Strings.NeuronChipCodeCompiler_VerifyBlockConnections_BlockNotConnected, block.Name), ErrorSeverity.Critical)
                    connectionsOK = False
                End If
            End If
        End Sub
#End Region

#Region " Compilation error generation "
        ''' <summary>
        ''' Adds a new compilation error to the outputs.
        ''' </summary>
        ''' <param name="block"></param>
        ''' <param name="port"></param>
        ''' <param name="message"></param>
        ''' <param name="severity"></param>
        ''' <remarks></remarks>
        Protected Sub GenerateCompilationError(ByVal block As Braretix.Gpl.Model.Shapes.Blocks.Block, ByVal port As Braretix.Gpl.Model.Shapes.Blocks.IPort, ByVal message As String, ByVal severity As Braretix.Gpl.Model.Compilation.ErrorSeverity)
            ' Errors are collected, not thrown, so compilation continues. block may be Nothing,
            ' and then Document stays unset.
            Dim [error] As New Braretix.Gpl.Model.Compilation.CompilationError
            [error].Block = block
            If block IsNot Nothing Then
                'Only set document if block is Not Nothing
                [error].Document = block.Document
            End If
            [error].Port = port
            [error].Severity = severity
            [error].Message = message
            Me.Output.Errors.Add([error])
        End Sub

#End Region

        ''' <summary>
        ''' Generates a debug point to be able to write to the translation table.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Protected Sub GenerateDebugPoint(ByVal node As CompilationNode)
            ' No debug point is made when debug messages are off, when the block cannot generate
            ' one automatically, or when the node has no source port.
            If m_GenerateDebugMessages AndAlso node.Block.CanGenerateAutomaticDebugPoint AndAlso node.FromPort IsNot Nothing Then
                Dim createDebugPoint As Boolean = True

                'verify if we are inside a for loop, no need for debugging because it is not optimized
                If m_IsInsideForLoop Then
                    ' Inside a composite that can optimize debugging, outputs whose target port is
                    ' not an exported output also get no point.
                    createDebugPoint = False
                ElseIf Me.EnableDebugPointOptimization AndAlso Not TypeOf node.ToPort Is ExportedOutputPort AndAlso TypeOf node.Block.Document Is CompositeBlock Then
                    'disable debug only if parent composite block cannot be optimized
                    createDebugPoint = Not CType(node.Block.Document, CompositeBlock).CanOptimizeDebugging
                End If

                If createDebugPoint Then
                    Me.Output.AddDebugPoint(node.FromPort)
                Else
                    ' A single consumer never gets a point on this path. With several consumers,
                    ' one point is added if any link reaches an exported output.
                    If node.NumberOfConsumers > 1 Then
                        'we must verify if a link leads to an exported output, which don't count as a consumer
                        'and produce a translation line
                        Dim links As LinkCollection = node.FromPort.GetOutgoingLinks
                        For Each link As Link In links
                            If TypeOf link.ToPort Is Blocks.ExportedOutputPort Then
                                Me.Output.AddDebugPoint(node.FromPort)
                                Exit For
                            End If
                        Next
                    End If

                End If

            End If
        End Sub

        ''' <summary>
        ''' Compiles all unique composite blocks instances.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub CompileCompositeBlocks()
            ' Only shapes directly in Output.Document are visited.
            For Each block As Shape In Output.Document.Shapes
                If TypeOf block Is Blocks.CompositeBlock Then
                    CompileCompositeBlock(CType(block, Blocks.CompositeBlock))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Compiles a composite block inside its proper sub routine.
        ''' </summary>
        ''' <param name="block">CompositeBlock to compile.</param>
        ''' <remarks></remarks>
        Public Sub CompileCompositeBlock(ByVal block As Braretix.Gpl.Model.Shapes.Blocks.CompositeBlock)
            ' The nested compiler shares this compiler's Output and Stack, so its instructions and
            ' offsets continue from the parent's.
            Dim compiler As StackBasedCompositeBlockCodeCompiler = Me.CreateCompositeBlockCodeCompiler
            ' If the parent's table is still Nothing, each compiler creates its own on first use,
            ' and state is no longer shared.
            compiler.m_CompilationStateObjects = Me.m_CompilationStateObjects
            ' Once inside a non-debug ForLoop, every nested composite stays flagged.
            compiler.m_IsInsideForLoop = m_IsInsideForLoop OrElse (TypeOf block Is Blocks.ForLoop AndAlso Not CType(block, Blocks.ForLoop).DebugEnabled)
            compiler.GenerateDebugMessages = Me.GenerateDebugMessages
            compiler.Compile(block, Me.Output, Me.Stack)

            ' Registered under the block, so GenerateCompositeBlock can branch to its first
            ' instruction and append the return branch.
            Me.Output.CompositeBlockOutputs.Add(block, compiler.Output)
        End Sub

        ''' <summary>
        ''' Gets a compilation state stored in the hash table.
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetCompilationState(Of T)(ByVal forObject As Object) As T
            If m_CompilationStateObjects Is Nothing Then
                m_CompilationStateObjects = New System.Collections.Hashtable
            End If
            If m_CompilationStateObjects.ContainsKey(forObject) Then
                Return CType(m_CompilationStateObjects(forObject), T)
            End If
            ' A missing key gives Nothing, which is the default of T (0 or False for value types).
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets a compilation state in the global hash table.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetCompilationState(Of T)(ByVal forObject As Object, ByVal state As T)
            If m_CompilationStateObjects Is Nothing Then
                m_CompilationStateObjects = New System.Collections.Hashtable
            End If
            m_CompilationStateObjects(forObject) = state
        End Sub

        ''' <summary>
        ''' Resets global compilation state.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub ResetCompilationState()
            If m_CompilationStateObjects IsNot Nothing Then
                m_CompilationStateObjects.Clear()
            End If
            ' The table is cleared before it is replaced, so a compiler still holding the old
            ' table also sees it empty.
            m_CompilationStateObjects = New System.Collections.Hashtable
        End Sub
        ''' <summary>
        ''' Adds the specified nodes to the root nodes of the compilation tree.
        ''' </summary>
        ''' <param name="nodes"></param>
        ''' <remarks></remarks>
        Public Sub AddCompilationRootNodes(ByVal nodes As IEnumerable(Of CompilationNode))
            ' Roots added while CompileTree runs are still compiled, because that loop rereads the
            ' count.
            Me.CompilationTree.RootNodes.AddRange(nodes)
        End Sub
    End Class

End Namespace
