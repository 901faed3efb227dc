Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.My.Resources

Namespace Compilation.StackBased
    ''' <summary>
    ''' Builds-up the compilation tree, specifically based on the stack-based algorithm
    ''' </summary>
    Public MustInherit Class CompilationTreeBuilder

#Region "Construction"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Protected Sub New(ByVal document As IDrawingDocument, ByVal compilationOutput As CompilationOutput)
            Me.m_Document = document
            Me.m_CompilationOutput = compilationOutput
        End Sub

#End Region

#Region "Fields"

        Private m_Document As IDrawingDocument
        Private m_RootNodes As New List(Of CompilationNode)
        Private m_NodeForInputs As New Dictionary(Of IInputPort, CompilationNode)
        ''' <summary>
        ''' Maps a block output to the node that owns its value. A key with a Nothing value marks a
        ''' tag as handled without a node.
        ''' </summary>
        Private m_BlocksNodes As New Dictionary(Of BlockOutputInfo, CompilationNode)
        Private m_CompilationOutput As CompilationOutput
        ''' <summary>
        ''' Outgoing tags already reported as not connected in this build.
        ''' </summary>
        Private m_TagsInError As New List(Of OutgoingTag)
        ''' <summary>
        ''' Passed to every GetFurthestBlock call within one build and cleared at the start of the
        ''' next.
        ''' </summary>
        Private m_KnownRoutes As New Dictionary(Of Block, Tuple(Of Block, Integer))


#End Region

