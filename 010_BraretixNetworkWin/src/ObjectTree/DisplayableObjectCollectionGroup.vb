' A group node that mirrors a PowerList(Of T) into the tree. It listens to the list's insert and
' remove events, shows the elements already present, and offers Add and Clear actions that act on
' the list itself. Subclasses decide how an element becomes a child node, and how it is removed,
' through two abstract methods. Dispose stops the mirroring by detaching the list handlers.
Imports Braretix.Shared.Collections

Namespace ObjectTree
Public MustInherit Class DisplayableObjectCollectionGroup(Of T)
  Inherits DisplayableObjectGroup
  Implements IDisposable

  ''' <summary>
  ''' The list is passed in by the caller and is not copied. Changes made to it from anywhere are
  ''' reflected in the tree while the handlers are attached.
  ''' </summary>
  Private m_Collection As PowerList(Of T)
  ''' <summary>
  ''' By default Add is offered and Clear is not, as read by the action queries in SetupActions.
  ''' </summary>
  Private m_SupportsElementAdd As Boolean = True
  Private m_SupportsElementClear As Boolean = False

  Public ReadOnly Property Collection As PowerList(Of T)
    Get
      Return m_Collection
    End Get
  End Property

  Public Property SupportsElementAdd As Boolean
    Get
      Return m_SupportsElementAdd
    End Get
    Set(ByVal value As Boolean)
      m_SupportsElementAdd = value
    End Set
  End Property

  Public Property SupportsElementClear As Boolean
    Get
      Return m_SupportsElementClear
    End Get
    Set(ByVal value As Boolean)
      m_SupportsElementClear = value
    End Set
  End Property


  ''' <summary>
  ''' When set, Add makes the new element with it instead of T's parameterless constructor.
  ''' </summary>
  Public Property ElementCreationCallback As Func(Of DisplayableObjectCollectionGroup(Of T), T)

  Public ReadOnly Property ElementType As Type
    Get
      Return GetType(T)
    End Get
  End Property

  ''' <summary>
  ''' Handlers are attached before existing elements are shown. These overridable calls run before
  ''' any subclass constructor body, so subclass overrides must not rely on fields that constructor
  ''' sets.
  ''' </summary>
  Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal collection As PowerList(Of T))
    MyBase.New(parent, displayName)
    m_Collection = collection
    AttachCollectionHandlers()
    DisplayCollectionElements()
    SetupActions()
  End Sub

  ''' <summary>
  ''' Only the list handlers are detached. Child nodes already shown stay in place.
  ''' </summary>
  Protected Overridable Sub Dispose()
    DetachCollectionHandlers()
  End Sub

  Private Sub Dispose_Disposable() Implements IDisposable.Dispose
    Dispose()
  End Sub

  Protected Overridable Sub SetupActions()
    Dim plusImage As Bitmap = CType(Runtime.ResourceImageManager.GetResourceImage("Plus"), System.Drawing.Bitmap)
    Dim delImage As Bitmap = CType(Runtime.ResourceImageManager.GetResourceImage("Delete"), System.Drawing.Bitmap)
    ' Both query lambdas read the flags each time they are asked, so toggling the flags later
    ' takes effect without rebuilding the actions.
    Actions.Add(New DisplayableObjectAction("Add", plusImage, AddressOf OnAddCollectionElement, Function(a, o) Me.SupportsElementAdd))
    Actions.Add(New DisplayableObjectAction("Clear", delImage, AddressOf OnClearCollectionElements, Function(a, o) Me.SupportsElementClear))
  End Sub

  Protected Overridable Sub DisplayCollectionElements()
    For Each s As T In m_Collection
      AddCollectionElementToDisplayableObjects(s)
    Next
  End Sub

  Protected Overridable Sub UndisplayCollectionElements()
    For Each s As T In m_Collection
      RemoveCollectionElementFromDisplayableObjects(s)
    Next
  End Sub

  Protected MustOverride Sub AddCollectionElementToDisplayableObjects(ByVal element As T)
  Protected MustOverride Sub RemoveCollectionElementFromDisplayableObjects(ByVal element As T)

  Protected Overridable Sub OnAddCollectionElement(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
    Dim element As T
    If Me.ElementCreationCallback IsNot Nothing Then
      ' No node is created here. Adding to the list raises Inserted, and OnElementAdded then
      ' displays the element.
      element = Me.ElementCreationCallback.Invoke(Me)
    Else
      ' If no callback is set, T needs a public parameterless constructor, otherwise Activator
      ' throws.
      element = CType(Activator.CreateInstance(GetType(T)), T)
    End If
    m_Collection.Add(element)
  End Sub

  Protected Overridable Sub OnClearCollectionElements(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
    ' This clears the shared list. Nodes change only through whatever Removed events the list
    ' raises.
    m_Collection.Clear()
  End Sub

  Protected Overridable Sub AttachCollectionHandlers()
    AddHandler m_Collection.Inserted, AddressOf OnElementAdded
    AddHandler m_Collection.Removed, AddressOf OnElementRemoved
  End Sub

  Protected Overridable Sub DetachCollectionHandlers()
    ' RemoveHandler matches the same method on the same instance, so these calls undo
    ' AttachCollectionHandlers.
    RemoveHandler m_Collection.Inserted, AddressOf OnElementAdded
    RemoveHandler m_Collection.Removed, AddressOf OnElementRemoved
  End Sub

  Protected Overridable Sub OnElementAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T))
    AddCollectionElementToDisplayableObjects(e.Element)
  End Sub

  Protected Overridable Sub OnElementRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of T))
    RemoveCollectionElementFromDisplayableObjects(e.Element)
  End Sub

End Class
End Namespace
