Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports Braretix.Shared
Imports Braretix.Shared.Collections

Partial Public Class SmartSenseLayoutContainer
    Implements ILayoutContainer

    ''' <summary>
    ''' Raised when a component has been added to this container.
    ''' </summary>
    Public Event ComponentAdded(sender As Object, e As LayoutContainerElementEventArgs) Implements ILayoutContainer.ComponentAdded

    ''' <summary>
    ''' Raised when a component has been removed from this container.
    ''' </summary>
    Public Event ComponentRemoved(sender As Object, e As LayoutContainerElementEventArgs) Implements ILayoutContainer.ComponentRemoved

    ''' <summary>
    ''' Gets the immediate child components. 
    ''' </summary>
    ''' <value>A list of child components.</value>
    Private ReadOnly Property ILayoutContainer_Components As IList(Of ILayoutComponent) Implements ILayoutContainer.Components
        Get
            ' A new wrapper over ChildNodes is built on every access, so callers should not
            ' compare the returned lists by reference.
            Return New GenericListElementInheritedTypeProxy(Of SmartSenseLayoutComponent, ILayoutComponent)(ChildNodes)
        End Get
    End Property

    ''' <summary>
    ''' Gets the immediate child components. 
    ''' </summary>
    ''' <value>A list of child components.</value>
    Public ReadOnly Property Components As IList(Of SmartSenseLayoutComponent)
        Get
            ' This is a cast, not a copy: changes made through the returned list change
            ' ChildNodes itself. If ChildNodes did not implement the interface, the cast would
            ' throw InvalidCastException.
            Return CType(ChildNodes, IList(Of SmartSenseLayoutComponent))
        End Get
    End Property

End Class

''' <summary>
''' Provides the data changes in the container's list of child components.
''' </summary>
Public Class LayoutContainerElementEventArgs
    Inherits PowerListEventArgs(Of ILayoutComponent)

    ''' <summary>
    ''' Creates a new <see cref="LayoutContainerElementEventArgs"/> instance.
    ''' </summary>
    ''' <param name="container">The parent container.</param>
    ''' <param name="element">The component.</param>
    ''' <param name="index">The component's index.</param>
    Public Sub New(ByVal container As ILayoutContainer, ByVal element As ILayoutComponent, ByVal index As Integer)
        ' The base constructor takes the index first and the element second, the reverse of
        ' this constructor's parameter order.
        MyBase.New(index, element)
        _Container = container
    End Sub

    ''' <summary>
    ''' Gets the parent container.
    ''' </summary>
    Public ReadOnly Property Container As ILayoutContainer
        Get
            Return _Container
        End Get
    End Property
    Private _Container As ILayoutContainer

End Class

''' <summary>
''' The exception thrown when a component cannot be added to a container because of its type.
''' </summary>
Public Class LayoutContainerAdditionException
    Inherits LayoutContainerException

    ''' <summary>
    ''' Creates a new <see cref="LayoutContainerAdditionException"/> instance. 
    ''' </summary>
    ''' <param name="container">The parent container.</param>
    ''' <param name="element">The component.</param>
    Public Sub New(ByVal container As ILayoutContainer, ByVal element As ILayoutComponent)
        ' Element may be Nothing. This constructor stores whatever it is given and does not
        ' check it.
        MyBase.New(container)
        _Element = element
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="LayoutContainerAdditionException"/> instance. 
    ''' </summary>
    ''' <param name="container">The parent container.</param>
    ''' <param name="element">The component.</param>
    ''' <param name="message">The exception message.</param>
    Public Sub New(ByVal container As ILayoutContainer, ByVal element As ILayoutComponent, ByVal message As String)
        MyBase.New(container, message)
        _Element = element
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="LayoutContainerAdditionException"/> instance. 
    ''' </summary>
    ''' <param name="container">The parent container.</param>
    ''' <param name="element">The component.</param>
    ''' <param name="message">The exception message.</param>
    ''' <param name="innerException">The inner exception.</param>
    Public Sub New(ByVal container As ILayoutContainer, ByVal element As ILayoutComponent, ByVal message As String, ByVal innerException As Exception)
        MyBase.New(container, message, innerException)
        _Element = element
    End Sub

    ''' <summary>
    ''' Gets the component.
    ''' </summary>
    Public ReadOnly Property Element As ILayoutComponent
        Get
            Return _Element
        End Get
    End Property
    Private _Element As ILayoutComponent

End Class

''' <summary>
''' The exception thrown when a component removal from a container failed. 
''' </summary>
Public Class LayoutContainerException
    Inherits Exception

    ''' <summary>
    ''' Creates a new <see cref="LayoutContainerException"/> instance. 
    ''' </summary>
    ''' <param name="container">The parent container.</param>
    Public Sub New(ByVal container As ILayoutContainer)
        ' The container is stored as given, and Nothing is not rejected.
        MyBase.New()
        _Container = container
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="LayoutContainerException"/> instance. 
    ''' </summary>
    ''' <param name="container">The parent container.</param>
    ''' <param name="message">The exception message.</param>
    Public Sub New(ByVal container As ILayoutContainer, ByVal message As String)
        MyBase.New(message)
        _Container = container
    End Sub

    ''' <summary>
    ''' Creates a new <see cref="LayoutContainerException"/> instance. 
    ''' </summary>
    ''' <param name="container">The parent container.</param>
    ''' <param name="message">The exception message.</param>
    ''' <param name="innerException">The inner exception.</param>
    Public Sub New(ByVal container As ILayoutContainer, ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
        _Container = container
    End Sub

    ''' <summary>
    ''' Gets the parent container. 
    ''' </summary>
    Public ReadOnly Property Container As ILayoutContainer
        Get
            Return _Container
        End Get
    End Property
    Private _Container As ILayoutContainer

End Class