#Region "Properties"

        ''' <summary>
        ''' Currently visited document. That document can also be a diagram instance, not exclusively the top-level document being compiled.
        ''' </summary>
        Public ReadOnly Property Document As IDrawingDocument
            Get
                Return m_Document
            End Get
        End Property

        ''' <summary>
        ''' Collection of nodes having no parents.
        ''' </summary>
        Public ReadOnly Property RootNodes As List(Of CompilationNode)
            Get
                Return m_RootNodes
            End Get
        End Property

        ''' <summary>
        ''' Read-Only access to the information about each already built (or building) blocks and their specific output pin.
        ''' </summary>
        Protected ReadOnly Property BlocksNodes As Dictionary(Of BlockOutputInfo, CompilationNode)
            Get
                Return m_BlocksNodes
            End Get
        End Property

        ''' <summary>
        ''' Compilation output host
        ''' </summary>
        Public ReadOnly Property CompilationOutput As CompilationOutput
            Get
                Return m_CompilationOutput
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Constructs the tree of compilation
        ''' </summary>
        Protected Overridable Sub BuildTree()
            ' All state is cleared so the same builder can run BuildTree again.
            Me.m_RootNodes.Clear()
            Me.m_BlocksNodes.Clear()
            Me.m_NodeForInputs.Clear()
            Me.m_TagsInError.Clear()
            m_KnownRoutes.Clear()

            Dim blocks = Document.Shapes.GetAllBlocks()
            blocks.SortByVerticalLocation(True)

            ' Construction of the source code is made in multiple phases, each with a specific goal

            ' Phase 1 - start at end points of the tree 
            BuildTreeByEndPointBlocks(blocks)

            ' Phase 2 - start at root blocks for remaining blocks
            BuildTreeByRootBlocks(blocks)

            ' Phase 3 - Start at remaining "furthest" blocks
            For Each blck In blocks
                ' Try to get to the "furthest" block at the top-left
                Dim subroot As Block = blck.GetFurthestBlock(m_KnownRoutes)

                ' Blocks handled by the earlier phases are skipped. An outgoing tag that failed
                ' VerifyOutgoingTag is registered there, so it is not checked twice.
                If Not IsNodeAlreadyRead(subroot) Then
                    If Not (TypeOf subroot Is OutgoingTag) OrElse VerifyOutgoingTag(CType(subroot, OutgoingTag)) Then
                        For Each outpt As IOutputPort In subroot.OutputPorts
                            ' Must have links
                            If outpt.IsConnectedPhysically() Then
                                ' There is one node per block output, so outputs already built
                                ' while following another output are skipped.
                                If GetNodeFromBlockOutput(subroot, outpt) IsNot Nothing Then
                                    ' Already processed, skip
                                Else
                                    ' Does not exist and need to be built

                                    BuildBlockAndLinks(Nothing, subroot, outpt, Nothing, False, 0)
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' If there is a node without children at first generation, weaken the generation mode (particular case of a block having only a dependency)
            For Each node In m_RootNodes
                ' Composite blocks keep their mode. Other root nodes without children only carry a
                ' dependency and generate no instructions.
                If Not TypeOf node.Block Is CompositeBlock AndAlso node.Nodes.Count = 0 Then
                    node.GenerationMode = InstructionGenerationMode.None
                End If
            Next
        End Sub

        Protected Overridable Sub BuildTreeByEndPointBlocks(ByVal blocks As BlockCollection)
            For Each blck In blocks
                If blck.IsEndPoint Then
                    If TypeOf blck Is OutgoingTag Then
                        ' End-point outgoing tags are reported as warnings but are still built as
                        ' output nodes.
                        GenerateCompilationError(blck.Document, blck, Nothing, String.Format(Model_Strings.CompilationTreeBuilder_VerifyOutgoingTag_TagNotConnected, CType(blck, OutgoingTag).TagName), ErrorSeverity.Warning)
                    End If
                    ' A fromPort of Nothing makes this a root node that writes its value.
                    BuildBlockAndLinks(Nothing, blck, Nothing, Nothing, False, 0)
                End If
            Next
        End Sub

        Protected Overridable Sub BuildTreeByRootBlocks(ByVal blocks As BlockCollection)
            For Each blck In blocks
                If blck.IsRoot Then
                    ' Try to get to the "furthest" block at the top-left
                    Dim subroot As Block = blck.GetFurthestBlock(m_KnownRoutes)

                    If Not IsNodeAlreadyRead(subroot) Then
                        If Not (TypeOf subroot Is OutgoingTag) OrElse VerifyOutgoingTag(CType(subroot, OutgoingTag)) Then
                            For Each outpt As IOutputPort In subroot.OutputPorts
                                ' Must have links
                                If outpt.IsConnectedPhysically() Then
                                    If GetNodeFromBlockOutput(subroot, outpt) IsNot Nothing Then
                                        ' Already processed, skip
                                    Else
                                        ' Does not exist and need to be built

                                        BuildBlockAndLinks(Nothing, subroot, outpt, Nothing, False, 0)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Create a node and its links
        ''' </summary>
        Protected Overridable Sub BuildBlockAndLinks(ByVal parentNode As CompilationNode,
                                                     ByVal block As Block,
                                                     ByVal fromPort As IOutputPort,
                                                     ByVal toPort As IInputPort,
                                                     ByVal forcePersistent As Boolean,
                                                     ByVal priority As Integer)

            ' Les liens ne sont traités que si le bloc n'a pas déjà été lu et n'est pas le document
            Dim buildLinks As Boolean = Not IsNodeAlreadyRead(block) AndAlso Not block Is Document

            ' buildLinks is taken before HandleNonExistingBlock registers the block below. If it
            ' were evaluated afterwards it would always be False, and no inputs would ever be
            ' followed.
            Dim node As CompilationNode = CreateChildNode(parentNode, block, fromPort, toPort, forcePersistent)
            node.Priority = priority

            ' Si deuxième branche qui pointe vers un bloc précédemment traité :
            If IsNodeAlreadyRead(block) Then
                ' Rompre la boucle
                HandleAlreadyExistingBlock(node)
            Else
                ' Nouveau bloc
                HandleNonExistingBlock(node)
            End If

            ' The block is already registered in m_BlocksNodes while its inputs are walked. A link
            ' looping back to it finds it read and goes through HandleAlreadyExistingBlock instead
            ' of recursing again, and that is what ends cycles.
            If buildLinks Then
                ' Tous les liens d'entrée doivent être également considérés
                Dim links = GetBlockIncomingLinks(block)
                For Each lnk In links
                    If lnk.IsPhysicalConnection OrElse HandleNonPhysicalInputConnection(node, lnk) Then
                        ' ---- Outgoing tag / Incoming tag handling ---- 

                        If TypeOf lnk.FromPort.Block Is IncomingTag Then
                            ' if fromPort is incoming tag, then find the tag source and continue on this side by adding a broken link node
                            BuildBrokenLink(lnk, node)
                        Else
                            BuildBlockAndLinks(node, lnk.FromPort.Block, lnk.FromPort, lnk.ToPort, False, lnk.ToPort.Priority)
                        End If
                    End If
                Next

                ' Recherche des variables requises pour le calcul du bloc esclave
                SetupInputDependencies(links)
            End If

            ' Validation sur la sortie d'un block
            SetupOutputDependencies(node)
        End Sub

        ''' <summary>
        ''' Returns the collection of links ending on a given block.
        ''' </summary>
        Private Function GetBlockIncomingLinks(ByVal block As Object) As LinkCollection
            Dim links As New LinkCollection
            links.AddRange(block.IncomingLinks)
            ' Unconnected inputs with an active default value get a synthetic link, so they are
            ' built like any connected input.
            links.AddRange(CreateDefaultValueLinks(block))

            ' Order matters here. Dependency priorities are adjusted before sorting so the sort
            ' sees them, and auto-assignment runs after sorting so it follows the sorted link
            ' order.
            AdjustBlockInputDependencyPriorities(block, links)
            links.SortByPriority()

            AutoAssignBlockInputPriorities(block, links)
            Return links
        End Function

        ''' <summary>
        ''' For each links, analyzes each dependencies of its end port.
        ''' </summary>
        Private Sub SetupInputDependencies(ByVal links As LinkCollection)
            Dim sources As New List(Of IOutputPort)

            For Each lnk As Link In links
                If lnk.ToPort.HasConfiguration() AndAlso TypeOf lnk.ToPort.Configuration Is InputPortConfiguration Then
                    If DirectCast(lnk.ToPort.Configuration, InputPortConfiguration).DependencyOnly Then
                        Dim port As IOutputPort = lnk.FromPort

                        ' A link from an incoming tag is redirected to the output the tag refers
                        ' to, because the tag is registered without a node of its own.
                        If TypeOf port.Block Is IncomingTag Then
                            port = DirectCast(port.Block, IncomingTag).GetReferencedOutputPort()
                        End If

                        Dim currentNode = GetNodeFromBlockOutput(port.Block, port)

                        If currentNode IsNot Nothing AndAlso Not currentNode.ReadFromPersistent Then
                            ' A dependency-only input does not consume the value it is linked to,
                            ' so the source's consumer count drops by one. Persisted sources are
                            ' not counted.
                            currentNode.SetNumberOfConsumers(currentNode.NumberOfConsumers - 1)
                        End If
                    End If

                    If lnk.ToPort.Configuration.HasDependencies Then
                        ' The pin has effective dependencies to process
                        For Each dpnd As IInputPort In lnk.ToPort.Configuration.InputDependencies
                            Dim node = GetNodeFromBlockInput(dpnd)

                            ' sources stops a source output from being registered twice as a
                            ' dependency consumer across all links of this block.
                            If node IsNot Nothing AndAlso Not sources.Contains(node.FromPort) Then
                                ' Add node as dependencies for the current link
                                node.AddInputDependencyConsumer(lnk.ToPort.Block)
                                sources.Add(node.FromPort)

                                ' A node in mode None only refers to the node that computes the
                                ' value, so the owning node gets the consumer as well.
                                If node.GenerationMode = InstructionGenerationMode.None Then
                                    node = GetNodeFromBlockOutput(node.FromPort.Block, node.FromPort)

                                    node.AddInputDependencyConsumer(lnk.ToPort.Block)
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adjust priority of dependency-only inputs
        ''' - Dependency inputs have a lower priority
        ''' </summary>
        Friend Sub AdjustBlockInputDependencyPriorities(ByVal block As Block, ByVal links As LinkCollection)
            ' Set as soon as one linked port with a configuration still has priority 0. Otherwise
            ' every priority of the block is kept.
            Dim hasNonZeroLinks As Boolean = False

            For Each link In links
                If link.ToPort.HasConfiguration AndAlso
                   link.ToPort.Priority = 0 Then
                    ' Shortcut
                    hasNonZeroLinks = True
                    Exit For
                End If
            Next

            If hasNonZeroLinks Then
                Dim maxPriority As Integer = 0
                For Each inp As IInputPort In block.InputPorts
                    If inp.Priority > maxPriority Then
                        maxPriority = inp.Priority
                    End If
                Next

                ' Higher priority level for dependency links to know their evaluated value
                ' dependencies are treated second, all normal links are treated first (with a low priority level)
                Dim PriorityLevelNormalI As Integer = maxPriority + 1
                Dim PriorityLevelDependency As Integer = 0

                ' Only InputPort instances still at priority 0 are changed. The new values are
                ' stored on the ports themselves.
                For Each toPort As IInputPort In block.InputPorts
                    If TypeOf toPort Is InputPort AndAlso toPort.Priority = 0 Then
                        ' Adjust priority only if necessary
                        If DirectCast(toPort.Configuration, InputPortConfiguration).DependencyOnly Then
                            ' Dependency-only inputs start at maxPriority plus the input count.
                            ' That is always above the last value handed to normal inputs with
                            ' dependencies. Example: maxPriority 0 and three inputs, one normal
                            ' with dependencies and one dependency-only; the normal one gets 1,
                            ' the dependency-only one gets 3, and the third, without dependencies,
                            ' stays 0.
                            DirectCast(toPort, InputPort).SetPriority(maxPriority + toPort.Block.InputPorts.Count + PriorityLevelDependency)
                            PriorityLevelDependency = PriorityLevelDependency + 1
                        Else
                            If toPort.Configuration.HasDependencies Then
                                DirectCast(toPort, InputPort).SetPriority(PriorityLevelNormalI)
                                PriorityLevelNormalI = PriorityLevelNormalI + 1
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

        Private Sub AutoAssignBlockInputPriorities(ByVal block As Block, ByVal links As LinkCollection)
            If Not block.AllowInputPortPriorityAutoAssignation Then
                Return
            End If

            Dim inputAllPorts As New List(Of IInputPort)

            For Each port As IInputPort In block.InputPorts
                Dim inp As InputPort = TryCast(port, InputPort)
                ' Ports at 0 or below are renumbered, including those auto-assigned earlier. Ports
                ' above 0 keep their priority.
                If inp IsNot Nothing AndAlso
                   inp.Priority <= 0 Then
                    inputAllPorts.Add(inp)
                End If
            Next

            ' Negative priorities are handed out in sorted link order: three unprioritised inputs
            ' met as A, B, C get -1, -2, -3.
            Dim currentPriority As Integer = -1
            For i As Integer = 0 To links.Count - 1
                If inputAllPorts.Contains(links(i).ToPort) Then
                    DirectCast(links(i).ToPort, InputPort).SetPriority(currentPriority)
                    currentPriority = currentPriority - 1
                End If
            Next
        End Sub

        Private Sub SetupOutputDependencies(ByVal node As CompilationNode)
            ' Nodes that emit nothing, end points without an output port, and outputs with no
            ' configured dependencies add no dependency consumers.
            If node.GenerationMode = InstructionGenerationMode.None Then
                Return
            End If
            If node.FromPort Is Nothing Then
                Return
            End If
            If Not node.FromPort.HasConfiguration Then
                Return
            End If
            If Not node.FromPort.Configuration.HasDependencies Then
                Return
            End If

            ' Output pin has dependencies, so for each, evaluate if the node can add a dependency consumer
            For Each dpnd As IInputPort In node.FromPort.Configuration.InputDependencies
                Dim other = GetNodeFromBlockInput(dpnd)

                If other IsNot Nothing Then
                    If other.GenerationMode = InstructionGenerationMode.None Then
                        ' A node in mode None emits nothing, so the consumer is counted on the
                        ' node that owns that output.
                        other = GetNodeFromBlockOutput(other.FromPort.Block, other.FromPort)
                    End If

                    ' Values read from persistent storage are not counted as consumed.
                    If Not other.ReadFromPersistent Then
                        other.AddOutputDependencyConsumer()
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Gets node, provided that the block was already processed
        ''' </summary>
        ''' <param name="block"></param>
        ''' <param name="output"></param>
        Public Function GetNodeFromBlockOutput(ByVal block As Block, ByVal output As IOutputPort) As CompilationNode
            ' Matches Block and Output by reference. Entries registered without a node return
            ' Nothing here, even though IsNodeAlreadyRead counts them.
            For Each kvp As KeyValuePair(Of BlockOutputInfo, CompilationNode) In m_BlocksNodes
                If kvp.Key.Block Is block AndAlso kvp.Key.Output Is output Then
                    Return kvp.Value
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Gets node that is linked to the given input
        ''' </summary>
        ''' <param name="input"></param>
        Public Function GetNodeFromBlockInput(ByVal input As IInputPort) As CompilationNode
            Dim node As CompilationNode = Nothing
            ' Returns Nothing when no node was built for this input.
            m_NodeForInputs.TryGetValue(input, node)
            Return node
        End Function

        ''' <summary>
        ''' Returns the default-value links for a given block.
        ''' </summary>
        ''' <param name="block"></param>
        ''' <returns></returns>
        Private Function CreateDefaultValueLinks(ByVal block As Block) As List(Of Link)
            Dim tmpLinks As New List(Of Link)

            For Each toPort As IInputPort In block.InputPorts
                If TypeOf toPort Is ExportedInputPort Then
                    ' Special case for composite blocks
                    If DirectCast(toPort, ExportedInputPort).IsConnectedPhysicallyAsInput(False) Then
                        ' There is an internal link for this pin, skip the normal build
                        Continue For
                    End If
                Else
                    If toPort.IsConnectedPhysically() Then
                        ' Ignore pins already connected with links. Just add the virtual default value if no link exists
                        Continue For
                    End If
                End If

                If toPort.DefaultValue IsNot Nothing AndAlso toPort.DefaultValue.IsActive Then
                    ' A new constant block is made on each call, so it is never found as already
                    ' read and always gets its own node.
                    Dim constantBlk As New InternalConstantNumeric(toPort.DefaultValue.Value)

                    constantBlk.SkipConnectionsVerification = True ' Default value

                    Dim tmpLnk As New Link(CType(constantBlk.OutputPorts(0), IOutputPort), toPort)

                    tmpLinks.Add(tmpLnk)
                End If
            Next

            Return tmpLinks
        End Function

        Protected Sub BuildBrokenLink(ByVal link As Link, ByVal childNode As CompilationNode)
            Dim incomingTg As IncomingTag = CType(link.FromPort.Block, IncomingTag)
            Dim outgoingTag As OutgoingTag = DirectCast(link.FromPort.Block, IncomingTag).GetOutgoingTag()

            ' Tag1 ---> Link ---> Tag2
            If outgoingTag Is Nothing Then
                ' With no outgoing tag, an empty name is critical and the method stops after the
                ' registration below. A named but unresolved tag is only a warning, and the
                ' incoming tag is then built as an ordinary block.
                If String.IsNullOrEmpty(incomingTg.TagName) Then
                    GenerateCompilationError(incomingTg.Document, incomingTg, Nothing, Model_Strings.CompilationTreeBuilder_BuildBrokenLink_TagEmpty, ErrorSeverity.Critical)
                Else
                    GenerateCompilationError(incomingTg.Document, incomingTg, Nothing, String.Format(Model_Strings.CompilationTreeBuilder_BuildBrokenLink_TagNotFound, incomingTg.TagName), ErrorSeverity.Warning)
                    BuildBlockAndLinks(childNode, link.FromPort.Block, link.FromPort, link.ToPort, False, link.ToPort.Priority)
                    Return
                End If
            End If

            ' Registered with no node, so IsNodeAlreadyRead treats the incoming tag as handled
            ' while GetNodeFromBlockOutput still returns Nothing for it.
            m_BlocksNodes.Add(New BlockOutputInfo(incomingTg, CType(incomingTg.OutputPorts(0), IOutputPort)), Nothing)

            ' Continuation of the tree beyond the outgoing tag
            If outgoingTag IsNot Nothing AndAlso VerifyOutgoingTag(outgoingTag) Then
                ' VerifyOutgoingTag registers the tag itself only when it fails, so this Add runs
                ' only for tags it has not registered.
                m_BlocksNodes.Add(New BlockOutputInfo(outgoingTag, Nothing), Nothing)

                Dim src As IOutputPort = Nothing
                Dim processed As Boolean = True
                ' Circular or missing tag chains are reported as critical and leave processed
                ' False, so the tree is not continued past this tag.
                Try
                    src = incomingTg.GetReferencedOutputPort(True)
                    processed = True
                Catch ex As CircularReferenceException
                    GenerateCompilationError(incomingTg.Document, incomingTg, Nothing, String.Format(Model_Strings.CompilationTreeBuilder_BuildBrokenLink_CircularReference, incomingTg.TagName), ErrorSeverity.Critical)
                    processed = False
                Catch ex As MissingTagSourceException
                    GenerateCompilationError(ex.TagMissingSource.Document, ex.TagMissingSource, Nothing, String.Format(Model_Strings.CompilationTreeBuilder_BuildBrokenLink_TagNotFound, ex.TagMissingSource.TagName), ErrorSeverity.Critical)
                    processed = False
                End Try

                If processed Then
                    If String.IsNullOrEmpty(outgoingTag.TagName) Then
                        GenerateCompilationError(outgoingTag.Document, outgoingTag, Nothing, Model_Strings.CompilationTreeBuilder_BuildBrokenLink_TagEmpty, ErrorSeverity.Critical)
                    Else
                        If src Is Nothing Then
                            ' m_TagsInError limits this error to one report per outgoing tag per
                            ' build, however many incoming tags point at it.
                            If Not m_TagsInError.Contains(outgoingTag) Then
                                GenerateCompilationError(outgoingTag.Document, outgoingTag, Nothing, Model_Strings.CompilationTreeBuilder_BuildBrokenLink_TagNotConnected, ErrorSeverity.Critical)
                                m_TagsInError.Add(outgoingTag)
                            End If
                        Else
                            ' The tag pair is left out of the tree: the real source becomes the
                            ' child of childNode and keeps the original input port and its
                            ' priority.
                            BuildBlockAndLinks(childNode, src.Block, src, link.ToPort, False, link.ToPort.Priority)

                            ' The source is the document itself. The synthesized link lets an
                            ' override of HandleNonPhysicalInputConnection check it, while the
                            ' base version does nothing.
                            If src.Block Is Document Then
                                ' Verify blocks with missing inputs
                                HandleNonPhysicalInputConnection(childNode, New Link(src, link.ToPort))
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

