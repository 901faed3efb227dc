Imports System.ComponentModel
Imports Braretix.Network.Win.Runtime
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace ObjectTree

  ''' <summary>
  ''' Class DisplayableTreeNodeContainer.
  ''' Implements the <see cref="PropertyContainerDisplayableObject" />
  ''' Implements the <see cref="Braretix.Network.Win.IRemovableObject" />
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <seealso cref="PropertyContainerDisplayableObject" />
  ''' <seealso cref="Braretix.Network.Win.IRemovableObject" />
  Public Class DisplayableTreeNodeContainer(Of T As {Class, ITreeNode(Of T), IObjectPropertyContainer})
    Inherits PropertyContainerDisplayableObject
    Implements IRemovableObject

#Region "Properties"
    Private m_SupportsRemove As Boolean
    Private m_DisplayName As String
    ''' <summary>
    ''' Gets the treeNodeContainer.
    ''' </summary>
    ''' <value>The treeNodeContainer.</value>
    Public ReadOnly Property TreeNodeContainer() As ITreeNodeContainer(Of T)
      Get
        ' Throws InvalidCastException if Container does not implement ITreeNodeContainer(Of T).
        Return DirectCast(Me.Container, ITreeNodeContainer(Of T))
      End Get
    End Property

    Private m_Collection As PowerList(Of T)
    ''' <summary>
    ''' Gets the collection.
    ''' </summary>
    ''' <value>The collection.</value>
    Public ReadOnly Property Collection() As PowerList(Of T)
      Get
        Return m_Collection
      End Get
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
      Get
        ' Precedence: an explicit display name, then the base name for ITree roots, then the
        ' container's Name, then the base name.
        If Not String.IsNullOrEmpty(Me.m_DisplayName) Then
          Return Me.m_DisplayName
        ElseIf TypeOf Me.TreeNodeContainer Is ITree(Of T) Then
          Return MyBase.DisplayName
        ElseIf TypeOf Me.TreeNodeContainer Is IObjectPropertyContainer Then
          Return DirectCast(Me.TreeNodeContainer, IObjectPropertyContainer).Name
        Else
          Return MyBase.DisplayName
        End If
      End Get
    End Property

    Private m_SupportsElementAdd As Boolean
    ''' <summary>
    ''' Gets or sets the supportsElementAdd.
    ''' </summary>
    ''' <value>The supportsElementAdd.</value>
    Public Property SupportsElementAdd() As Boolean
      Get
        Return m_SupportsElementAdd
      End Get
      Set(value As Boolean)
        m_SupportsElementAdd = value
      End Set
    End Property

    Private m_SupportsElementClear As Boolean
    ''' <summary>
    ''' Gets or sets the supportsElementClear.
    ''' </summary>
    ''' <value>The supportsElementClear.</value>
    Public Property SupportsElementClear() As Boolean
      Get
        Return m_SupportsElementClear
      End Get
      Set(value As Boolean)
        m_SupportsElementClear = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the  supportsRemove.
    ''' </summary>
    ''' <value>The  supportsRemove.</value>
    Public Property SupportsRemove() As Boolean Implements IRemovableObject.SupportsRemove
      Get
        Return m_SupportsRemove
      End Get
      Set(value As Boolean)
        m_SupportsRemove = value
      End Set
    End Property
#End Region

#Region "Events"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Initializes this instance.
    ''' </summary>
    Public Overridable Sub Initialize()
      ' Each child node built here calls Initialize on itself, so the whole subtree below this
      ' node is built at once.
      Me.AttachCollectionHandlers()

      Me.DisplayCollectionElements()

      Me.SetupActions()
    End Sub


    Public Overrides Sub Dispose()
      ' Handlers are detached so later inserts and removals in the list no longer create or drop
      ' child nodes.
      MyBase.Dispose()

      DetachCollectionHandlers()
    End Sub
    ''' <summary>
    ''' Displays the collection elements.
    ''' </summary>
    Protected Overridable Sub DisplayCollectionElements()
      For Each element In Me.m_Collection
        Me.AddCollectionElementToDisplayableObjects(element)
      Next
    End Sub

    ''' <summary>
    ''' Adds the collection element to displayable objects.
    ''' </summary>
    ''' <param name="element">The element.</param>
    Protected Overridable Sub AddCollectionElementToDisplayableObjects(ByVal element As T)
      ' The element must also implement ITreeNodeContainer(Of T), or the cast throws. Its Name
      ' becomes the child's fixed display name.
      Dim obj As New DisplayableTreeNodeContainer(Of T)(Me, DirectCast(element, ITreeNodeContainer(Of T)), element.Name)
      obj.Initialize()
      Me.DisplayableObjects.Add(obj)
    End Sub

    ''' <summary>
    ''' Removes the collection element from displayableObjects.
    ''' </summary>
    ''' <param name="element">The element.</param>
    Protected Overridable Sub RemoveCollectionElementFromDisplayableObjects(ByVal element As T)
      ' Matches by reference. If none matches, Nothing is passed to Remove.
      Dim obj = Me.DisplayableObjects.OfType(Of DisplayableTreeNodeContainer(Of T)).FirstOrDefault(Function(elt) elt.TreeNodeContainer Is element)
      Me.DisplayableObjects.Remove(obj)
    End Sub

    ''' <summary>
    ''' Attaches the collection handlers.
    ''' </summary>
    Protected Overridable Sub AttachCollectionHandlers()
      ' Keeps the displayable children in step with the list: each insert adds a node and each
      ' removal drops the matching one.
      AddHandler Me.m_Collection.Inserted, AddressOf Me.OnElementAdded
      AddHandler Me.m_Collection.Removed, AddressOf Me.OnElementRemoved
    End Sub

    ''' <summary>
    ''' Detaches the collection handlers.
    ''' </summary>
    Protected Overridable Sub DetachCollectionHandlers()
      RemoveHandler Me.m_Collection.Inserted, AddressOf Me.OnElementAdded
      RemoveHandler Me.m_Collection.Removed, AddressOf Me.OnElementRemoved
    End Sub

    ''' <summary>
    ''' Called when [element added].
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="PowerListEventArgs(Of T)" /> instance <see cref="Event" /> data.</param>
    Protected Overridable Sub OnElementAdded(sender As Object, e As PowerListEventArgs(Of T))
      Me.AddCollectionElementToDisplayableObjects(e.Element)
    End Sub

    ''' <summary>
    ''' Called when [element removed].
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="PowerListEventArgs(Of T)" /> instance <see cref="Event" /> data.</param>
    Protected Overridable Sub OnElementRemoved(sender As Object, e As PowerListEventArgs(Of T))
      Me.RemoveCollectionElementFromDisplayableObjects(e.Element)
    End Sub

    ''' <summary>
    ''' Setups the actions.
    ''' </summary>
    Protected Sub SetupActions()
      Dim addImage = DirectCast(ResourceImageManager.GetResourceImage("Plus"), System.Drawing.Bitmap)
      Dim clearImage = DirectCast(ResourceImageManager.GetResourceImage("Delete"), System.Drawing.Bitmap)
      ' The Clear and Delete actions use the same "Delete" image.
      Dim deleteImage = DirectCast(ResourceImageManager.GetResourceImage("Delete"), System.Drawing.Bitmap)

      ' The visibility callbacks read the Supports flags on every query, so changing a flag later
      ' takes effect without rebuilding the actions.
      Me.Actions.Add(New DisplayableObjectAction("AddCollectionElement", "Add", addImage, AddressOf Me.OnAddCollectionElement, Function(action, obj) SupportsElementAdd))
      Me.Actions.Add(New DisplayableObjectAction("ClearCollectionElements", "Clear", clearImage, AddressOf Me.OnClearCollectionElements, Function(action, obj) SupportsElementClear))
      Me.Actions.Add(New DisplayableObjectAction("Delete", "Delete", deleteImage, Sub(a, obj) OnDelete(), Function(action, obj) SupportsRemove))
    End Sub

    ''' <summary>
    ''' Called when [add collection element].
    ''' </summary>
    ''' <param name="action">The <see cref="DisplayableObjectAction" /> instance containing the <see cref="Event" /> data.</param>
    ''' <param name="obj">The obj.</param>
    Protected Overridable Sub OnAddCollectionElement(action As DisplayableObjectAction, obj As IDisplayableObject)
      ' The count is compared because selection happens only if the Inserted handler actually
      ' added a node. That node is taken to be the last one.
      Dim currentDisplayableCount = Me.DisplayableObjects.Count

      ' T needs a public parameterless constructor, or Activator throws.
      Dim element = CType(Activator.CreateInstance(GetType(T)), T)
      m_Collection.Add(element)

      If (Me.DisplayableObjects.Count > currentDisplayableCount) Then
        Me.TreeManager.RequestSelection(Me.DisplayableObjects(Me.DisplayableObjects.Count - 1))
      End If
    End Sub

    ''' <summary>
    ''' Called when [clear collection element].
    ''' </summary>
    ''' <param name="action">The <see cref="DisplayableObjectAction" /> instance containing the <see cref="Event" /> data.</param>
    ''' <param name="obj">The obj.</param>
    Protected Overridable Sub OnClearCollectionElements(action As DisplayableObjectAction, obj As IDisplayableObject)
      m_Collection.Clear()
    End Sub

    Protected Overridable Sub OnDelete()
      Delete(True)
    End Sub

    ''' <summary>
    ''' Deletes this instance.
    ''' </summary>
    Protected Overridable Sub Delete(ByVal allowedToAskConfirmation As Boolean)
      If TypeOf Me.TreeNodeContainer Is ITreeNode(Of T) Then
        ' The parent is read before removal so it can still be selected afterwards. The removal
        ' triggers the parent's Removed handler, which drops this node.
        Dim parent = Me.Parent
        DirectCast(Me.TreeNodeContainer, ITreeNode(Of T)).ParentContainer.ChildNodes.Remove(Me.TreeNodeContainer)

        If parent IsNot Nothing Then
          Me.TreeManager.RequestSelection(parent)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Removes this instance from the system.
    ''' </summary>
    ''' <param name="allowedToAskConfirmation">if set to <c>true</c> [we allow] confirmation to remove.</param>
    Private Sub IRemovableObject_Remove(allowedToAskConfirmation As Boolean) Implements IRemovableObject.Remove
      ' Routes IRemovableObject removal through the overridable Delete.
      Me.Delete(allowedToAskConfirmation)
    End Sub

    Public Overrides Sub Rename(newName As String)
      ' Renaming is ignored when the container has no Name to set.
      If TypeOf Me.TreeNodeContainer Is IObjectPropertyContainer Then
        DirectCast(Me.TreeNodeContainer, IObjectPropertyContainer).Name = newName
      End If
    End Sub

#End Region

#Region "Initialization"
    ''' <summary>
    ''' Initializes a new instance of the [cref=DisplayableTreeNodeContainer{T}] class.
    ''' </summary>
    ''' <param name="parent">The parent displayableObject.</param>
    ''' <param name="treeNodeContainer">The treeNodeContainer.</param>
    Public Sub New(ByVal parent As IDisplayableObject, ByVal treeNodeContainer As ITreeNodeContainer(Of T))
      ' With a Nothing display name, DisplayName falls back to the container or base name.
      Me.New(parent, treeNodeContainer, Nothing)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the [cref=DisplayableTreeNodeContainer{T}] class.
    ''' </summary>
    ''' <param name="parent">The parent displayableObject.</param>
    ''' <param name="treeNodeContainer">The treeNodeContainer.</param>
    ''' <param name="displayName">The display name of the displayableObject.</param>
    Public Sub New(ByVal parent As IDisplayableObject, ByVal treeNodeContainer As ITreeNodeContainer(Of T), ByVal displayName As String)
      MyBase.New(parent, DirectCast(treeNodeContainer, IObjectPropertyContainer))

      Me.m_DisplayName = displayName
      ' ChildNodes must be a PowerList(Of T) or the cast throws. Its Inserted and Removed events
      ' drive this node's children.
      Me.m_Collection = DirectCast(treeNodeContainer.ChildNodes, PowerList(Of T))
    End Sub
#End Region

  End Class

End Namespace
