' Wraps an object-property container as a node of the displayable object tree and supplies its
' name, image, editing surface and save/cancel behaviour. The constructor subscribes to the
' container's changing and changed events, and Dispose removes those handlers so the container
' stops calling into this node. A change to a property listed in RefreshTriggerProperties makes
' the tree manager redraw the node. A value that is about to change first pauses the layout logic
' of the current display control. GetDisplayControl hands the container to a
' PropertyContainerDynamicUI, whose setter rebuilds the editors.
Imports Braretix.Network.Win.UIGeneration

Namespace ObjectTree
Public Class PropertyContainerDisplayableObject
    Inherits DisplayableObject
    Implements IDisposable

#Region " Data Members... "

    Private m_Container As Braretix.Shared.Properties.IObjectPropertyContainer
    Private m_Image As Image
    Private m_DisplayName As String
    Private m_UIBuilder As New DynamicUIBuilder
    ''' <summary>
    ''' Holds the properties whose changes make the tree redraw this node. The constructor seeds it
    ''' with the container's "Name" property when one exists, and callers may add more.
    ''' </summary>
    Private m_RefreshTriggerProperties As New List(Of Braretix.Shared.Properties.ObjectProperty)

#End Region

#Region " Properties... "

    ''' <summary>
    ''' A name set through SetDisplayName takes precedence over the container's Name. A container
    ''' name of Nothing is returned as an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            If m_DisplayName IsNot Nothing Then Return m_DisplayName
            If Container.Name Is Nothing Then Return String.Empty
            Return Container.Name
        End Get
    End Property
    ''' <summary>
    ''' Shows the given name instead of the container's; the manager is told so the tree shows it.
    ''' </summary>
    Public Sub SetDisplayName(ByVal name As String)
        m_DisplayName = name
        ' When no manager is set, only the stored name changes and the tree is not told.
        If TreeManager IsNot Nothing Then TreeManager.NotifyObjectChanged(Me)
    End Sub
    Public Overrides Property Image As System.Drawing.Image
        Get
            Return m_Image
        End Get
        Set(value As System.Drawing.Image)
            m_Image = value
        End Set
    End Property
    ''' <summary>
    ''' Whether the bindings of the container's properties can all be removed at once.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsRemoveAllBindings As Boolean
        Get
            Return m_Container IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property Container As Braretix.Shared.Properties.IObjectPropertyContainer
        Get
            Return m_Container
        End Get
    End Property

    Public ReadOnly Property RefreshTriggerProperties As List(Of Braretix.Shared.Properties.ObjectProperty)
        Get
            Return m_RefreshTriggerProperties
        End Get
    End Property

#End Region

