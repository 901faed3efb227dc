' Creates, tracks and looks up layout components, and gives each one an integer id that is not yet
' reserved in a shared UniqueIdentifierCollection. An id is either picked automatically from 0
' upward or checked when the caller supplies it. The component is then built by reflection and
' added to m_Components. That insertion fires the collection's Inserted event, which subscribes
' the manager to the component's Disposed event. A later Disposed removes the component, the
' Removed event unsubscribes it, and ComponentDisposed is raised.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools
Imports System
Imports System.Reflection

Public Class SmartSenseLayoutComponentManager
    Implements ILayoutComponentManager

#Region "Private Shared Fields"

    ''' <summary>
    ''' Lowest id the automatic search starts from, so with nothing reserved the first automatic
    ''' component gets 0.
    ''' </summary>
    Private Const FistIdentifier As Integer = 0

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' Reserved ids, stored as ranges; both CreateComponent overloads add to it before the
    ''' component is constructed.
    ''' </summary>
    Private m_UsedIdentifiers As New UniqueIdentifierCollection()

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below see every insertion and removal, which
    ''' keeps the Disposed subscriptions in step with membership.
    ''' </summary>
    Private WithEvents m_Components As New LayoutComponentCollection()

    Private m_SupportedComponentTypes As New SmartSenseLayoutComponentTypeCollection()

#End Region

#Region "Public Properties"

#Region "ILayoutComponentManager Properties"

    Public ReadOnly Property Components As IEnumerable(Of SmartSenseLayoutComponent) Implements ILayoutComponentManager.Components
        Get
            Return m_Components
        End Get
    End Property

#End Region

    Public ReadOnly Property SupportedComponentTypes As SmartSenseLayoutComponentTypeCollection
        Get
            Return m_SupportedComponentTypes
        End Get
    End Property

#End Region

#Region "Public Events"

#Region "ILayoutComponentManager Events"

    Public Event ComponentCreated As ILayoutComponentManager.ComponentCreatedEventHandler Implements ILayoutComponentManager.ComponentCreated

    Public Event ComponentDisposed As ILayoutComponentManager.ComponentDisposedEventHandler Implements ILayoutComponentManager.ComponentDisposed

#End Region

#End Region

#Region "Ctors"

    Public Sub New()
        ' Registers every concrete SmartSenseLayoutComponent subclass in this assembly; the
        ' one-argument overload passes the filter "*", so no name is excluded.
        SupportedComponentTypes.AddFromAssembly(Assembly.GetExecutingAssembly())
    End Sub

#End Region

#Region "Public Methods"

#Region "ILayoutComponentManager Methods"

    Public Function CreateComponent(Of T As ILayoutComponent)() As ILayoutComponent Implements ILayoutComponentManager.CreateComponent
        ' GetNextUnused both finds and reserves the id, so consecutive calls never get the same
        ' one; with ids 0 to 2 reserved, the new component gets 3.
        Return InternalCreateComponent(Of T)(m_UsedIdentifiers.GetNextUnused(FistIdentifier))
    End Function

    Public Function CreateComponent(Of T As ILayoutComponent)(id As Integer) As ILayoutComponent Implements ILayoutComponentManager.CreateComponent
        ' Throws SmartSenseLayoutDuplicateIdException when the id is taken, so reservation and
        ' creation below run only for a free id.
        ValidateUniqueId(id, True)
        m_UsedIdentifiers.Add(id)

        Return InternalCreateComponent(Of T)(id)
    End Function

    Public Function GetComponent(id As Integer) As ILayoutComponent Implements ILayoutComponentManager.GetComponent
        ' Returns Nothing when no component has that id.
        Return m_Components.FirstOrDefault(Function(c) c.Id = id)
    End Function

    Public Function GetComponent(Of T As {ILayoutComponent})(id As Integer) As T Implements ILayoutComponentManager.GetComponent
        ' Id and type must both match, so an id held by a component of another type yields Nothing
        ' rather than a cast failure.
        Return CType(m_Components _
           .FirstOrDefault(Function(c) c.Id = id AndAlso TypeOf c Is T), T)
    End Function

    Public Function GetComponents(Of T As ILayoutComponent)() As List(Of T) Implements ILayoutComponentManager.GetComponents
        Return m_Components.OfType(Of T)().ToList()
    End Function

#End Region

#End Region

#Region "Private Methods"

    Private Function InternalCreateComponent(Of T As ILayoutComponent)(id As Integer) As T
        ' T needs a public constructor taking the manager and an Integer id, in that order, or
        ' Activator.CreateInstance throws.
        Dim component As T = CType(Activator.CreateInstance(GetType(T),
                                                            New Object() {Me, id}), T)

        ' Adding fires m_Components.Inserted, so the Disposed handler is attached before
        ' ComponentCreated is raised.
        m_Components.Add(component)

        OnComponentCreated(component)

        Return component
    End Function

    Private Function ValidateUniqueId(id As Integer, throwIfNotUnique As Boolean) As Boolean
        Dim isAlreadyUsed = m_UsedIdentifiers.Contains(id)
        If (throwIfNotUnique AndAlso isAlreadyUsed) Then
            Throw New SmartSenseLayoutDuplicateIdException(id,
                                                           $"An already existing component is current using the id {id}")
        End If
        ' True when the id is free; with throwIfNotUnique False the method only reports.
        Return Not isAlreadyUsed
    End Function

    Private Sub OnComponentCreated(component As ILayoutComponent)
        RaiseEvent ComponentCreated(Me, New LayoutComponentEventArgs(component))
    End Sub

    Private Sub OnComponentDisposed(sender As Object, e As EventArgs)
        ' Removing first means a repeated Disposed from the same component finds nothing and
        ' raises no second event; the Removed handler detaches this handler during the removal.
        If (m_Components.Remove(CType(sender, ILayoutComponent))) Then
            RaiseEvent ComponentDisposed(Me, New LayoutComponentEventArgs(CType(sender, ILayoutComponent)))
        End If
    End Sub

    Private Sub OnComponentAdded(sender As Object, e As PowerListEventArgs(Of ILayoutComponent)) Handles m_Components.Inserted
        RegisterComponentHandlers(e.Element)
    End Sub

    Private Sub OnComponentRemoved(sender As Object, e As PowerListEventArgs(Of ILayoutComponent)) Handles m_Components.Removed
        UnRegisterComponentHandlers(e.Element)
    End Sub

    Private Sub RegisterComponentHandlers(component As ILayoutComponent)
        AddHandler component.Disposed, AddressOf OnComponentDisposed
    End Sub

    Private Sub UnRegisterComponentHandlers(component As ILayoutComponent)
        RemoveHandler component.Disposed, AddressOf OnComponentDisposed
    End Sub

#End Region

End Class
