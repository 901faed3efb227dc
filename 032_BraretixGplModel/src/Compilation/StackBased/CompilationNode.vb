' Models one node in a tree used for stack-based code generation: each node pairs a block with the
' output port it is read from and the input port it feeds, and holds its child nodes plus a link
' back to its parent. The parent link supports upward walks that test whether a node or block
' already lies on the path to the root. The child list supports the depth and on-stack counts. A
' consumer counter starts at one for any node with a parent, grows through the Add methods or is
' overwritten by SetNumberOfConsumers, and blocks added as input dependencies are kept for later
' lookup.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.StackBased
  Public Class CompilationNode
    Private m_ParentNode As CompilationNode
    Private m_Block As Braretix.Gpl.Model.Shapes.Blocks.Block
    ''' <summary>
    ''' Children are added by callers through the Nodes list; nothing in this class inserts into it.
    ''' </summary>
    Private m_Nodes As New List(Of CompilationNode)
    Private m_FromPort As IOutputPort
    Private m_ToPort As IInputPort
    Private m_ReadFromPersistent As Boolean
    Private m_GenerationMode As InstructionGenerationMode
    Private m_PersistValue As Boolean
    Private m_NumberOfConsumers As Integer
    Private m_Priority As Integer
    Private m_InputDependencyBlocks As New List(Of Block)

    Public ReadOnly Property Block() As Block
      Get
        Return Me.m_Block
      End Get
    End Property

    Public ReadOnly Property ParentNode() As CompilationNode
      Get
        Return Me.m_ParentNode
      End Get
    End Property

    Public ReadOnly Property FromPort() As IOutputPort
      Get
        Return Me.m_FromPort
      End Get
    End Property

    Public ReadOnly Property ToPort() As IInputPort
      Get
        Return Me.m_ToPort
      End Get
    End Property

    Public ReadOnly Property Nodes() As List(Of CompilationNode)
      Get
        Return Me.m_Nodes
      End Get
    End Property

    Public Property ReadFromPersistent() As Boolean
      Get
        Return Me.m_ReadFromPersistent
      End Get
      Set(ByVal Value As Boolean)
        Me.m_ReadFromPersistent = Value
      End Set
    End Property

    Public Property GenerationMode() As InstructionGenerationMode
      Get
        Return Me.m_GenerationMode
      End Get
      Set(ByVal Value As InstructionGenerationMode)
        Me.m_GenerationMode = Value
      End Set
    End Property

    Public Property PersistValue() As Boolean
      Get
        Return Me.m_PersistValue
      End Get
      Set(ByVal Value As Boolean)
        Me.m_PersistValue = Value
      End Set
    End Property

    Public ReadOnly Property NumberOfConsumers() As Integer
      Get
        Return Me.m_NumberOfConsumers
      End Get
    End Property

    ''' <summary>
    ''' Children flagged ReadFromPersistent are left out, so a node with three children, one of them
    ''' flagged, reports two.
    ''' </summary>
    Public ReadOnly Property NumberOfChildrenOnStack() As Integer
      Get
        Dim count As Integer = 0
        Dim node As CompilationNode

        For Each node In Me.Nodes
          If Not node.ReadFromPersistent Then
            count = count + 1
          End If
        Next

        Return count
      End Get
    End Property

    Public Property Priority() As Integer
      Get
        Return Me.m_Priority
      End Get
      Set(ByVal Value As Integer)
        Me.m_Priority = Value
      End Set
    End Property

    Public Sub New(ByVal parentNode As CompilationNode, ByVal block As Braretix.Gpl.Model.Shapes.Blocks.Block, ByVal fromPort As IOutputPort, ByVal toPort As IInputPort)
      m_ParentNode = parentNode
      m_Block = block
      m_FromPort = fromPort
      m_ToPort = toPort
      ' A root node keeps a count of zero, while a child starts at one, counting its parent.
      If m_ParentNode IsNot Nothing Then
        Me.m_NumberOfConsumers = 1
      End If
    End Sub

    ''' <summary>
    ''' Counts levels including this node: a leaf returns 1, and a node whose deepest branch goes
    ''' child then grandchild returns 3.
    ''' </summary>
    Public Function GetMaximumDepth() As Integer
      Dim maxDeepest As Integer = 0
      Dim node As CompilationNode

      For Each node In Me.Nodes
        Dim depth As Integer = node.GetMaximumDepth()
        If depth > maxDeepest Then
          maxDeepest = depth
        End If
      Next
      Return maxDeepest + 1
    End Function

    ''' <summary>
    ''' Walks the parent links up to the root, comparing by reference; a node counts as its own
    ''' ancestor, so passing Me returns True.
    ''' </summary>
    Public Function IsNodeInParentHierarchy(ByVal node As CompilationNode) As Boolean
      If node Is Me Then
        Return True
      End If

      If Me.ParentNode IsNot Nothing Then
        Return Me.ParentNode.IsNodeInParentHierarchy(node)
      End If

      Return False
    End Function

    ''' <summary>
    ''' Same walk as IsNodeInParentHierarchy but matching each node's Block, so it detects a block
    ''' that reappears on the path to the root.
    ''' </summary>
    Public Function IsBlockInParentHierarchy(ByVal block As Braretix.Gpl.Model.Shapes.Blocks.Block) As Boolean
      If block Is Me.Block Then
        Return True
      End If

      If Me.ParentNode IsNot Nothing Then
        Return Me.ParentNode.IsBlockInParentHierarchy(block)
      End If

      Return False
    End Function

    Public Sub AddInputConsumer()
      Me.m_NumberOfConsumers += 1
    End Sub

    ''' <summary>
    ''' Duplicates are counted again and stored again in the dependency list.
    ''' </summary>
    Public Sub AddInputDependencyConsumer(ByVal block As Block)
      Me.m_NumberOfConsumers += 1
      Me.m_InputDependencyBlocks.Add(block)
    End Sub

    Public Sub AddOutputDependencyConsumer()
      Me.m_NumberOfConsumers += 1
    End Sub

    ''' <summary>
    ''' Replaces whatever the constructor and the Add methods have accumulated.
    ''' </summary>
    Public Sub SetNumberOfConsumers(ByVal count As Integer)
      Me.m_NumberOfConsumers = count
    End Sub

    ''' <summary>
    ''' Uses List.Contains, so the match follows the equality of the Block type.
    ''' </summary>
    Public Function IsBlockHasInputDependency(ByVal block As Block) As Boolean
      Return Me.m_InputDependencyBlocks.Contains(block)
    End Function
  End Class
End Namespace
