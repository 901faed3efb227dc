' Presents an AdvancedConfigurableResource as a ComponentViewModel holding each of the resource's
' properties except one named AlarmParameters. Two handlers on the resource copy its name into the
' view model's Name and ObjectName properties, and a shared flag stops these copies from
' re-entering the handlers. Rebuilding the properties backs up incoming bindings, detaches the
' handlers, rebuilds through the base class and then restores the bindings. Unregistering removes
' the entry from the project's ViewModelManager and can also unregister child view models.
Imports System
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Properties

Namespace Configuration.Common.ViewModel

    ''' <summary>
    ''' Represents a generic ResourceViewModel class.
    ''' </summary>
    Public Class GenericResourceViewModel
        Inherits ComponentViewModel

        ''' <summary>
        ''' True only while a handler writes a name, so a change event raised by that write is
        ''' ignored instead of passing back and forth between the two handlers.
        ''' </summary>
        Private m_Manual As Boolean

        Public Sub New(value As AdvancedConfigurableResource)
            ' value.Name is read before the base constructor runs, so a null resource throws here.
            MyBase.New(value, value.Name)
        End Sub

        ''' <summary>
        ''' Initialize ViewModel Property for this object.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            For Each p As ObjectProperty In CType(Me.ModelObject, AdvancedConfigurableResource).Properties
                ' The comparison ignores case, so a property named alarmParameters is skipped as
                ' well.
                If (String.Equals(p.Name, "AlarmParameters", StringComparison.InvariantCultureIgnoreCase)) Then Continue For
                MyBase.AddProperty(p)
            Next

            ' Attach events.
            AddHandler CType(Me.ModelObject, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
            ' RemoveHandler in ReinitializeViewProperties and Dispose must name these same methods
            ' on this instance for the handlers to be detached.
            AddHandler CType(Me.ModelObject, AdvancedConfigurableResource).PropertyChanged, AddressOf OnModelResourcePropertyChanged
        End Sub

        ''' <summary>
        ''' Reinitialize view properties of this object.
        ''' </summary>
        Protected Overrides Sub ReinitializeViewProperties()
            Dim helper As ProjectBindingRestorationHelper = Nothing
            Dim restorePoint As ObjectPropertyBindingRestorePoint = Nothing
            Dim resource As AdvancedConfigurableResource

            resource = CType(Me.ModelObject, AdvancedConfigurableResource)
            ' Bindings are backed up only when the resource has a project to build the helper
            ' from. Otherwise the properties are rebuilt and incoming bindings are not restored.
            If (resource IsNot Nothing AndAlso resource.Project IsNot Nothing) Then
                helper = New ProjectBindingRestorationHelper(resource.Project)
                restorePoint = New ObjectPropertyBindingRestorePoint()
                restorePoint.BackupIncommingBindings(Me)
            End If

            ' Detaching first means that, if the rebuild attaches the handlers again, each event
            ' still has only one subscription.
            RemoveHandler CType(Me.ModelObject, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
            RemoveHandler CType(Me.ModelObject, AdvancedConfigurableResource).PropertyChanged, AddressOf OnModelResourcePropertyChanged
            MyBase.ReinitializeViewProperties()

            ' Restore bindings.
            If (restorePoint IsNot Nothing) Then
                restorePoint.RestoreBindings(helper)
            End If

        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler CType(Me.ModelObject, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
            RemoveHandler CType(Me.ModelObject, AdvancedConfigurableResource).PropertyChanged, AddressOf OnModelResourcePropertyChanged
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Unregister the ViewModel.
        ''' </summary>
        ''' <param name="recursive">True if the ViewModel unregister must be recursive; otherwise, false.</param>
        Public Overrides Sub Unregister(recursive As Boolean)

            ' When recursive is set, only property values that are ComponentViewModel instances
            ' are unregistered in turn.
            MyBase.ViewModelManager.RemoveViewModelObject(Me.ModelObject)

            If (recursive) Then
                For Each prop In Me.Properties
                    If (TypeOf (prop.Value) Is ComponentViewModel) Then
                        CType(prop.Value, ComponentViewModel).Unregister(True)
                    End If
                Next
            End If
        End Sub

        Protected Overrides Function GetViewModelManager() As ViewModelManager
            ' A resource with no project throws a NullReferenceException here.
            Return CType(Me.ModelObject, AdvancedConfigurableResource).Project.ViewModelManager
        End Function
        ''' <summary>
        ''' Handle changed resource property of this object. 
        ''' </summary>
        ''' <param name="sender">The object that raise the event.</param>
        ''' <param name="e">Information about the event.</param>
        Private Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            ' When the model's ObjectName property changes value, Name takes the resource's Name.
            ' Finally clears the flag even if the setter throws.
            If (Not m_Manual AndAlso e.Property.Name = "ObjectName" AndAlso e.ValueChanged) Then
                m_Manual = True
                Try
                    Me.Name.Value = CType(Me.ModelObject, AdvancedConfigurableResource).Name
                Finally
                    m_Manual = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Handle changed property. 
        ''' </summary>
        ''' <param name="sender">The object that raise the event.</param>
        ''' <param name="e">Information about the event.</param>
        Private Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Object.Equals treats Nothing as equal to Nothing, so an event with two Nothing
            ' values is skipped. ObjectName is updated only if the copied model properties
            ' included one with that name.
            If (Not m_Manual AndAlso e.PropertyName = "Name" AndAlso Not Object.Equals(e.NewValue, e.OldValue)) Then
                With Me.Properties
                    If (.Contains("ObjectName")) Then
                        m_Manual = True
                        Try
                            .Item("ObjectName").Value = CType(Me.ModelObject, AdvancedConfigurableResource).Name
                        Finally
                            m_Manual = False
                        End Try
                    End If
                End With
            End If
        End Sub

    End Class

End Namespace