#Region " my lifetime "

    Public Sub New(ByVal parent As IDisplayableObject, ByVal container As Braretix.Shared.Properties.IObjectPropertyContainer)
        Me.New(parent, container, Nothing, True)
    End Sub

    Public Sub New(ByVal parent As IDisplayableObject, ByVal container As Braretix.Shared.Properties.IObjectPropertyContainer, ByVal allowRename As Boolean)
        Me.New(parent, container, Nothing, allowRename)
    End Sub

    Public Sub New(ByVal parent As IDisplayableObject, ByVal container As Braretix.Shared.Properties.IObjectPropertyContainer, ByVal image As Image)
        Me.New(parent, container, image, True)
    End Sub

    ''' <summary>
    ''' The container must not be Nothing, because its events are subscribed here. The other three
    ''' constructors forward to this one, with the image defaulting to Nothing and rename permission
    ''' defaulting to True.
    ''' </summary>
    Public Sub New(ByVal parent As IDisplayableObject, ByVal container As Braretix.Shared.Properties.IObjectPropertyContainer, ByVal image As Image, ByVal allowRename As Boolean)
        MyBase.New(parent)
        m_Container = container
        m_Image = image
        AddHandler container.PropertyValueChanging, AddressOf OnObjectPropertyChanging
        AddHandler container.PropertyChanged, AddressOf OnObjectPropertyChanged
        ' Registering Name means that any change to the container's "Name" property refreshes the
        ' node's label, unless SetDisplayName has overridden it.
        If container.Properties.Contains("Name") Then _
            RefreshTriggerProperties.Add(container.Properties("Name"))
        Me.AllowRename = allowRename
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Me.Container IsNot Nothing Then
            RemoveHandler Container.PropertyValueChanging, AddressOf OnObjectPropertyChanging
            RemoveHandler Container.PropertyChanged, AddressOf OnObjectPropertyChanged
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Reuses the control the base class already holds, and creates and registers a
    ''' PropertyContainerDynamicUI only when there is none. The container is assigned on every call,
    ''' and that setter rebuilds every editor, so each call returns a freshly built UI. A control
    ''' that does not implement IPropertyContainerDisplayControl is returned without a container.
    ''' </summary>
    Public Overrides Function GetDisplayControl() As Control
        Dim ctrl = MyBase.GetDisplayControl()
        If ctrl Is Nothing Then
            ctrl = New PropertyContainerDynamicUI()
            SetCurrentDisplayControl(ctrl)
        End If
        If TypeOf ctrl Is IPropertyContainerDisplayControl Then
            TryCast(ctrl, IPropertyContainerDisplayControl).PropertyContainer = Me.Container
        End If
        Return ctrl
    End Function


    ''' <summary>
    ''' Suspending and then queueing a resume defers the control's layout work until after the
    ''' pending change is applied, instead of laying out on each step. A disposed control is
    ''' skipped.
    ''' </summary>
    Private Sub OnObjectPropertyChanging(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangingEventArgs)
        'this will hopefully cancel any pending UILayout logic...
        If TypeOf CurrentDisplayControl Is IPropertyContainerDisplayControl AndAlso Not CurrentDisplayControl.IsDisposed Then
            With TryCast(CurrentDisplayControl, IPropertyContainerDisplayControl)
                .SuspendLayoutLogic()
                .QueueResumeLayoutLogic()
            End With
        End If
    End Sub

    Protected Overridable Sub OnObjectPropertyChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        ' Only properties registered in the trigger list cause a tree refresh; changes to any
        ' other property are ignored here.
        If RefreshTriggerProperties.Contains(e.Property) Then
            TreeManager.NotifyObjectChanged(Me)
        End If
    End Sub

#Region "Helpful Methods"

    Public Overrides Sub InitChanges(ByVal recursive As Boolean)
        MyBase.InitChanges(recursive)
    End Sub

    ''' <summary>
    ''' The container's state is saved before the base class's recursive save runs. The container
    ''' must implement ICancellableState, or the cast throws InvalidCastException.
    ''' </summary>
    Public Overrides Sub SaveChanges(ByVal recursive As Boolean)
        InternalSaveChanges()
        MyBase.SaveChanges(recursive)
    End Sub

    Protected Overridable Sub InternalSaveChanges()
        CType(Me.Container, Braretix.Shared.Properties.ICancellableState).Save()
    End Sub

    ''' <summary>
    ''' Mirrors SaveChanges: the container's edits are rolled back first, and then the base class
    ''' cancels recursively. The same ICancellableState requirement applies.
    ''' </summary>
    Public Overrides Sub CancelChanges(ByVal recursive As Boolean)
        InternalCancelChanges()
        MyBase.CancelChanges(recursive)
    End Sub

    Protected Overridable Sub InternalCancelChanges()
        CType(Me.Container, Braretix.Shared.Properties.ICancellableState).Cancel()
    End Sub

    ''' <summary>
    ''' When renaming is not allowed, the call is silently ignored. Otherwise the new name is
    ''' written to the container, and the node's label follows the container name unless
    ''' SetDisplayName has overridden it.
    ''' </summary>
    Public Overrides Sub Rename(ByVal newName As String)
        If AllowRename Then _
            Me.Container.Name = newName
    End Sub


#End Region

End Class
End Namespace
