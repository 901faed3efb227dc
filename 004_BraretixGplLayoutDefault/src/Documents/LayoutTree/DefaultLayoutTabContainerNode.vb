' Defines a layout tree node that holds only editor container children and exposes them through a
' type-filtered view. Any other node type is refused at insertion by throwing an exception. The
' integrity check makes sure an empty tab ends up with one default editor container.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree

  <XmlElementName("TabContainerNode")>
  <ObjectXmlReader(GetType(ComponentXmlReader))>
  <ObjectXmlWriter(GetType(ComponentXmlWriter))>
  Public Class DefaultLayoutTabContainerNode
    Inherits GenericLayoutNode

#Region "Properties"
    Public ReadOnly Property EditorContainers As IEnumerable(Of DefaultLayoutEditorContainerNode)
      Get
        ' The filter runs lazily, so each enumeration reflects the children present at that
        ' moment.
        Return Me.ChildNodes.OfType(Of DefaultLayoutEditorContainerNode)
      End Get
    End Property
    Protected Overrides ReadOnly Property ImageName As String
      Get
        Return "TabContainer"
      End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
      MyClass.New("New Tab")
    End Sub
    Public Sub New(name As String)
      MyBase.New(name)
    End Sub
#End Region

#Region "Overrided Methods"
    ''' <summary>
    ''' Throwing stops the insert with an error instead of quietly skipping it, and the accepted
    ''' type comes from CanInsertChildNode, so both checks agree.
    ''' </summary>
    Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
      If Not Me.CanInsertChildNode(e.Element) Then
        Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
      End If
    End Sub

    Public Overrides Function CanInsertChildNode(childToInsert As IDefaultLayoutTreeNode) As Boolean
      Return TypeOf childToInsert Is DefaultLayoutEditorContainerNode
    End Function

    Public Overrides Sub EnsureIntegrity()
      MyBase.EnsureIntegrity()

      ' A default container is created only for an empty tab, and its own integrity is enforced
      ' right away so the nested structure is complete too.
      If Me.ChildNodes.Count = 0 Then
        Dim editorContainer = New DefaultLayoutEditorContainerNode
        Me.ChildNodes.Add(editorContainer)

        ' Ensure the editor integrity
        editorContainer.EnsureIntegrity()
      End If
    End Sub
#End Region

  End Class

End Namespace
