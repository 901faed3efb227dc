' Presents an InternalVariableResource as a ComponentViewModel with three typed view properties:
' ObjectName, Description and Persist. Each is linked to the matching model property and starts
' with that property's current value. The view model also exposes the resource's QueryManager and
' a binding restoration helper built from the manager's project. ReinitializeViewProperties uses
' this helper to back up incoming bindings before the base rebuild and restore them afterwards.
' Two handlers on the resource copy its name into Name and ObjectName, and a shared flag stops
' these copies from re-entering the handlers.
Imports System
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Queries

Namespace Configuration.Common.ViewModel


    ''' <summary>
    ''' Represents a InternalVariableResourceViewModel class.
    ''' </summary>
    Public Class InternalVariableResourceViewModel
        Inherits ComponentViewModel
        Implements IQueryManagerProvider
        Implements IBindingRestorationHelperProvider

        ''' <summary>
        ''' True only while a handler writes a name; both handlers skip events while it is set.
        ''' </summary>
        Private m_Manual As Boolean

        ''' <summary>
        ''' Get the model resource associated with this object.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public ReadOnly Property ModelResource As AdvancedConfigurableResource
            Get
                ' The constructor only accepts an InternalVariableResource, and the event code
                ' also treats that type as an AdvancedConfigurableResource.
                Return CType(Me.ModelObject, AdvancedConfigurableResource)
            End Get
        End Property

        Public ReadOnly Property QueryManager As QueryManager Implements IQueryManagerProvider.QueryManager
            Get
                ' Passes the resource's query manager through and returns Nothing when the
                ' resource has none.
                If (Me.ModelResource.QueryManager IsNot Nothing) Then
                    Return Me.ModelResource.QueryManager
                End If

                Return Nothing
            End Get
        End Property


        Public ReadOnly Property BindingRestorationHelper As IBindingRestorationHelper Implements IBindingRestorationHelperProvider.BindingRestorationHelper
            Get
                ' A new helper is built on every read. Nothing is returned when there is no
                ' resource or the manager has no project, and in that case
                ' ReinitializeViewProperties skips the binding backup.
                If (Me.ModelResource Is Nothing) Then Return Nothing

                If (Me.ViewModelManager.Project Is Nothing) Then Return Nothing

                Return New ProjectBindingRestorationHelper(Me.ViewModelManager.Project)
            End Get
        End Property


#Region "Public properties"
        ''' <summary>
        ''' Get or set the Persist value.
        ''' </summary>        
        <Reportable(True, 100)>
        <Category("General")>
        Public ReadOnly Property Persist As GenericProperty(Of Boolean)
            Get
                ' The keys read by these three properties are the names given in
                ' InitializeViewProperties. Note that the model's ObjectDescription is stored
                ' under the key Description.
                Return CType(Me.Properties("Persist"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Get or set the Description value.
        ''' </summary>        
        <Category("General")>
        Public ReadOnly Property Description As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("Description"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Get or set the ObjectName value.
        ''' </summary>        
        <DisplayName("Object name")>
        <Category("General")>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return CType(Me.Properties("ObjectName"), GenericProperty(Of String))
            End Get
        End Property


#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructor that take a InternalVariableResource as parameter.
        ''' </summary>
        ''' <param name="value">The resource value.</param>
        Public Sub New(value As InternalVariableResource)
            ' The resource name becomes the view model name; passing Nothing throws because
            ' value.Name is read first.
            MyBase.New(value, value.Name)
        End Sub

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Initialize ViewModel Property for this object.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            With CType(Me.ModelObject, InternalVariableResource)
                ' Each call pairs a model property with a new view property holding that
                ' property's current value. Beyond what the base class adds, these three
                ' properties are the only ones the view gets.
                AddViewModelPropertyWithReference(.ObjectName, New GenericProperty(Of String)(Me, "ObjectName", .ObjectName.Value))
                AddViewModelPropertyWithReference(.ObjectDescription, New GenericProperty(Of String)(Me, "Description", .ObjectDescription.Value))
                AddViewModelPropertyWithReference(.Persist, New GenericProperty(Of Boolean)(Me, "Persist", .Persist.Value))
            End With

            ' Attach events.
            AddHandler CType(Me.ModelObject, AdvancedConfigurableResource).ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
            AddHandler CType(Me.ModelObject, AdvancedConfigurableResource).PropertyChanged, AddressOf OnModelResourcePropertyChanged
        End Sub

        ''' <summary>
        ''' Reinitialize view properties of this object.
        ''' </summary>
        Protected Overrides Sub ReinitializeViewProperties()
            ' The helper is read once so that the same instance serves both the backup and the
            ' restore.
            Dim restorationHelper As IBindingRestorationHelper = Me.BindingRestorationHelper
            Dim restorePoint As ObjectPropertyBindingRestorePoint = Nothing

            If (restorationHelper IsNot Nothing) Then
                restorePoint = New ObjectPropertyBindingRestorePoint()
                restorePoint.BackupIncommingBindings(Me)
            End If

            ' Incoming bindings are backed up before this rebuild so they can be reattached to the
            ' rebuilt properties afterwards.
            MyBase.ReinitializeViewProperties()

            ' Restore bindings.
            If (restorePoint IsNot Nothing) Then
                restorePoint.RestoreBindings(restorationHelper)
            End If
        End Sub

        Protected Overrides Sub OnReinitializeViewProperties()
            ' The handlers are detached using the same method references that
            ' InitializeViewProperties used to attach them.
            RemoveHandler CType(Me.ModelObject, InternalVariableResource).ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
            RemoveHandler CType(Me.ModelObject, InternalVariableResource).PropertyChanged, AddressOf OnModelResourcePropertyChanged

            MyBase.OnReinitializeViewProperties()
        End Sub

        Protected Overrides Function GetViewModelManager() As ViewModelManager
            ' The manager comes from the resource's project; a resource with no project throws
            ' here.
            Return Me.ModelResource.Project.ViewModelManager
        End Function

        ''' <summary>
        ''' Unregister the ViewModel.
        ''' </summary>
        ''' <param name="recursive">True if the ViewModel unregister must be recursive; otherwise, false.</param>
        Public Overrides Sub Unregister(recursive As Boolean)
            ' Only this view model's entry, keyed by its model object, is removed from the
            ' manager, whatever the value of recursive.
            Me.ViewModelManager.RemoveViewModelObject(Me.ModelObject)
        End Sub

        ''' <summary>
        ''' Handle changed resource property of this object. 
        ''' </summary>
        ''' <param name="sender">The object that raise the event.</param>
        ''' <param name="e">Information about the event.</param>
        Private Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            ' When the model's ObjectName property changes value, Name takes the resource's Name.
            ' Finally clears the flag even if the setter throws.
            If (Not m_Manual AndAlso e.Property.Name = "ObjectName" AndAlso e.ValueChanged) Then
                Try
                    m_Manual = True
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
            ' A Name change whose old and new values differ is copied into the ObjectName view
            ' property, which InitializeViewProperties always adds. The flag keeps any ObjectName
            ' event caused by this write from being handled.
            If (Not m_Manual AndAlso e.PropertyName = "Name" AndAlso Not Object.Equals(e.NewValue, e.OldValue)) Then
                m_Manual = True
                Try
                    Me.Properties("ObjectName").Value = CType(Me.ModelObject, AdvancedConfigurableResource).Name
                Finally
                    m_Manual = False
                End Try
            End If
        End Sub

#End Region

    End Class

End Namespace
