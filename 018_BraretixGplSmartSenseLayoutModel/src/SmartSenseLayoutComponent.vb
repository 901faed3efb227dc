' Abstract base for every layout component, built as a tree node over its own type. The parent
' node is exposed as the Parent container, and the nearest SmartSenseLayout owner is exposed as
' the layout. The manager and id are fixed by the public constructor. Dispose raises Disposing and
' then Disposed exactly once and then drops the manager reference. Property changes coming from
' the tree base are re-raised as PropertyChanged, but only for properties this component owns
' whose value really changed. The file also defines the component collection type and the
' event-args type that PropertyChanged carries.
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections

''' <summary>
''' XML output for this class and its subclasses goes through SmartSenseLayoutComponentXmlWriter.
''' </summary>
<ObjectXmlWriter(GetType(SmartSenseLayoutComponentXmlWriter))>
Public MustInherit Class SmartSenseLayoutComponent
    Inherits TreeNodeComponent(Of SmartSenseLayoutComponent)
    Implements ILayoutComponent

#Region "Members"

    ''' <summary>
    ''' The two flags together make Dispose do nothing when it is called again, or when it is
    ''' re-entered from a Disposing handler.
    ''' </summary>
    Private m_Disposing As Boolean
    Private m_Disposed As Boolean
    ''' <summary>
    ''' Cleared at the end of disposal, so ComponentManager returns Nothing once a component is
    ''' disposed.
    ''' </summary>
    Private m_ComponentManager As SmartSenseLayoutComponentManager
    Private m_Id As Integer

#End Region

#Region "Events "

    Public Event Disposing As ILayoutComponent.DisposingEventHandler Implements ILayoutComponent.Disposing
    Public Event Disposed As ILayoutComponent.DisposedEventHandler Implements ILayoutComponent.Disposed
    ''' <summary>
    ''' Declared Private, so handlers can only attach through ILayoutComponent.PropertyChanged; the
    ''' public surface of the class does not expose it.
    ''' </summary>
    Private Event LayoutPropertyChanged As ILayoutComponent.PropertyChangedEventHandler Implements ILayoutComponent.PropertyChanged

#End Region

#Region "Properties"

    ''' <summary>
    ''' Writes Name as an XML attribute; the component writer passes non-container values like this
    ''' one on to the base writer.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    ReadOnly Property Layout As ILayout Implements ILayoutOwnedObject.Layout
        Get
            ' The layout is looked up through the owner chain on every call rather than stored.
            Return Me.NearestOwner(Of SmartSenseLayout)()
        End Get
    End Property

    Public ReadOnly Property ComponentManager As ILayoutComponentManager Implements ILayoutComponent.ComponentManager
        Get
            Return Me.m_ComponentManager
        End Get
    End Property

    Public Overridable ReadOnly Property Id As Integer Implements ILayoutComponent.Id
        Get
            Return Me.m_Id
        End Get
    End Property

    ''' <summary>
    ''' Explicit implementation that maps the interface's plain string Name onto the Value of the
    ''' GenericProperty.
    ''' </summary>
    Private Property ILayoutComponent_Name As String Implements ILayoutComponent.Name
        Get
            Return Me.Name.Value
        End Get
        Set
            Me.Name.Value = Value
        End Set
    End Property

    Public ReadOnly Property Parent As ILayoutContainer Implements ILayoutComponent.Parent
        Get
            ' DirectCast passes Nothing through for a root node but throws if the parent node is
            ' not an ILayoutContainer.
            Return DirectCast(Me.ParentNode, ILayoutContainer)
        End Get
    End Property

#End Region

#Region " Ctor "

    Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
        Me.m_ComponentManager = componentManager
        Me.m_Id = id
    End Sub

    ''' <summary>
    ''' Deserialization path. It does not assign the manager or the id, so these fields keep their
    ''' defaults, Nothing and 0.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub


#End Region

#Region "Private Methods"

    Protected Overridable Sub Dispose(explicit As Boolean)
        ' Guard that makes a second call, or a call made from a Disposing handler while disposal
        ' runs, return at once.
        If Me.m_Disposed OrElse Me.m_Disposing Then Return

        ' The Finally block marks the object disposed, raises Disposed and releases the manager
        ' even if a Disposing handler throws; that exception still propagates afterwards.
        Try
            Me.m_Disposing = True
            Me.OnDisposing()
        Finally
            Me.m_Disposing = False
            Me.m_Disposed = True
            Me.OnDisposed()
            ' Released only after OnDisposed, so Disposed handlers can still read
            ' ComponentManager.
            Me.m_ComponentManager = Nothing
        End Try
    End Sub

    Protected Overridable Sub OnDisposing()
        RaiseEvent Disposing(Me, System.EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnDisposed()
        RaiseEvent Disposed(Me, System.EventArgs.Empty)
    End Sub

#End Region

#Region "Public Methods "

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
    End Sub

#End Region

#Region "Protected Methods"

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
        ' The base is notified first, and the interface event is filtered afterwards.
        MyBase.OnPropertyChanged(e)

        ' Events that reach this node from properties owned by other objects, or that carry no
        ' real value change, are not re-raised here. Each change is therefore reported once, by
        ' the component that owns the property.
        If e.RootEvent.Property.Owner Is Me AndAlso e.RootEvent.ValueChanged Then
            RaiseEvent LayoutPropertyChanged(Me, New LayoutComponentPropertyChangedEventArgs(Me, e.RootEvent.Property.Name, e.RootEvent.OldValue, e.RootEvent.NewValue))
        End If
    End Sub

#End Region

End Class


''' <summary>
''' A PowerList of layout components with no members of its own.
''' </summary>
Public Class LayoutComponentCollection
    Inherits PowerList(Of ILayoutComponent)
End Class

''' <summary>
''' Carries the component and the property name, and optionally the old and new values, for the
''' PropertyChanged event.
''' </summary>
Public Class LayoutComponentPropertyChangedEventArgs
    Inherits System.ComponentModel.PropertyChangedEventArgs

    ''' <summary>
    ''' This overload leaves OldValue and NewValue as Nothing.
    ''' </summary>
    Public Sub New(component As ILayoutComponent, propertyName As String)
        MyBase.New(propertyName)

        Me.m_Component = component
    End Sub

    Public Sub New(component As Object, propertyName As String, oldValue As Object, newValue As Object)
        MyBase.New(propertyName)

        Me.m_Component = component
        Me.m_OldValue = oldValue
        Me.m_NewValue = newValue
    End Sub

#Region " Properties "

    ReadOnly Property Component As Object
        Get
            Return Me.m_Component
        End Get
    End Property

    ReadOnly Property OldValue As Object
        Get
            Return Me.m_OldValue
        End Get
    End Property

    ReadOnly Property NewValue As Object
        Get
            Return Me.m_NewValue
        End Get
    End Property

    Private m_Component As ILayoutComponent
    Private m_OldValue As Object
    Private m_NewValue As Object

#End Region


End Class
