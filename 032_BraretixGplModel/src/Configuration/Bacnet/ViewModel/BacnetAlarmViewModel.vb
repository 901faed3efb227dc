Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel

  ''' <summary>
  ''' Bacnet alarm template view management
  ''' </summary>
  Public Class BacnetAlarmViewModel
    Inherits ResourcePropertyViewModel

  #Region "Private members"

    ''' <summary>
    ''' True while this view model is pushing its own change, so that change is not handled twice.
    ''' </summary>
    Private m_ManualChange As Boolean
    Private m_Resource As BacnetResource

    Protected Property ManualChange() As Boolean
      Get
        Return m_ManualChange
      End Get
      Set(ByVal value As Boolean)
        m_ManualChange = value
      End Set
    End Property

    Public ReadOnly Property Resource As BacnetResource
      Get

        ' The resource is looked up once and cached. A lookup that returns Nothing is repeated on
        ' the next access.
        If m_Resource Is Nothing Then
          ' Get the resource from model objects.
          m_Resource = GetResource(ModelObject)
        End If

        Return m_Resource

      End Get
    End Property

  #End Region

  #Region "Properties"

    ''' <summary>
    ''' Alarm name.
    ''' </summary>
    ''' <returns></returns>
    <Operational(False, PropertyOperationState.ReadOnly)>
    Public Overrides ReadOnly Property Name As Global.Braretix.Shared.Properties.GenericProperty(Of String)
      Get
        ' This is overridden only to attach the read-only operational attribute to the name.
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Determine if this alarm is enabled.
    ''' </summary>
    ''' <returns></returns>
    <DefaultValue(False)>
    <ValueRepresentation(ValueRepresentation.DisplayAndModel)>
    Public ReadOnly Property Enabled As GenericProperty(Of Boolean)
      Get
        ' The key must match the name given to the property in InitializeViewProperties.
        Return CType(Me.Properties("Enabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Time delay applied on alarm.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Time delay")>
    <DefaultValue(0)>
    <Range(0, 65535)>
    <Operational(False, PropertyOperationState.Active)>
    Public Overridable ReadOnly Property TimeDelay As PropertyWithUnits(Of Single)
      Get
        Return CType(Me.Properties("TimeDelay"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' Type of alarm.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Notify type")>
    <Operational(False, PropertyOperationState.Active)>
    <ValueRepresentation(ValueRepresentation.DisplayAndModel)>
    Public ReadOnly Property NotifyType As GenericProperty(Of BacnetAlarmNotifyType)
      Get
        Return CType(Me.Properties("NotifyType"), GenericProperty(Of BacnetAlarmNotifyType))
      End Get
    End Property

    ''' <summary>
    ''' Indicate when an event can be generated or not.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Events enabled")>
    <Operational(False, PropertyOperationState.Active)>
    <GroupProperties(True)>
    Public ReadOnly Property EventEnable As GenericProperty(Of BacnetTransitionsPropertyViewModel)
      Get
        Return CType(Me.Properties("EventEnable"), GenericProperty(Of BacnetTransitionsPropertyViewModel))
      End Get
    End Property

    ''' <summary>
    ''' Unique identifier of the event being reported.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Notify class")>
    <DefaultValue(0)>
    <Operational(False, PropertyOperationState.Active)>
    <CustomEnumProvider("OnQueryNotificationClass", False, True)>
    Public ReadOnly Property NotificationClass As GenericProperty(Of Integer)
      Get
        Return CType(Me.Properties("NotificationClass"), GenericProperty(Of Integer))
      End Get
    End Property

  #End Region

  #Region "Constructor"

    Public Sub New(prop As BacnetAlarmParametersProperty)
      MyBase.New(prop)
    End Sub

  #End Region

  #Region "ViewModelObject overrides"

    Protected Overrides Sub InitializeViewProperties()

      MyBase.InitializeViewProperties()

      Dim alarmProp As BacnetAlarmParametersProperty = ModelObject

      Dim smartVueResource As BacnetSmartVueModuleResource = TryCast(Me.Resource, BacnetSmartVueModuleResource)

      If smartVueResource IsNot Nothing Then

        ' ModuleAlarmsEnable and ModuleObjects are parallel lists, so Enabled is bound to the
        ' enable flag at the same index as the alarm's owner in ModuleObjects.
        AddViewModelPropertyWithReference(smartVueResource.ModuleAlarmsEnable.Elements(smartVueResource.ModuleObjects.Elements.IndexOf(alarmProp.Owner)), New GenericProperty(Of Boolean)(Me, "Enabled"))

      ElseIf TypeOf Me.Resource Is BacnetObjectResource Then

        AddViewModelPropertyWithReference(Resource.Properties("AlarmEnable"), New GenericProperty(Of Boolean)(Me, "Enabled"))

      End If

      AddViewModelPropertyWithReference(alarmProp.TimeDelay, New PropertyWithUnits(Of Single)(Me, "TimeDelay", Braretix.Network.Data.Units.EngineeringUnits.Seconds))

      AddViewModelPropertyWithReference(alarmProp.NotifyType, New GenericProperty(Of BacnetAlarmNotifyType)(Me, "NotifyType"))

      ' EventEnable has no direct model reference. It wraps the view model of
      ' alarmProp.EventEnable, whose transition flags carry their own bindings.
      AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of BacnetTransitionsPropertyViewModel)(Me, "EventEnable", ViewModelManager.GetViewModelObject(alarmProp.EventEnable)))

      AddViewModelPropertyWithReference(alarmProp.NotificationClassInstance, New GenericProperty(Of Integer)(Me, "NotificationClass"))

      ' The time delay is always in seconds, so its units are frozen.
      Me.TimeDelay.FreezeUnits = True

      ' Resource is cached in m_Resource, so RemoveHandlers detaches from the same instance these
      ' handlers were attached to.
      If Resource IsNot Nothing Then
        AddHandler Resource.PropertyChanged, AddressOf OnModelResourcePropertyChanged
      End If

      AddHandler ViewModelManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceChangeded
      AddHandler ViewModelManager.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceChangeded

    End Sub

    ''' <summary>
    ''' Remove view model object handlers.
    ''' </summary>
    Private Sub RemoveHandlers()

      If Resource IsNot Nothing Then
        RemoveHandler Resource.PropertyChanged, AddressOf OnModelResourcePropertyChanged
      End If

      RemoveHandler ViewModelManager.Project.ResourceManager.ResourceAdded, AddressOf OnResourceChangeded
      RemoveHandler ViewModelManager.Project.ResourceManager.ResourceRemoved, AddressOf OnResourceChangeded

    End Sub

    Protected Overrides Sub OnReinitializeViewProperties()

      ' InitializeViewProperties attaches these handlers each time it runs, so they are detached
      ' before reinitializing to keep one subscription per event.
      RemoveHandlers()

      MyBase.OnReinitializeViewProperties()

    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)

      ' Handlers are removed only on the first dispose.
      If Not Me.Disposed Then

        RemoveHandlers()

      End If

      MyBase.Dispose(disposing)

    End Sub

    ''' <summary>
    ''' A change made by this view model while ManualChange is set, or one that leaves the value
    ''' unchanged, is not handled again.
    ''' </summary>
    Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean

      If (Me.ManualChange) Then

        ' We made the change, no need to handle it again.
        Return False

      ElseIf (Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)) Then

        ' Values are the same.
        Return False

      Else

        Return True

      End If

    End Function

    Protected Function ShouldAutoUpdateProperties() As Boolean

      ' While deserializing, properties are not updated automatically.
      If Me.Deserializing OrElse Me.InDeserializationProcess Then

        ' Don't fire events when we are deserializing.
        Return False

      End If

      Return True

    End Function

    ''' <summary>
    ''' Listen for property changes in order to properly update model.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>Override when need to alter model</remarks>
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

      If Me.ShouldHandleChange(e) Then

        Try

          ' Only the first matching case runs.
          Select Case True

            Case (e.RootEvent.Property Is Enabled)
              ' Process need to temporary bypass the update so a boolean is turned on
              ' to allow the processing of models changes in view to update the model
              Me.ManualChange = True

              Me.UpdateConfigurationAfterEnabledChanged()

            Case (e.RootEvent.Property Is Me.NotifyType)
              ' Process need to temporary bypass the update so a boolean is turned on
              ' to allow the processing of models changes in view to update the model
              Me.ManualChange = True

              Me.UpdateConfigurationAfterNotifyTypeChanged()

            Case (e.RootEvent.Property Is Me.EventEnable)
              ' Process need to temporary bypass the update so a boolean is turned on
              ' to allow the processing of models changes in view to update the model
              Me.ManualChange = True

              Me.UpdateConfigurationAfterEventEnableChanged()

            Case (e.RootEvent.Property Is Me.NotificationClass)
              ' Process need to temporary bypass the update so a boolean is turned on
              ' to allow the processing of models changes in view to update the model
              Me.ManualChange = True

              Me.UpdateConfigurationAfterNotificationClassChanged()

          End Select

        Catch ex As Exception

          Console.WriteLine(ex.ToString())

        Finally

          ' ManualChange is reset in Finally so an exception in an update cannot leave later
          ' changes ignored. Exceptions are only written to the console, and the base handler
          ' still runs.
          Me.ManualChange = False

        End Try

      End If

      ' The base handler always runs, even when the change was skipped above.
      MyBase.OnPropertyChanged(e)

    End Sub

    ''' <summary>
    ''' Method to update view model after a notify type change
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAfterNotifyTypeChanged()

      Me.UpdateNotifyTypeAttributes()

    End Sub

    ''' <summary>
    ''' Method to update view model after an event enable change
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAfterEventEnableChanged()

      Me.UpdateEventEnableAttributes()

    End Sub

    ''' <summary>
    ''' Method to update view model after an enabled change.
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAfterEnabledChanged()

      Me.UpdateTimeDelayAttributes()

      Me.UpdateNotifyTypeAttributes()

      Me.UpdateNotificationClassAttributes()

      Me.UpdateEventEnableAttributes()

    End Sub

    ''' <summary>
    ''' Method to update view model after a notification class change.
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAfterNotificationClassChanged()

    End Sub

    ''' <summary>
    ''' Update time delay attributes.
    ''' </summary>
    Protected Overridable Sub UpdateTimeDelayAttributes()

      ' While the alarm is enabled the property is operational, otherwise it is shown as
      ' non-operational. The same rule applies to every alarm setting below.
      Me.TimeDelay.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

    End Sub

    ''' <summary>
    ''' Update notify type attributes.
    ''' </summary>
    Protected Overridable Sub UpdateNotifyTypeAttributes()

      Me.NotifyType.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

    End Sub

    ''' <summary>
    ''' Update notification class attributes.
    ''' </summary>
    Protected Overridable Sub UpdateNotificationClassAttributes()

      Me.NotificationClass.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

    End Sub

    ''' <summary>
    ''' Update Transition Type attributes.
    ''' </summary>
    Protected Overridable Sub UpdateEventEnableAttributes()

      ' The transition flags are updated only when EventEnable exists.
      If Me.EventEnable IsNot Nothing Then

        Me.EventEnable.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))
        Me.EventEnable.Value.ToOffNormal.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))
        Me.EventEnable.Value.ToFault.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))
        Me.EventEnable.Value.ToNormal.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

      End If

    End Sub

  #End Region

  #Region "Model/View properties sync"

    ''' <summary>
    ''' Copy view property to model property.
    ''' </summary>
    ''' <param name="source">Source property, belonging to view model or model</param>
    ''' <param name="target">Target property, from the opposite of source.</param>
    Public Overrides Sub CopyPropertyTo(source As ObjectProperty, target As ObjectProperty)

      ' The notification class number is copied as-is with FastSetValue instead of going through
      ' the base copy.
      If source Is Me.NotificationClass Then

        target.FastSetValue(source.Value)

      Else

        MyBase.CopyPropertyTo(source, target)

      End If

    End Sub

    ''' <summary>
    ''' Retrieve notification class.
    ''' </summary>
    ''' <returns></returns>
    Protected Function OnQueryNotificationClass(prop As ObjectProperty) As List(Of PropertyEnumMember)

      Dim result As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)

      ' With no resource, project or device platform, the list is returned empty.
      If (Me.Resource IsNot Nothing AndAlso
          Me.Resource.Project IsNot Nothing AndAlso
          Me.Resource.DevicePlatform IsNot Nothing) Then

        Dim resources As List(Of ResourceUsageInfo) = ViewModelManager.Project.ResourceManager.GetResources(GetType(BacnetNotificationClassResource),
                                                                                 True)

        For Each res As BacnetNotificationClassResource In resources

          ' The enum values are one-based, so a notification class resource with Index 0 is
          ' offered as value 1, Index 4 as value 5.
          result.Add(New PropertyEnumMember(res.Index + 1, res.Name))

        Next

      End If

      Return result

    End Function

  #Region "Validation"

    Public Overrides Sub ValidateProperty(prop As ObjectProperty)

      If (Enabled.Value) Then

        ' only validate the rest if enabled
        If (prop IsNot NotificationClass OrElse Me.PropertyValidatorsEnabled) Then

          MyBase.ValidateProperty(prop)

        End If

      End If

    End Sub 'ValidateProperty

  #End Region

  #End Region

  #Region "Events - Model change subscribtion"

    ''' <summary>
    ''' Modele PropertyChangeEvents is suscribed to update view model properties accordingly.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Protected Overridable Sub OnModelResourcePropertyChanged(sender As Object,
                        e As System.ComponentModel.PropertyChangedEventArgs)

      Select Case True

        ' A change of the resource's enumeration or format can change the values offered, so
        ' UpdateValueFormat is called, which the binary alarm overrides to rebuild its list.
        Case (e.PropertyName.Equals("EnumID") OrElse e.PropertyName.Equals("ResourceFormat"))
          Me.UpdateValueFormat()

      End Select

    End Sub

    ''' <summary>
    ''' Update the value format after the resource format changed.
    ''' </summary>
    Protected Overridable Sub UpdateValueFormat()

    End Sub

    Private Sub OnResourceChangeded(sender As Object, e As ResourceEventArgs)

      If TypeOf e.Resource Is BacnetNotificationClassResource Then

        ' Adding or removing a notification class resource re-adds the enum provider, so the list
        ' of classes offered is queried again.
        Me.NotificationClass.AddAttribute(New CustomEnumProviderAttribute("OnQueryNotificationClass", False, True))

      End If

    End Sub

  #End Region

  #Region "Operations"

    Public Sub ResetToDefaultValues()

      ' Enabled is cleared before the model is reset and saved.
      Enabled.Value = False

      Dim alarmConfigurationProperty As BacnetAlarmParametersProperty = DirectCast(Me.ModelObject, BacnetAlarmParametersProperty)

      If Not alarmConfigurationProperty Is Nothing Then
        alarmConfigurationProperty.ResetToDefaultValues()
      End If

      alarmConfigurationProperty.Save()

      Me.Save()

    End Sub

  #End Region

  End Class

  ''' <summary>
  ''' Bacnet analog alarm template view management
  ''' </summary>
  Public Class BacnetAnalogAlarmViewModel
    Inherits BacnetAlarmViewModel

  #Region "Properties"

    ''' <summary>
    ''' Indicate when a limit can be generated or not.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Limits enabled")>
    <Operational(False, PropertyOperationState.Active)>
    <GroupProperties(True)>
    Public ReadOnly Property LimitEnable As GenericProperty(Of BacnetLimitsPropertyViewModel)
      Get
        Return CType(Me.Properties("LimitEnable"), GenericProperty(Of BacnetLimitsPropertyViewModel))
      End Get
    End Property

    ''' <summary>
    ''' Value with limit applied on.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("High limit")>
    <DefaultValue(0)>
    <Operational(False, PropertyOperationState.Active)>
    Public ReadOnly Property HighLimit As PropertyWithUnits(Of Single)
      Get
        Return CType(Me.Properties("HighLimit"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' Value with limit applied on.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Low limit")>
    <DefaultValue(0)>
    <Operational(False, PropertyOperationState.Active)>
    Public ReadOnly Property LowLimit As PropertyWithUnits(Of Single)
      Get
        Return CType(Me.Properties("LowLimit"), PropertyWithUnits(Of Single))
      End Get
    End Property

    ''' <summary>
    ''' Value with limit applied on.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Deadband")>
    <DefaultValue(0)>
    <Operational(False, PropertyOperationState.Active)>
    Public ReadOnly Property DeadBand As PropertyWithUnits(Of Single)
      Get
        Return CType(Me.Properties("DeadBand"), PropertyWithUnits(Of Single))
      End Get
    End Property

  #End Region

  #Region "Constructor"

    Public Sub New(prop As BacnetAlarmParametersProperty)
      MyBase.New(prop)
    End Sub

  #End Region

  #Region "ViewModelObject overrides"

    Protected Overrides Sub InitializeViewProperties()

      MyBase.InitializeViewProperties()

      Dim alarmProp As BacnetAlarmParametersProperty = ModelObject

      AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of BacnetLimitsPropertyViewModel)(Me, "LimitEnable", ViewModelManager.GetViewModelObject(alarmProp.LimitEnable)))

      AddViewModelPropertyWithReference(alarmProp.HighLimit, New PropertyWithUnits(Of Single)(Me, "HighLimit"))

      AddViewModelPropertyWithReference(alarmProp.LowLimit, New PropertyWithUnits(Of Single)(Me, "LowLimit"))

      AddViewModelPropertyWithReference(alarmProp.DeadBand, New PropertyWithUnits(Of Single)(Me, "DeadBand"))

      Dim alarmIndex As Integer = Me.IndexOfProperty(Me.Enabled) + 1
      ' Each property is inserted at the same index, just after Enabled, in reverse order, so they
      ' end up as Enabled, LimitEnable, HighLimit, LowLimit, DeadBand. Adding a property here
      ' means inserting it at the right point in this reverse sequence.
      Me.MovePropertyToIndex(Me.DeadBand, alarmIndex)
      Me.MovePropertyToIndex(Me.LowLimit, alarmIndex)
      Me.MovePropertyToIndex(Me.HighLimit, alarmIndex)
      Me.MovePropertyToIndex(Me.LimitEnable, alarmIndex)

      ' The high and low limit flags start inactive. The call to
      ' UpdateConfigurationAfterEnabledChanged below then sets them from the current Enabled
      ' value.
      Me.LimitEnable.Value.HighLimit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Active))
      Me.LimitEnable.Value.LowLimit.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Active))

      ' The limit and deadband units are frozen before ChangeMeasurementSystem runs below.
      Me.HighLimit.FreezeUnits = True
      Me.LowLimit.FreezeUnits = True
      Me.DeadBand.FreezeUnits = True

      ' This must run after LimitEnable, HighLimit, LowLimit and DeadBand are added, because this
      ' override sets attributes on them too.
      Me.UpdateConfigurationAfterEnabledChanged()

      Me.ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)

    End Sub

    Protected Overrides Sub OnPropertyChanged(e As Global.Braretix.Shared.Properties.PropertyValueChangedEventArgs)

      If Me.ShouldHandleChange(e) Then

        Try

          Select Case True

            Case (e.RootEvent.Property Is Me.LimitEnable)
              ' Process need to temporary bypass the update so a boolean is turned on
              ' to allow the processing of models changes in view to update the model
              Me.ManualChange = True

              Me.UpdateConfigurationAfterLimitEnableChanged()

            ' Toggling a high or low limit flag only refreshes which limit values can be edited.
            ' ManualChange is not set for this case.
            Case (Me.LimitEnable IsNot Nothing AndAlso
              (e.RootEvent.Property Is Me.LimitEnable.Value.HighLimit OrElse
              e.RootEvent.Property Is Me.LimitEnable.Value.LowLimit))

              Me.UpdateLimitValueLimitEnableChanged()

          End Select

        Finally

          Me.ManualChange = False

        End Try

      End If

      MyBase.OnPropertyChanged(e)

    End Sub

  #End Region

  #Region "Update configuration"

    ''' <summary>
    ''' Method to update view model after a limit enable change.
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAfterLimitEnableChanged()

      Me.UpdateLimitEnableAttributes()

      Me.UpdateLimitValueLimitEnableChanged()

    End Sub

    ''' <summary>
    ''' Method to update high and low limit attributes.
    ''' </summary>
    Protected Sub UpdateLimitValueLimitEnableChanged()

      Me.UpdateHighLimitAttributes()
      Me.UpdateLowLimitAttributes()

    End Sub

  #End Region

    Protected Overrides Sub UpdateConfigurationAfterEnabledChanged()

      MyBase.UpdateConfigurationAfterEnabledChanged()

      Me.UpdateLimitEnableAttributes()
      Me.UpdateDeadBandAttributes()

      ' This runs after the LimitEnable attributes are updated, because each limit value depends
      ' on the alarm being enabled and on its own flag.
      Me.UpdateLimitValueLimitEnableChanged()

    End Sub

  #Region "PropertiesAttributes"

    ''' <summary>
    ''' Update limit enable attributes.
    ''' </summary>
    Protected Overridable Sub UpdateLimitEnableAttributes()

      If Me.LimitEnable IsNot Nothing Then

        Me.LimitEnable.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))
        Me.LimitEnable.Value.HighLimit.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))
        Me.LimitEnable.Value.LowLimit.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

      End If

    End Sub

    ''' <summary>
    ''' Update dead band attributes.
    ''' </summary>
    Protected Overridable Sub UpdateDeadBandAttributes()

      Me.DeadBand.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

    End Sub

    ''' <summary>
    ''' Update high limit attributes.
    ''' </summary>
    Protected Overridable Sub UpdateHighLimitAttributes()

      ' The high limit can be edited only while the alarm is enabled and its high-limit flag is
      ' set.
      Me.HighLimit.AddAttribute(If(Me.Enabled.Value AndAlso Me.LimitEnable.Value.HighLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

    End Sub

    ''' <summary>
    ''' Update low limit attributes.
    ''' </summary>
    Protected Overridable Sub UpdateLowLimitAttributes()

      ' The low limit can be edited only while the alarm is enabled and its low-limit flag is set.
      Me.LowLimit.AddAttribute(If(Me.Enabled.Value AndAlso Me.LimitEnable.Value.LowLimit.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

    End Sub

  #End Region

  End Class

  ''' <summary>
  ''' Bacnet binary alarm template view management
  ''' </summary>
  <Serializable()>
  Public Class BacnetBinaryAlarmViewModel
    Inherits BacnetAlarmViewModel

  #Region "Properties"

    ''' <summary>
    ''' Type of alarm.
    ''' </summary>
    ''' <returns></returns>
    <DisplayName("Alarm value")>
    <DefaultValue(False)>
    <Operational(False, PropertyOperationState.Active)>
    <CustomEnumProvider("OnQueryAlarmValue", False, True)>
    Public ReadOnly Property AlarmValue As GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("AlarmValue"), GenericProperty(Of Boolean))
      End Get
    End Property

  #End Region

  #Region "Constructor"

    Public Sub New(prop As BacnetAlarmParametersProperty)
      MyBase.New(prop)
    End Sub

  #End Region

  #Region "ViewModelObject overrides"

    Protected Overrides Sub InitializeViewProperties()

      MyBase.InitializeViewProperties()

      Dim alarmProp As BacnetAlarmParametersProperty = ModelObject

      ' The boolean AlarmValue is stored in the model's HighLimit field. The two handlers convert
      ' between True/False and 1/0, and they are found by name, so renaming them breaks the
      ' binding.
      AddViewModelPropertyWithReference(alarmProp.HighLimit, New GenericProperty(Of Boolean)(Me, "AlarmValue"), "OnModelHighLimitValueChanged", "OnViewHighLimitValueChanged")

      ' The alarm value is shown right after Enabled.
      Me.MovePropertyToIndex(Me.AlarmValue, Me.IndexOfProperty(Me.Enabled) + 1)

      Me.UpdateConfigurationAfterEnabledChanged()

    End Sub

    Private Sub OnModelHighLimitValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)

      Dim newValue As Boolean

      Try
        ' Only a model value of 1 gives True. Any other number gives False, and a value that
        ' cannot be converted leaves newValue at its default of False.
        newValue = CInt(modelProp.Value) = 1
      Catch ex As Exception
        'Set to default value.
      End Try
      viewProp.FastSetValue(newValue)

    End Sub

    Private Sub OnViewHighLimitValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)

      ' The model stores the alarm value as 1 for True and 0 for False.
      modelProp.FastSetValue(If(CBool(viewProp.Value), 1, 0))

    End Sub

  #End Region

  #Region "Configuration update"

    Protected Overrides Sub UpdateConfigurationAfterEnabledChanged()

      MyBase.UpdateConfigurationAfterEnabledChanged()

      Me.UpdateAlarmValueAttributes()

    End Sub

  #Region "PropertiesAttributes"

    ''' <summary>
    ''' Update alarm value attributes.
    ''' </summary>
    Protected Overridable Sub UpdateAlarmValueAttributes()

      Me.AlarmValue.AddAttribute(If(Me.Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Active)))

    End Sub

  #End Region

  #End Region

  #Region "Model/View properties sync"

    ''' <summary>
    ''' Reinitialize possible alarm values of the alarm value enum property.
    ''' </summary>
    Protected Sub RefreshAlarmValues()

      ' The old provider is removed first so that only one CustomEnumProviderAttribute stays on
      ' AlarmValue.
      Me.AlarmValue.RemoveAttribute(Of CustomEnumProviderAttribute)()
      Me.AlarmValue.AddAttribute(New CustomEnumProviderAttribute("OnQueryAlarmValue", False, True))

    End Sub

    Protected Function OnQueryAlarmValue(prop As ObjectProperty) As List(Of PropertyEnumMember)

      ' The values offered come from the enumeration of this alarm's resource.
      Return BacnetEnumerationResourceHelper.GetEnumerationResourcePropertyEnumMembers(Me.Resource, True)

    End Function

    Protected Overrides Sub UpdateValueFormat()
      Me.RefreshAlarmValues()
    End Sub

  #End Region

  End Class

End Namespace