#Region "Node creation"

        ''' <summary>
        ''' Create a node
        ''' </summary>
        ''' <param name="parentNode"></param>
        ''' <param name="block"></param>
        ''' <param name="fromPort"></param>
        ''' <param name="toPort"></param>
        Private Function CreateChildNode(ByVal parentNode As CompilationNode, ByVal block As Block, ByVal fromPort As IOutputPort, ByVal toPort As IInputPort, ByVal forcePersistent As Boolean) As CompilationNode
            ' Create of a node for the block
            Dim node As New CompilationNode(parentNode, block, fromPort, toPort)
            node.PersistValue = forcePersistent

            ' Default mode is read
            If fromPort Is Nothing Then
                ' ---- Output blocks ---- 
                node.GenerationMode = InstructionGenerationMode.WriteValue
            Else
                ' A permanent block seen through an exported output emits nothing here; its value
                ' is read from the persisted copy.
                If TypeOf fromPort Is ExportedOutputPort AndAlso TypeOf block Is IPermanentOutputs Then
                    ' ---- Permanent as Output block ---- 
                    ' Special case of permanent output blocks
                    node.GenerationMode = InstructionGenerationMode.None
                    node.ReadFromPersistent = True
                ElseIf TypeOf block Is CompositeBlock AndAlso IsNodeAlreadyRead(block) Then
                    ' ---- Internal processing of a Composite block ---- 
                    node.GenerationMode = InstructionGenerationMode.None
                Else
                    ' ---- Normal reading of a data and link to an INPUT pin of a Block ---- 
                    node.GenerationMode = InstructionGenerationMode.ReadValue
                End If
            End If

            ' Permanent block
            If TypeOf fromPort Is ExportedOutputPort Then
                ' This also flags reads when the port's own block, rather than the visited block,
                ' is permanent. Root nodes are excluded.
                If parentNode IsNot Nothing Then
                    If TypeOf fromPort.Block Is IPermanentOutputs Then
                        node.ReadFromPersistent = True
                    End If
                End If
            End If

            ' Stack processing
            If parentNode Is Nothing Then
                ' root node
                m_RootNodes.Add(node)
            Else
                ' Child node
                parentNode.GenerationMode = parentNode.GenerationMode Or InstructionGenerationMode.WriteValue
                ' The parent has WriteValue added to its mode above, since a child now reads its
                ' result.
                parentNode.Nodes.Add(node)
            End If

            If toPort IsNot Nothing Then
                ' Ties the input port to the node feeding it; GetNodeFromBlockInput and the
                ' dependency setup rely on this.
                m_NodeForInputs.Add(toPort, node)
            End If

            Return node
        End Function

        ''' <summary>
        ''' Handling of the case of an already treated variable
        ''' </summary>
        ''' <param name="childNode"></param>
        Protected Overridable Sub HandleAlreadyExistingBlock(ByVal childNode As CompilationNode)
            Dim existing As CompilationNode = GetNodeFromBlockOutput(childNode.Block, childNode.FromPort)
            ' hasLoop is True when the block already appears among this node's ancestors, so this
            ' branch feeds back into a block still being built.
            Dim hasLoop As Boolean = childNode.ParentNode IsNot Nothing AndAlso childNode.ParentNode.IsBlockInParentHierarchy(childNode.Block)

            If childNode.ParentNode IsNot Nothing AndAlso hasLoop Then
                ' Valeur persistée, à cause de la boucle
                If existing IsNot Nothing Then
                    ' Walks the whole tree from the roots and marks every non-root node fed by
                    ' this output as reading the persisted value. That includes childNode, which
                    ' CreateChildNode has already attached.
                    SetReadPersistent(Nothing, childNode.FromPort)

                    ' Source is persisted, destination is read directly from persistent value
                    existing.PersistValue = True

                    ' This calculation applies only once.
                    ' It can be used as a calculation only once but persisted for futur calculations.
                    existing.SetNumberOfConsumers(1)
                Else
                    ' No node owns this output yet (the block was reached through another output),
                    ' so this node keeps the value and reads it back itself.
                    childNode.PersistValue = True
                    childNode.ReadFromPersistent = True

                    childNode.SetNumberOfConsumers(1)
                End If
            Else
                ' Without a loop, another branch reuses an already computed output, so one more
                ' consumer is counted. A persisted value is not counted, because its readers take
                ' the stored copy.
                If existing IsNot Nothing AndAlso Not existing.PersistValue Then
                    ' Source is NOT persisted but destination is not read directly from persistent value so it performs a recalculation from source
                    ' It increased the number of consumers of a value
                    existing.AddInputConsumer()
                End If
            End If

            If existing IsNot Nothing AndAlso existing.PersistValue Then
                ' Source is persisted so destination is read directly from persistent value
                childNode.ReadFromPersistent = True
            End If

            If TypeOf childNode.Block Is CompositeBlock Then
                childNode.GenerationMode = InstructionGenerationMode.None
            Else
                ' This is the same lookup as existing: when a node already owns this output, this
                ' one only refers to it and emits nothing.
                If GetNodeFromBlockOutput(childNode.Block, childNode.FromPort) IsNot Nothing Then
                    ' Deja processed
                    childNode.GenerationMode = InstructionGenerationMode.None
                End If
            End If

            ' The first node seen for this block and output becomes its owner.
            If existing Is Nothing Then
                m_BlocksNodes.Add(New BlockOutputInfo(childNode.Block, childNode.FromPort), childNode)
            End If
        End Sub

        Private Sub SetReadPersistent(ByVal fromNode As CompilationNode, ByVal output As IOutputPort)
            Dim nodes As List(Of CompilationNode)

            If fromNode Is Nothing Then
                nodes = m_RootNodes
            Else
                nodes = fromNode.Nodes
            End If

            For Each nd In nodes
                SetReadPersistent(nd, output)

                If nd.FromPort Is output AndAlso nd.ParentNode IsNot Nothing Then
                    nd.ReadFromPersistent = True
                End If
            Next
        End Sub

        Protected Overridable Sub HandleAlreadyExistingCompositeBlock(ByVal childNode As CompilationNode)
            ' Prendre en compte les particularités des Composite Blocks

            Dim existing As CompilationNode = GetNodeFromBlockOutput(childNode.Block, childNode.FromPort)

            If childNode.ParentNode IsNot Nothing AndAlso childNode.ParentNode.IsBlockInParentHierarchy(childNode.Block) Then
                If existing IsNot Nothing AndAlso Not existing.PersistValue Then
                    existing.PersistValue = True

                    If Not existing.ReadFromPersistent Then
                        existing.AddInputConsumer()
                    End If
                End If
            Else
                If existing IsNot Nothing AndAlso Not existing.PersistValue Then
                    existing.AddInputConsumer()
                End If
            End If

            If existing IsNot Nothing AndAlso existing.PersistValue Then
                childNode.ReadFromPersistent = True
            End If
            If existing Is Nothing Then
                m_BlocksNodes.Add(New BlockOutputInfo(childNode.Block, childNode.FromPort), childNode)
            End If

            childNode.GenerationMode = InstructionGenerationMode.None
        End Sub

        Protected Overridable Sub HandleNonExistingBlock(ByVal childNode As CompilationNode)
            ' The block is registered before its inputs are walked; BuildBlockAndLinks relies on
            ' this to stop at loops.
            Dim src As New BlockOutputInfo(childNode.Block, childNode.FromPort)

            ' In all cases, it has to be registered in the collection
            m_BlocksNodes.Add(src, childNode)

            If childNode.Block Is Document Then
                ' Since the document is at the root,
                ' you do not need to calculate it to calculate its dependencies
                childNode.GenerationMode = InstructionGenerationMode.None
            End If
        End Sub

        ''' <summary>
        ''' Handles a link that is not a physical connection
        ''' </summary>
        Protected Overridable Function HandleNonPhysicalInputConnection(ByVal parentNode As CompilationNode, ByVal link As Link) As Boolean ' Return true if handle required change in compilation tree (in this base class, no action because path generate even with non connected input)

            ' Returning False makes BuildBlockAndLinks skip every non-physical link.
            Return False
        End Function

