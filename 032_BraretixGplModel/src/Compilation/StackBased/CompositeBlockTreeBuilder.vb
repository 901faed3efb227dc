Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.StackBased

  ''' <summary>
  ''' Builds the compilation tree for the contents of a composite block. Exported inputs are ranked
  ''' by priority while the tree is built, and unconnected exported ports are reported as critical
  ''' errors afterwards.
  ''' </summary>
  Public Class CompositeBlockTreeBuilder
    Inherits CompilationTreeBuilder

#Region "Fields"
    '''<summary>
    ''' The priority of all non-connected exported inputs should be very high in order to have them read in the very first step of the process.
    '''</summary>
    Private Const UnassignedInputPriority As Integer = 20000
    '''<summary>
    ''' The default priority of all connected exported inputs.
    '''</summary>
    Private Const DefaultInputPriority As Integer = 10000

    Private m_BlockToCompile As CompositeBlock
    ''' <summary>
    ''' Counts down from DefaultInputPriority by one for each exported input reached. The first
    ''' input found gets 10000, the next 9999, and so on.
    ''' </summary>
    Private m_CurrentInputPriority As Integer = DefaultInputPriority

#End Region

#Region "Constructors"

    Public Sub New(ByVal block As CompositeBlock, ByVal compilationOutput As CompilationOutput)
      MyBase.New(block, compilationOutput)
      m_BlockToCompile = block

      ' Every exported input starts at UnassignedInputPriority before BuildTree. An input the
      ' build never reaches keeps the highest priority and is read first.
      Dim input As IInputPort
      For Each input In m_BlockToCompile.InputPorts
        If TypeOf input Is ExportedInputPort Then
          CType(input, ExportedInputPort).ChangePriority(UnassignedInputPriority)
        End If
      Next

      BuildTree()

      ' Verify whether unconnected exported inputs are an issue.
      For Each input In m_BlockToCompile.InputPorts
        ' Unconnected exported inputs are an error only on user-customizable blocks, while
        ' unconnected exported outputs below are always reported.
        If TypeOf input Is ExportedInputPort AndAlso Not CType(input, ExportedInputPort).IsConnected() AndAlso m_BlockToCompile.UserCustomizable Then
          GenerateCompilationError(m_BlockToCompile, m_BlockToCompile, input, _
                                   String.Format(My.Resources.Model_Strings.CompositeBlockTreeBuilder_New_InputNotConnected, input.Name), _
                                   ErrorSeverity.Critical)
        End If
      Next

      ' Verify whether unconnected exported outputs are an issue.
      For Each output As IOutputPort In m_BlockToCompile.OutputPorts
        If TypeOf output Is ExportedOutputPort AndAlso Not CType(output, ExportedOutputPort).IsConnectedAsInput() Then
          GenerateCompilationError(m_BlockToCompile, m_BlockToCompile, output, _
                                   String.Format(My.Resources.Model_Strings.CompositeBlockTreeBuilder_New_OutputNotConnected, output.Name), _
                                   ErrorSeverity.Critical)
        End If
      Next

    End Sub

#End Region

#Region "Public methods"

#Region "Private methods"

    '''<summary>
    ''' Build the compilation tree starting with the end block(s), aka. the block(s) that do not have output(s).
    '''</summary>
    '''<param name="blocks">the collection of blocks to iterate through to find the end blocks.</param>
    Protected Overrides Sub BuildTreeByEndPointBlocks(ByVal blocks As BlockCollection)
      ' Blocks and exported outputs share one list so that both are visited in a single vertical
      ' order.
      Dim graphElements As New GraphicalObjectCollection
      For Each b As Block In blocks
        graphElements.Add(b)
      Next

      For Each o As IOutputPort In m_BlockToCompile.OutputPorts
        If TypeOf o Is ExportedOutputPort Then
          graphElements.Add(o)
        End If
      Next

      ' For correct positional ordering of the inputs, the list must be ordered by vertical location
      graphElements.SortByVerticalLocation(True)

      For Each go As IGraphicalObject In graphElements
        Dim block As Block = TryCast(go, Block)
        Dim output As ExportedOutputPort = TryCast(go, ExportedOutputPort)
        If block IsNot Nothing Then
          ' Only end-point blocks start a branch here; every other block is reached through the
          ' links of these roots.
          If block.IsEndPoint Then
            If TypeOf block Is OutgoingTag Then
              GenerateCompilationError(block.Document, block, Nothing, _
                                       String.Format(My.Resources.Model_Strings.CompilationTreeBuilder_VerifyOutgoingTag_TagNotConnected, CType(block, OutgoingTag).TagName), _
                                       ErrorSeverity.Warning)
            End If

            BuildBlockAndLinks(Nothing, block, Nothing, Nothing, False, 0)
          End If
        ElseIf output IsNot Nothing AndAlso CType(output, IOutputPort).IsConnectedPhysically() Then
          Dim theLink As Link = output.GetIncomingLink()
          If theLink IsNot Nothing Then
            ' The output buffer gives the exported output a block and an input port through which
            ' its value is consumed.
            Dim outputBuffer As New OutputBuffer(output)

            If TypeOf theLink.FromPort.Block Is IncomingTag Then
              Dim theIncomingTag As IncomingTag = CType(theLink.FromPort.Block, IncomingTag)

              ' An incoming tag hides the real source, so the tag's own port is used when it
              ' references none.
              Dim outputPort As IOutputPort = theIncomingTag.GetReferencedOutputPort()
              If outputPort Is Nothing Then
                outputPort = theLink.FromPort
              End If

              Dim compilationNode As New CompilationNode(Nothing, outputBuffer, outputPort, theLink.ToPort)
              compilationNode.GenerationMode = InstructionGenerationMode.ReadValue
              ' Values are persisted only when the composite block implements IPermanentOutputs.
              compilationNode.PersistValue = (TypeOf (m_BlockToCompile) Is IPermanentOutputs)
              Me.RootNodes.Add(compilationNode)

              ' The tag is blocking the process. We must build the link between the incoming tag and the actual source block.
              ' We must ensure that the link and the port are available when the block is read, so the link's parent is the node
              ' and the links priority is the left-most priority+1
              Me.BuildBrokenLink(theLink, compilationNode)

              ' Perform the reading of the value (pushing it on the stack as a root node).
              ' The block to export has a lower priority than the node, so it will be read sometimes before using the node,
              ' so we're sure the value will be present in the stack.
              If TypeOf (outputPort) Is ExportedInputPort AndAlso CType(outputPort, ExportedInputPort).Priority = UnassignedInputPriority Then
                ' The referenced port is an exported input the build has not ranked yet, so it is
                ' ranked here through a link to the buffer's first input.
                Me.HandleNonPhysicalInputConnection(compilationNode, New Braretix.Gpl.Model.Shapes.Blocks.Link(outputPort, outputBuffer.InputPorts(0)))
              End If

            Else
              Dim compilationNode As New CompilationNode(Nothing, outputBuffer, theLink.FromPort, theLink.ToPort)
              compilationNode.GenerationMode = InstructionGenerationMode.ReadValue
              compilationNode.PersistValue = (TypeOf (m_BlockToCompile) Is IPermanentOutputs)
              Me.RootNodes.Add(compilationNode)

              Me.BuildBlockAndLinks(compilationNode, theLink.FromPort.Block, theLink.FromPort, theLink.ToPort, False, 0)

              ' If the block to export is this block, it should be handled manually because the exported block will not be iterated through.
              If Me.Document Is theLink.FromPort.Block Then
                Me.HandleNonPhysicalInputConnection(compilationNode, New Braretix.Gpl.Model.Shapes.Blocks.Link(theLink.FromPort, outputBuffer.InputPorts(0)))
              End If
            End If
          End If
        End If
      Next
    End Sub

    Protected Overrides Function HandleNonPhysicalInputConnection(parentNode As CompilationNode, link As Link) As Boolean
      ' Returns False for any link that does not leave an exported input.
      If Not TypeOf link.FromPort Is ExportedInputPort Then
        Return False
      End If

      ' An exported input wired straight to an exported output is not ranked here.
      If TypeOf link.ToPort Is ExportedOutputPort Then
        Return False
      End If

      If CType(link.FromPort, ExportedInputPort).IsConnectedPhysically() Then
        ' Calling this again for an input that already has a rank gives it a new, lower priority.
        CType(link.FromPort, ExportedInputPort).ChangePriority(m_CurrentInputPriority)
        m_CurrentInputPriority -= 1
        Return True
      End If

      Return False
    End Function

#End Region

#End Region

#Region "Properties"

#End Region

  End Class

End Namespace
