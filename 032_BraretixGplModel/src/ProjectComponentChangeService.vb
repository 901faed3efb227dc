' Implements the designer component-change service for a Project. Callers report an edit by
' calling OnComponentChanging before it and OnComponentChanged after it, and each call is turned
' into the matching event with this service as the sender. The project given to the constructor is
' kept in a field.
Imports System.ComponentModel.Design

''' <summary>
''' Implements ComponentChaneService for the Project
''' Created 11-07-2013
''' </summary>
Public Class ProjectComponentChangeService
    Implements IComponentChangeService

    Private m_Project As Project

    ''' <summary>
    ''' Raises the ComponentChanged event.
    ''' </summary>
#Disable Warning IDE0060 ' Remove unused parameter
    ''' <summary>
    ''' Passes the component, member, old value and new value unchanged into
    ''' ComponentChangedEventArgs. When no handler is attached, RaiseEvent does nothing, so the call
    ''' is harmless.
    ''' </summary>
    Public Sub OnComponentChanged(component As Object, member As ComponentModel.MemberDescriptor, oldValue As Object, newValue As Object) Implements IComponentChangeService.OnComponentChanged
#Enable Warning IDE0060 ' Remove unused parameter
        RaiseEvent ComponentChanged(Me, New ComponentChangedEventArgs(component, member, oldValue, newValue))
    End Sub

    ''' <summary>
    ''' Raises the ComponentChanging event.
    ''' </summary>
#Disable Warning IDE0060 ' Remove unused parameter
    ''' <summary>
    ''' Counterpart called before an edit. It raises ComponentChanging with only the component and
    ''' the member, because no new value exists yet.
    ''' </summary>
    Public Sub OnComponentChanging(component As Object, member As ComponentModel.MemberDescriptor) Implements IComponentChangeService.OnComponentChanging
#Enable Warning IDE0060 ' Remove unused parameter
        RaiseEvent ComponentChanging(Me, New ComponentChangingEventArgs(component, member))
    End Sub

    ''' <summary>
    ''' These are the events the interface requires. Listeners subscribe here to hear about added,
    ''' removed and renamed components as well as changes.
    ''' </summary>
    Public Event ComponentAdded As ComponentEventHandler Implements IComponentChangeService.ComponentAdded
    Public Event ComponentAdding As ComponentEventHandler Implements IComponentChangeService.ComponentAdding
    Public Event ComponentChanged As ComponentChangedEventHandler Implements IComponentChangeService.ComponentChanged
    Public Event ComponentChanging As ComponentChangingEventHandler Implements IComponentChangeService.ComponentChanging
    Public Event ComponentRemoved As ComponentEventHandler Implements IComponentChangeService.ComponentRemoved
    Public Event ComponentRemoving As ComponentEventHandler Implements IComponentChangeService.ComponentRemoving
    Public Event ComponentRename As ComponentRenameEventHandler Implements IComponentChangeService.ComponentRename

    Public Sub New(ByVal project As Project)
        m_Project = project
    End Sub
End Class