#End Region

#Region "Specific block handling"

        ''' <summary>
        ''' Verify if the OutgoingTag is valid
        ''' </summary>
        Protected Overridable Function VerifyOutgoingTag(ByVal tag As OutgoingTag) As Boolean
            Dim verified As Boolean = True

            If String.IsNullOrEmpty(tag.TagName) Then
                GenerateCompilationError(tag.Document, tag, Nothing, Model_Strings.CompilationTreeBuilder_VerifyOutgoingTag_TagEmpty, ErrorSeverity.Critical)
                ' Registering the failed tag marks it as read, so phases 2 and 3 skip it and do
                ' not report it again.
                m_BlocksNodes.Add(New BlockOutputInfo(tag, Nothing), Nothing)
                verified = False
            Else
                If tag.GetIncomingTags.Count = 0 Then ' No incoming tag
                    GenerateCompilationError(tag.Document, tag, Nothing, String.Format(Model_Strings.CompilationTreeBuilder_VerifyOutgoingTag_TagNotConnected, tag.TagName), ErrorSeverity.Critical)
                    m_BlocksNodes.Add(New BlockOutputInfo(tag, Nothing), Nothing)
                    verified = False
                Else
                    ' A tag whose port is unconnected yields Nothing here, which passes the check
                    ' below.
                    Dim referenced As Block = tag.GetConnectedOutputPort?.Block

                    ' Names are compared regardless of case.
                    If TypeOf referenced Is IncomingTag AndAlso String.Equals(DirectCast(referenced, IncomingTag).TagName, tag.TagName, StringComparison.InvariantCultureIgnoreCase) Then
                        ' Source tag is the same tag as target
                        GenerateCompilationError(DirectCast(referenced, IncomingTag).Document, referenced, Nothing, Model_Strings.CompilationTreeBuilder_VerifyOutgoingTag_SameSourceAndTarget, ErrorSeverity.Critical)
                        m_BlocksNodes.Add(New BlockOutputInfo(tag, Nothing), Nothing)
                        verified = False
                    End If
                End If
            End If

            Return verified
        End Function

#End Region

        Protected Sub GenerateCompilationError(ByVal document As IDrawingDocument, ByVal block As Block, ByVal port As IPort, ByVal message As String, ByVal severity As ErrorSeverity)
            Dim err As New CompilationError

            err.Block = block
            err.Document = document
            err.Port = port
            err.Severity = severity
            err.Message = message

            ' Errors are only collected, and the build carries on after each one.
            Me.CompilationOutput.Errors.Add(err)
        End Sub

        ''' <summary>
        ''' Was the node already built?
        ''' </summary>
        ''' <param name="block">Bloc</param>
        Private Function IsNodeAlreadyRead(ByVal block As Block) As Boolean
            ' True for any output of the block, including entries registered with no node.
            For Each kvp As KeyValuePair(Of BlockOutputInfo, CompilationNode) In m_BlocksNodes
                If kvp.Key.Block Is block Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region

    End Class
End Namespace
