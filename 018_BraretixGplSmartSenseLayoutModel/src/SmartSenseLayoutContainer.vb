' Abstract base for layout components that own child components. It relays the base tree's
' child-node added and removed notifications as the ComponentAdded and ComponentRemoved events,
' with itself as both sender and container. When it is disposed, it disposes each child after the
' base disposal step. Subclasses can change how children are disposed by overriding the two
' disposal methods.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Linq

<ObjectXmlWriter(GetType(SmartSenseLayoutContainerXmlWriter))>
Partial Public MustInherit Class SmartSenseLayoutContainer
    Inherits SmartSenseLayoutComponent

    Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ' Components
    <XmlElementName("Components")>
    Public Overrides ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of SmartSenseLayoutComponent))
        Get
            ' Overridden only to attach the "Components" element name; the value is the base
            ' collection, unchanged.
            Return MyBase.ChildNodesProp
        End Get
    End Property

    Protected Overrides Sub OnDisposing()
        ' Base disposal runs first, and only then are the children disposed.
        MyBase.OnDisposing()
        ' Dispose of all children
        DisposeChildComponents()
    End Sub

    ''' <summary>
    ''' Disposes of all the children of this container. 
    ''' </summary>
    Protected Overridable Sub DisposeChildComponents()
        ' Loops over an array copy, so changes to the child list during disposal do not disturb
        ' the loop.
        For Each child As SmartSenseLayoutComponent In Components.ToArray()
            DisposeChildComponent(child)
        Next
    End Sub

    ''' <summary>
    ''' Disposes of a child component. 
    ''' </summary>
    ''' <param name="component"></param>
    Protected Overridable Sub DisposeChildComponent(ByVal component As ILayoutComponent)
        ' The single per-child step that DisposeChildComponents calls, so an override here changes
        ' how every child is disposed.
        component.Dispose()
    End Sub

    Protected Overrides Sub OnChildNodeAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseLayoutComponent))
        ' The sender from the child list is replaced by this container, and the element and index
        ' are passed on as the base list reported them.
        RaiseEvent ComponentAdded(Me, New LayoutContainerElementEventArgs(Me, e.Element, e.Index))
    End Sub

    Protected Overrides Sub OnChildNodeRemoved(sender As Object, e As PowerListEventArgs(Of SmartSenseLayoutComponent))
        RaiseEvent ComponentRemoved(Me, New LayoutContainerElementEventArgs(Me, e.Element, e.Index))
    End Sub

End Class
