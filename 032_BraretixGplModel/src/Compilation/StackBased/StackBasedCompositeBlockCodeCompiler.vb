Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.StackBased


Namespace Compilation.StackBased
    ''' <summary>
    ''' Compiles a composite block's body. It can share init instructions, persistent ports and
    ''' errors with the output of an enclosing sequence.
    ''' </summary>
    Public MustInherit Class StackBasedCompositeBlockCodeCompiler
        Inherits StackBasedCodeCompiler

        Private m_TreeBuilder As CompilationTreeBuilder
        Private m_Document As CompositeBlock
        Private m_Output As StackBasedOutput

        Protected Overrides ReadOnly Property CompilationTree As CompilationTreeBuilder
            Get
                Return m_TreeBuilder
            End Get
        End Property

        Public Sub New(platform As Platforms.Platform)

            MyBase.New(platform)

        End Sub

        Public Overrides ReadOnly Property Output As StackBasedOutput
            Get
                Return m_Output
            End Get
        End Property

        Friend Overloads Sub Compile(block As CompositeBlock, parentSequenceOutput As StackBasedOutput, stack As Stack)

            m_Document = block
            ' The output is created and shared before InitializeCompilation runs, so anything it
            ' sets up already sees the shared lists.
            m_Output = CreateCompilationOutput(m_Document)

            If parentSequenceOutput IsNot Nothing Then
                m_Output.ShareWithOutput(parentSequenceOutput)
            End If

            Me.InitializeCompilation()


            ' Must be set before InitializeStack, which looks up nodes through m_TreeBuilder.
            m_TreeBuilder = New CompositeBlockTreeBuilder(block, m_Output)
            InitializeStack()
            CompileTree()

            'clean up stack
            Me.Stack.RemoveValuesNotInRootNodes(m_TreeBuilder.RootNodes)

            ' need to generate at least one instruction
            If Output.CodeInstructions.Count = 0 Then
                Output.CodeInstructions.Add(CreateInstruction(InstructionCode.NoOperation))
            End If

            If parentSequenceOutput IsNot Nothing Then
                ' Passes this block's peak reverse-stack temporaries up to the parent, and the
                ' parent keeps the larger value. Example: parent 3 and child 5 leave the parent at
                ' 5.
                parentSequenceOutput.AjustNumberOfTemporaryValuesOnReverseStack(
                    m_Output.MaximumTemporaryValuesOnReverseStack)
            End If

            ' Freezes the byte code into ByteCode and disposes the stream, so nothing can be
            ' appended after this.
            Output.FinishCompilation()

        End Sub

        Private Sub InitializeStack()

            Me.Stack.Output = Output

            Dim ports As New PortCollection(True)
            ports.AddRange(m_Document.InputPorts)
            ' Values are written in port priority order, so that order decides the sequence of
            ' entries on the stack.
            ports.SortByPriority(True)

            For Each port In ports

                Dim exportedInput = TryCast(port, ExportedInputPort) ' physical inputs already have a value written to the stack

                If exportedInput IsNot Nothing Then

                    ' An optional port that is not physically connected gets no stack entry.
                    If port.MustBeConnected OrElse exportedInput.IsConnectedPhysically() Then

                        Dim node = m_TreeBuilder.GetNodeFromBlockOutput(m_Document, exportedInput)

                        ' Verify that a node has been created for each input port of the physical block
                        ' If an input port isn't connected in the graph, then no node is created
                        '
                        If node Is Nothing Then
                            ' We indicate that the input is connected (with 0 consumers, we can't assert that it is actually connected
                            ' in the PhysicalLink since the link has been destroyed when exporting blocks as compoiste block.
                            ' We indicate that the node is connected, even if we can't say whether it's connected (in case of not "MustBeConnected" port). 
                            ' This will prevent runtime error "STACK_NOT_EMPTY", when inputs don't correspond with the number of valued consumed at runtime.
                            Stack.WriteValue(exportedInput, 0)
                        Else
                            Stack.WriteValue(exportedInput, node.NumberOfConsumers)
                        End If

                    End If

                End If

            Next

        End Sub

        Protected Overrides Sub VerifyBlockConnectionsForNode(node As CompilationNode)

            ' The composite block is the document being compiled, so only the connections of the
            ' blocks inside it are verified.
            If Not node.Block Is m_Document Then
                MyBase.VerifyBlockConnectionsForNode(node)
            End If

        End Sub

    End Class
End Namespace
