' View models for BACnet resources keep the model resource's name and the view's Name and
' ObjectName properties in step in both directions. BacnetResourceViewModel subscribes to the
' resource's events when its view properties are built. It removes those handlers before a rebuild
' and on dispose. Around a rebuild it backs up and restores incoming bindings. The m_Manual flag
' stops each name copy from echoing back. Subclasses map a bit field's transition bits to three
' booleans, and expose a generic extension's object name, extension id and a type name looked up
' from that id.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Shared
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel.BoundProperties

Namespace Configuration.Bacnet.ViewModel

  Public Class BacnetResourceViewModel
    Inherits ComponentViewModel
    Implements IQueryManagerProvider, IBindingRestorationHelperProvider

    ''' <summary>
    ''' Shared, so the alarm image is fetched from the BlockImages resources and recolored once for
    ''' the type, not once per instance.
    ''' </summary>
    Public Shared ReadOnly Property AlarmImage As Image = ComponentViewModel.ConvertImageToResourceColorScheme(ResourceObjectStore.GetResourceObject(Of Image)(NameOf(My.Resources.BlockImages.Alarm), "BlockImages", My.Resources.BlockImages.ResourceManager))

    Public ReadOnly Property ModelResource As BacnetResource
      Get
        ' The base's ModelObject is converted implicitly to BacnetResource, so every member here
        ' relies on the model object being one.
        Return ModelObject
      End Get
    End Property

    Public ReadOnly Property QueryManager As QueryManager Implements IQueryManagerProvider.QueryManager
      Get
        Return If(ModelResource.QueryManager, Nothing)
      End Get
    End Property

    Public ReadOnly Property BindingRestorationHelper As IBindingRestorationHelper Implements IBindingRestorationHelperProvider.BindingRestorationHelper
      Get
        ' A Nothing result tells ReinitializeViewProperties to skip backing up and restoring
        ' bindings, which needs both a resource and a project.
        If ModelResource Is Nothing Then
          'Nothing to bind
          Return Nothing
        End If
        If ViewModelManager.Project Is Nothing Then
          'Nothing to bind
          Return Nothing
        End If

        Return New ProjectBindingRestorationHelper(ViewModelManager.Project)
      End Get
    End Property

    ''' <summary>
    ''' Reentrancy guard, set only while this class copies a name in either direction. The model or
    ''' view event raised by that copy is then ignored instead of copying the name back again.
    ''' </summary>
    Private m_Manual As Boolean

    Public Sub New(ByVal owner As AdvancedConfigurableResource)
      ' A Nothing owner yields an empty name rather than passing Nothing to the base.
      MyBase.New(owner, If(owner?.Name, ""))
    End Sub

    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()

      ' These three handlers are removed in OnReinitializeViewProperties and in Dispose. Any new
      ' subscription here needs a matching removal there, or a handler would run twice per event
      ' after a rebuild.
      AddHandler ModelResource.ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
      AddHandler ModelResource.PropertyChanged, AddressOf OnModelResourcePropertyChanged
      AddHandler ModelResource.IndexChanged, AddressOf OnModelResourceIndexChanged

    End Sub

    Protected Overrides Sub ReinitializeViewProperties()

      ' The helper is read once so that the backup and the restore use the same instance.
      Dim bindRestorationHelper = BindingRestorationHelper
      Dim restorePoint As ObjectPropertyBindingRestorePoint = Nothing
      If bindRestorationHelper IsNot Nothing Then
        ' Bindings that point into this view model are saved before the base rebuilds its
        ' properties and re-attached afterwards, so rebuilt properties keep their incoming
        ' bindings.
        restorePoint = New ObjectPropertyBindingRestorePoint()
        restorePoint.BackupIncommingBindings(Me)
      End If

      MyBase.ReinitializeViewProperties()

      If restorePoint IsNot Nothing Then
        restorePoint.RestoreBindings(bindRestorationHelper)
      End If
    End Sub

    Protected Overrides Sub OnReinitializeViewProperties()
      RemoveHandler ModelResource.ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
      RemoveHandler ModelResource.PropertyChanged, AddressOf OnModelResourcePropertyChanged
      RemoveHandler ModelResource.IndexChanged, AddressOf OnModelResourceIndexChanged

      MyBase.OnReinitializeViewProperties()
    End Sub

    Protected Overrides Function GetViewModelManager() As ViewModelManager
      ' Needs ModelResource and its Project to be set.
      Return ModelResource.Project.ViewModelManager
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
      ' Handlers are removed only on the first call, while the base Dispose still runs on every
      ' call.
      If Not Disposed Then
        RemoveHandler ModelResource.ResourcePropertyChanged, AddressOf OnModelResourceResourcePropertyChanged
        RemoveHandler ModelResource.PropertyChanged, AddressOf OnModelResourcePropertyChanged
        RemoveHandler ModelResource.IndexChanged, AddressOf OnModelResourceIndexChanged
      End If

      MyBase.Dispose(disposing)
    End Sub

    Public Overrides Sub Unregister(recursive As Boolean)

      ' Drops this resource's entry from the manager. With recursive set, child properties that
      ' are themselves ComponentViewModels are unregistered too, and other property kinds are
      ' skipped.
      ViewModelManager.RemoveViewModelObject(ModelResource)
      If recursive Then
        For Each prop In Properties
          Dim p = TryCast(prop.Value, ComponentViewModel)
          If p IsNot Nothing Then
            p.Unregister(True)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Copies are skipped while a renumbering is at an intermediate step, so partial names never
    ''' reach the view.
    ''' </summary>
    Protected Overridable Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
      'Synchronized the ObjectName resource property to Name viewmodel property
      If Not m_Manual AndAlso e.Property.Name = NameOf(BacnetObjectResource.ObjectName) AndAlso e.ValueChanged AndAlso Me.ModelResource.ResourceRenumberStatus <> ResourceRenumberStatus.IntermediateStep Then
        ' Example: a model ObjectName change raises this event, view Name is set, and
        ' OnPropertyChanged then sees m_Manual True and does not write ModelResource.Name back.
        m_Manual = True
        Try
          Name.Value = DirectCast(ModelObject, AdvancedConfigurableResource).Name
        Finally
          m_Manual = False
        End Try
      End If

    End Sub


    ''' <summary>
    ''' Runs for the model's own Name changes and pushes the new name into the view's ObjectName
    ''' property. The check on old and new values skips events that change nothing.
    ''' </summary>
    Protected Overridable Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      'Synchronized the Name component to ObjectName viewmodel property
      If Not m_Manual AndAlso e.PropertyName = NameOf(BacnetResource.Name) AndAlso Not Equals(e.NewValue, e.OldValue) AndAlso Me.ModelResource.ResourceRenumberStatus <> ResourceRenumberStatus.IntermediateStep Then

        Dim properties = Me.Properties

        ' ObjectName exists only in subclasses that register it, such as the generic extension
        ' view model, so other resources skip this copy.
        If properties.Contains(NameOf(BacnetObjectResource.ObjectName)) Then
          m_Manual = True
          Try
            properties(NameOf(BacnetObjectResource.ObjectName)).Value = DirectCast(ModelObject, AdvancedConfigurableResource).Name
          Finally
            m_Manual = False
          End Try
        End If

      End If

    End Sub

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      ' The check on RootEvent.ValueChanged skips events where the value did not really change.
      ' The base handler still runs for every property. The view's own Name (renamed in the tree's
      ' details) names the resource as its object name does.
      If (e.Property.Name = NameOf(BacnetObjectResource.ObjectName) OrElse e.Property Is Name) AndAlso e.RootEvent.ValueChanged Then
        If ModelResource IsNot Nothing AndAlso Not m_Manual Then
          Try
            m_Manual = True
            ' While the guard is set, the model's resulting ResourcePropertyChanged and
            ' PropertyChanged events are ignored by the handlers above.
            ModelResource.Name = CStr(e.Property.Value)
          Finally
            m_Manual = False
          End Try
        End If
      End If

      ' Runs even when the name copy is skipped, so base handling never depends on the guard.
      MyBase.OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Empty hook that subclasses can override to react to the resource's index changes.
    ''' </summary>
    Protected Overridable Sub OnModelResourceIndexChanged(sender As Object, e As ResourceIndexChangeEventArgs)

    End Sub
  End Class


  ''' <summary>
  ''' Exposes three transition flags of a bit-field resource property as boolean view properties,
  ''' each bound to one model bit.
  ''' </summary>
  Public Class BacnetTransitionsPropertyViewModel
    Inherits ResourcePropertyViewModel

    <Operational(False, PropertyOperationState.EditValue)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    <DisplayName("To offnormal")>
    Public ReadOnly Property ToOffNormal As GenericProperty(Of Boolean)
      Get
        ' The name must match the one registered in InitializeViewProperties, because
        ' NameOf(ToOffNormal) is used there.
        Return DirectCast(Properties("ToOffNormal"), GenericProperty(Of Boolean))
      End Get
    End Property

    <DisplayName("To normal")>
    Public ReadOnly Property ToNormal As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Properties("ToNormal"), GenericProperty(Of Boolean))
      End Get
    End Property

    <DisplayName("To fault")>
    Public ReadOnly Property ToFault As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Properties("ToFault"), GenericProperty(Of Boolean))
      End Get
    End Property

    Public Sub New(prop As BitFieldProperty)
      MyBase.New(prop)
    End Sub

    Public Sub New(prop As ExtendedBitFieldProperty)
      MyBase.New(prop)
    End Sub

    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()
      ' Bit positions depend on the model type. For a BitFieldProperty, ToOffNormal, ToFault and
      ' ToNormal map to bits 7, 6 and 5. For an ExtendedBitFieldProperty they map to bits 3, 2 and
      ' 1. Note that fault comes before normal in both cases.
      If TypeOf ModelObject Is BitFieldProperty Then
        Dim bitfield As BitFieldProperty = ModelObject
        AddViewModelPropertyWithReference(bitfield.Bits(7), New GenericProperty(Of Boolean)(Me, NameOf(ToOffNormal)))
        AddViewModelPropertyWithReference(bitfield.Bits(6), New GenericProperty(Of Boolean)(Me, NameOf(ToFault)))
        AddViewModelPropertyWithReference(bitfield.Bits(5), New GenericProperty(Of Boolean)(Me, NameOf(ToNormal)))
      ElseIf TypeOf ModelObject Is ExtendedBitFieldProperty Then
        Dim bitfield As ExtendedBitFieldProperty = ModelObject
        AddViewModelPropertyWithReference(bitfield.Bits(3), New GenericProperty(Of Boolean)(Me, NameOf(ToOffNormal)))
        AddViewModelPropertyWithReference(bitfield.Bits(2), New GenericProperty(Of Boolean)(Me, NameOf(ToFault)))
        AddViewModelPropertyWithReference(bitfield.Bits(1), New GenericProperty(Of Boolean)(Me, NameOf(ToNormal)))
      End If
    End Sub
  End Class

  ''' <summary>
  ''' View model of a BACnet generic extension resource, with its object name, selectable extension
  ''' type and a reportable type name.
  ''' </summary>
  <ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetGenericExtension))>
  Public Class BacnetGenericExtensionResourceViewModel
    Inherits BacnetResourceViewModel

    <DisplayName("Object name")>
    <Category("General")>
    <MaxLength(32)>
    Public ReadOnly Property ObjectName As GenericProperty(Of String)
      Get
        Return DirectCast(Properties("ObjectName"), GenericProperty(Of String))
      End Get
    End Property

    <Category("General")>
    <DisplayName("Extension type")>
    <CustomEnumProvider(NameOf(OnQueryExtensionIds), False, True)>
    <System.ComponentModel.DefaultValue(-1)>
    <AutoSaveProperty(True)>
    <ResourceDrivenUserTrigger(True, True)>
    Public ReadOnly Property ExtensionId As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("ExtensionId"), GenericProperty(Of Integer))
      End Get
    End Property

    <Browsable(False)>
    <Reportable(True, 30, "Type")>
    Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
      Get
        Return DirectCast(Properties("ReportableType"), CustomGenericProperty(Of String))
      End Get
    End Property

    Public Sub New(value As BacnetGenericExtensionResource)
      MyBase.New(value)
    End Sub

    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()

      Dim prop = DirectCast(ModelResource, BacnetGenericExtensionResource)
      ' A Nothing reference leaves ObjectName unbound to any model property. It starts from the
      ' resource's Name and is kept in step only by the name handlers of the base class. The
      ' attributes repeat those on the ObjectName declaration.
      AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, NameOf(ObjectName), prop.Name), New Attribute() {New System.ComponentModel.CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32)})

      ' Binds ExtensionId to the resource's extension id, and its choices come from
      ' OnQueryExtensionIds.
      AddViewModelPropertyWithReference(prop.ExtensionId, New GenericProperty(Of Integer)(Me, NameOf(ExtensionId)))

      ' The value is computed by GetFormattedObjectType each time it is read, so it follows
      ' ExtensionId without its own binding.
      AddProperty(New CustomGenericProperty(Of String)(Me, NameOf(BacnetGenericExtensionResourceViewModel.ReportableType), AddressOf GetFormattedObjectType))
    End Sub

    Private Function GetFormattedObjectType() As String
      ' Scans every known generic extension, not only those supported on the device platform, and
      ' returns the name of the first one whose id matches. An id with no match, such as the
      ' default -1, gives an empty string.
      For Each objInfo In GenericExtensionManager.GenericExtensions
        If ExtensionId.Value = objInfo.ExtensionId Then
          Return objInfo.Name
        End If
      Next
      Return ""
    End Function

    Private Function OnQueryExtensionIds() As List(Of PropertyEnumMember)
      Dim ids As New List(Of PropertyEnumMember)

      ' Only extensions supported by the resource's device platform are offered, using the
      ' extension device names that the template manager gives for that platform. Each becomes an
      ' enum member pairing its id with its display name.
      For Each info As GenericExtensionInfo In GenericExtensionManager.GetSupportedGenericExtensions(ModelResource.DevicePlatform, BacnetDeviceTemplateManager.Instance.GetSupportedExtensionDeviceNames(ModelResource.DevicePlatform))
        ids.Add(New PropertyEnumMember(info.ExtensionId, info.Name))
      Next

      Return ids
    End Function

  End Class

End Namespace
