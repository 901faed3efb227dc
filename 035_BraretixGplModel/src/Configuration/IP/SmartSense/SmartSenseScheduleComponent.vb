' Keeps the schedules of one schedule component in line with its selected schedule mode, its
' enabled state and the project's measurement system. Assigning schedules builds or renames the
' schedule at index 0 from a named template and removes every later schedule. The component
' reaches its project through a resource manager taken from its owning entity, so setup waits
' until a device platform is reachable. Changes to Enabled and ScheduleMode drive the schedule
' updates. Schedules inserted later are adjusted through the collection's Inserted event. A
' reentrancy flag keeps the component's own edits from triggering these reactions again.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.SmartSense
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' SmartSense Schedule component.
  ''' </summary>
  <Serializable()>
  <ObjectXmlWriter(GetType(SmartSenseScheduleComponentXmlWriter))>
  Public Class SmartSenseScheduleComponent
    Inherits SmartSenseEntityOwnableComponent
    Implements ISmartSenseEntity

    ''' <summary>
    ''' Default shown for Name through its DefaultValue attribute.
    ''' </summary>
    Public Const DefaultComponentName As String = "Schedule Component"

#Region "Member declaration"

    ''' <summary>
    ''' Not serialized and set only through SetResourceManager. Project and DevicePlatform are
    ''' derived from it, so both stay Nothing until an owning entity supplies a common resource.
    ''' </summary>
    <NonSerialized>
    Private m_ResourceManager As ResourceManager

    ''' <summary>
    ''' Reentrancy flag. While it is True, ShouldHandleChange returns False, so edits made by the
    ''' component's own reactions do not start another Enabled or ScheduleMode reaction.
    ''' </summary>
    <NonSerialized>
    Private m_ManualChange As Boolean

    ''' <summary>
    ''' Makes InternalSetupScheduleComponent run at most once per instance. Because it is not
    ''' serialized, a deserialized instance runs setup again.
    ''' </summary>
    <NonSerialized>
    Private m_Initialized As Boolean

#End Region ' Member declaration

#Region "Properties declaration"

    Private ReadOnly Property DeviceName As String Implements ISmartSenseEntity.Name
      Get
        Return Name.Value
      End Get
    End Property


    ''' <summary>
    ''' Nothing when there is no resource manager or no project. SetupScheduleComponent treats that
    ''' as "not ready yet".
    ''' </summary>
    Public ReadOnly Property DevicePlatform As Platform
      Get
        Return Project?.DevicePlatform
      End Get
    End Property

    ''' <summary>
    ''' Gets the object that contains global settings for the project.
    ''' </summary>
    Public ReadOnly Property Project As Project
      Get
        Return ResourceManager?.Project
      End Get
    End Property

    ''' <summary>
    ''' Gets the owner resource manager.
    ''' </summary>
    Public ReadOnly Property ResourceManager As ResourceManager
      Get
        Return m_ResourceManager
      End Get
    End Property

    ''' <summary>
    ''' The component name.
    ''' </summary>
    <Browsable(False)>
    <Category("General")>
    <DisplayName("Name")>
    <DefaultValue(DefaultComponentName)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Gets/sets a value indicating if the component is activated.
    ''' </summary>
    <Browsable(False)>
    <Category("General")>
    <DisplayName("Enabled")>
    <DefaultValue(False)>
    <Cancellable(False)>
    Public ReadOnly Property Enabled As GenericProperty(Of Boolean)
      Get
        ' The key must match the name registered in InitializeProperties, or the lookup cannot
        ' return this property.
        Return DirectCast(Properties.Item("Enabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Gets/sets the schedule mode.
    ''' </summary>
    <Category("General")>
    <DisplayName("Mode")>
    <DefaultValue(1)>
    <CustomEnumProvider("OnQueryScheduleModes", False, True)>
    Public ReadOnly Property ScheduleMode As GenericProperty(Of SmartSenseScheduleMode)
      Get
        Return DirectCast(Properties.Item("ScheduleMode"), GenericProperty(Of SmartSenseScheduleMode))
      End Get
    End Property

    ''' <summary>
    ''' Gets the schedules list.
    ''' </summary>
    <Category("General")>
    <DisplayName("Schedules")>
    <ManageableCollection(True)>
    <StaticCollectionMember(True)>
    <CollectionValidationMode(CollectionValidationMode.Items)>
    <BindableProperty(False)>
    Public ReadOnly Property Schedules As GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseSchedule))
      Get
        Return DirectCast(Properties.Item("Schedules"), GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseSchedule)))
      End Get
    End Property

    ''' <summary>
    ''' Gets/sets a value indicating if the schedule is accessible only with read operation.
    ''' </summary>
    <Category("Security")>
    <DisplayName("Read only")>
    <DefaultValue(False)>
    Public ReadOnly Property AccessReadOnly As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Properties.Item("AccessReadOnly"), GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Gets the SmartSense schedule role.
    ''' </summary>
    <Browsable(False)>
    <Category("Security")>
    <DisplayName("Role")>
    <DefaultValue(0)>
    <CustomEnumProvider("OnQueryAccessRights", False, True)>
    Public ReadOnly Property AccessRight As GenericProperty(Of SmartSenseAccessRight)
      Get
        Return DirectCast(Properties.Item("AccessRight"), GenericProperty(Of SmartSenseAccessRight))
      End Get
    End Property

    <Category("Security")>
    <DisplayName("Use schedules in my PERSONIFY")>
    <DefaultValue(False)>
    Public ReadOnly Property ShowSchedulesInPca As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Properties.Item("ShowSchedulesInPca"), GenericProperty(Of Boolean))
      End Get
    End Property

    Public ReadOnly Property IsComputingConfigurationCrcData As Boolean
      Get
        ' Falls back to False when no owner in the chain provides CRC data.
        Return If(Me.NearestOwner(Of ISmartSenseConfigurationCrcDataProvider)()?.IsComputingConfigurationCrcData, False)
      End Get
    End Property

#End Region ' Properties declaration

#Region "Construction"

    ''' <summary>
    ''' Creates a new instance of the <see cref="SmartSenseScheduleComponent"/> class.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Creates a new instance of the <see cref="SmartSenseScheduleComponent"/> class.
    ''' Called for object deserialization only.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      ' Deserialized properties are routed through DeserializeProperty, where Schedules gets its
      ' own handling.
      MyBase.New(info, context)
    End Sub

#End Region ' Construction

#Region "Properties handling"

    ''' <summary>
    ''' Registers each property under the key its accessor looks up, then hooks the initial schedule
    ''' collection and calls Save once all properties exist.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of Boolean)(Me, "Enabled"))
      AddProperty(New GenericProperty(Of SmartSenseScheduleMode)(Me, "ScheduleMode"))
      ' Schedules starts with a fresh empty collection, so Schedules.Value is not Nothing straight
      ' after initialization.
      AddProperty(New GenericProperty(Of SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseSchedule))(Me, "Schedules", New SmartSenseEntityOwnableObjectPropertyContainerCollection(Of SmartSenseSchedule)))
      AddProperty(New GenericProperty(Of Boolean)(Me, "AccessReadOnly"))
      AddProperty(New GenericProperty(Of SmartSenseAccessRight)(Me, "AccessRight"))
      AddProperty(New GenericProperty(Of Boolean)(Me, "ShowSchedulesInPca"))

      ' Registers the collection elements change handlers.
      RegisterScheduleCollectionHandlers(Schedules.Value)

      Save()
    End Sub

    Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
      ' Select Case True runs the first Case whose condition holds. Only the Schedules property is
      ' diverted; every other property goes to the base implementation.
      Select Case True
        Case prop Is Schedules
          DeserializeSchedulesProperty(prop, info)

        Case Else
          MyBase.DeserializeProperty(prop, info)
      End Select
    End Sub

    Private Sub DeserializeSchedulesProperty(prop As ObjectProperty, info As SerializationInfo)
      Dim value As Object = Nothing
      ' A missing entry leaves value as Nothing, so the property keeps the collection created in
      ' InitializeProperties.
      SerializationTools.TryGetElementInSerializationInfo(info, "Schedules", value)

      ' A stored value whose type cannot be assigned to the property is ignored rather than cast.
      If value IsNot Nothing AndAlso prop.ValueType.IsAssignableFrom(value.GetType()) Then
        prop.FastSetValue(value)
        prop.Save()
      End If
    End Sub

    ''' <summary>
    ''' Sets the resource manager container for this component.
    ''' </summary>
    Public Sub SetResourceManager(newResourceManager As ResourceManager)
      ' Passing the current manager again, including Nothing twice, raises no change callback.
      If newResourceManager Is m_ResourceManager Then Return

      ' The field is replaced before the callback, so OnResourceManagerChanged already sees the
      ' new Project.
      Dim oldResourceManager = m_ResourceManager : m_ResourceManager = newResourceManager
      OnResourceManagerChanged(oldResourceManager, newResourceManager)
    End Sub

    ''' <summary>
    ''' Called when resource manager container changed.
    ''' </summary>
    ''' <param name="oldResourceManager">Old resource manager.</param>
    ''' <param name="newResourceManager">New resource manager.</param>
    Protected Overridable Sub OnResourceManagerChanged(oldResourceManager As ResourceManager, newResourceManager As ResourceManager)
      ' Without a project the measurement system is not reapplied, and the schedule's unit stays
      ' as it was.
      If Project IsNot Nothing Then
        ChangeMeasurementSystem(Project.MeasurementSystem)
      End If
    End Sub

    Public Function GetCommonResource() As SmartSenseCommonResource Implements ISmartSenseEntity.GetCommonResource
      ' Nothing when the component has no owning entity.
      Return OwningEntity?.GetCommonResource()
    End Function

    ''' <summary>
    ''' Called when the owning Controller has been changed.
    ''' </summary>
    ''' <param name="oldEntity">Old owning entity.</param>
    ''' <param name="newEntity">New owning entity.</param>
    Protected Overrides Sub OnOwningEntityChanged(oldEntity As ISmartSenseEntity, newEntity As ISmartSenseEntity)
      MyBase.OnOwningEntityChanged(oldEntity, newEntity)

      ' Retrieves the new resource manager from the new controller.
      SetResourceManager(GetCommonResource()?.ResourceManager)
    End Sub

#End Region ' Properties handling

#Region "Validation"

    Private Sub Validate() Implements IValidatable.Validate
      ValidateProperties()
    End Sub

#End Region ' Validation

#Region "Schedule infrastructure"

    Public Sub SetupScheduleComponent()
      ' Calls made before a device platform is reachable do nothing and can be repeated later. The
      ' flag is set before the setup work, so a nested call does not run setup twice.
      If Not m_Initialized AndAlso DevicePlatform IsNot Nothing Then
        m_Initialized = True

        InternalSetupScheduleComponent()
      End If
    End Sub

    Protected Overridable Sub InternalSetupScheduleComponent()
      ' Guards against a Schedules property or value that is not there.
      If Schedules?.Value Is Nothing Then
        Return
      End If

      ' Handlers are rehooked first so that OnScheduleAdded sees schedules created by
      ' AssignSchedules. Operational attributes are then set from Enabled, and Save runs last.
      RefreshSchedulesCollectionHandlers()
      AssignSchedules()
      UpdateConfigurationAttributes()
      Save()
    End Sub

    Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
      ' A change is acted on only when it is not self-made, actually changed a value and did not
      ' come from deserialization.
      If m_ManualChange Then
        Return False
      End If

      If Not e.RootEvent.ValueChanged Then
        Return False
      End If

      If InDeserializationProcess Then
        Return False
      End If

      Return True
    End Function

    Protected Function ShouldHandleAttributes() As Boolean
      ' Attribute updates are skipped during deserialization and while a bulk update is open.
      If InDeserializationProcess Then
        Return False
      End If

      If InUpdate Then
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' The Inserted handler moves to a replacement collection whatever m_ManualChange holds, so a
    ''' new collection is always watched.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      ' Schedules collection changed.
      If e.RootEvent.Property Is Schedules AndAlso e.RootEvent.ValueChanged Then
        ' Unregisters from old collection.
        If e.OldValue IsNot Nothing Then UnregisterScheduleCollectionHandlers(DirectCast(e.OldValue, ObjectPropertyContainerCollection(Of SmartSenseSchedule)))

        ' Registers to the new collection.
        If e.NewValue IsNot Nothing Then RegisterScheduleCollectionHandlers(DirectCast(e.NewValue, ObjectPropertyContainerCollection(Of SmartSenseSchedule)))
      End If

      If ShouldHandleChange(e) Then
        ' The flag is raised for the whole reaction, and Finally resets it to False even if an
        ' update throws.
        m_ManualChange = True
        Try
          Select Case True
            ' At most one branch runs. Changes to any other property fall through to the base
            ' call.
            Case e.RootEvent.Property Is Enabled
              UpdateConfigurationAfterEnabledChanged()

            Case e.RootEvent.Property Is ScheduleMode
              UpdateConfigurationAfterScheduleModeChanged()

          End Select
        Finally
          m_ManualChange = False
        End Try
      End If

      ' The base notification runs after the component's own reaction.
      MyBase.OnPropertyChanged(e)
    End Sub

    Private Sub UpdateConfigurationAfterEnabledChanged()
      ' Updates the enabled state of all contained schedules.
      For Each schedule In Schedules.Value
        ' Schedules without a holder are skipped. The rest take the component's Enabled value.
        Dim scheduleHolder = schedule.GetScheduleHolder()
        If scheduleHolder IsNot Nothing Then
          scheduleHolder.ReferenceManagementEnabledProperty.Value = Enabled.Value
        End If
      Next

      ' Enabled drives both the ScheduleMode and the Schedules operational attributes, so both are
      ' refreshed here.
      If ShouldHandleAttributes() Then
        UpdateScheduleModeOperationalState()
        UpdateSchedulesOperationalState()
      End If
    End Sub

    Private Sub UpdateConfigurationAfterScheduleModeChanged()
      ' Updates the schedules output value unit.
      AssignSchedules()
    End Sub

    ''' <summary>
    ''' The template is applied before insertion. The Inserted handler then still overrides the
    ''' enabled state and value unit of the new schedule.
    ''' </summary>
    Private Function CreateSchedule(scheduleIndex As Integer, scheduleName As String, scheduleTemplate As SmartSenseScheduleTemplate) As SmartSenseSchedule
      Dim schedule = New SmartSenseSchedule(scheduleName)
      ApplyTemplate(schedule, scheduleTemplate)
      Schedules.Value.Insert(scheduleIndex, schedule)

      Return schedule
    End Function

    Private Function GetSchedule(scheduleIndex As Integer) As SmartSenseSchedule
      ' ElementAtOrDefault returns Nothing for an index out of range, for example index 0 of an
      ' empty collection.
      Return Schedules?.Value?.ElementAtOrDefault(scheduleIndex)
    End Function

    Private Sub RemoveSchedule(scheduleIndex As Integer)
      Dim schedule = GetSchedule(scheduleIndex)
      ' A missing index is ignored.
      If schedule IsNot Nothing Then
        Schedules.Value.Remove(schedule)
      End If
    End Sub

    Private Sub RefreshSchedulesCollectionHandlers()
      UnregisterScheduleCollectionHandlers(Schedules.Value)
      RegisterScheduleCollectionHandlers(Schedules.Value)
    End Sub

    Private Sub RegisterScheduleCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseSchedule))
      AddHandler collection.Inserted, AddressOf OnScheduleAdded
    End Sub

    Private Sub UnregisterScheduleCollectionHandlers(collection As ObjectPropertyContainerCollection(Of SmartSenseSchedule))
      RemoveHandler collection.Inserted, AddressOf OnScheduleAdded
    End Sub

    ''' <summary>
    ''' Runs for each insertion into the watched collection and gives the new schedule the
    ''' component's Enabled value and the unit for the current mode.
    ''' </summary>
    Private Sub OnScheduleAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseSchedule))
      ' Don't care if the list changed because of deserialization source anyway the element should be initialize also done by deserialized.
      If InDeserializationProcess Then Return

      ' The previous flag value is restored, not cleared, so an insertion nested inside
      ' OnPropertyChanged leaves the flag raised for the rest of that reaction.
      Dim old = m_ManualChange : m_ManualChange = True
      Try
        Dim schedule = e.Element
        If schedule IsNot Nothing Then
          ' Updates the schedule enabled state.
          Dim scheduleHolder = schedule.GetScheduleHolder()
          If scheduleHolder IsNot Nothing Then scheduleHolder.ReferenceManagementEnabledProperty.Value = Enabled.Value

          ' Updates the schedule output value unit.
          Dim currentSystem = If(Project IsNot Nothing, Project.MeasurementSystem, MeasurementSystem.Metric)
          schedule.ScheduleValueUnit.Value = GetScheduleValueUnit(ScheduleMode.Value, currentSystem)
        End If
      Finally
        m_ManualChange = old
      End Try
    End Sub

    ''' <summary>
    ''' Applies the schedule template.
    ''' </summary>
    Private Sub ApplyTemplate(schedule As SmartSenseSchedule, scheduleTemplate As SmartSenseScheduleTemplate)
      ' Without both a schedule and a template nothing is applied.
      If schedule Is Nothing OrElse
        scheduleTemplate Is Nothing Then
        Return
      End If

      ' The BeginUpdate/EndUpdate pair brackets every template write, and Finally closes the
      ' bracket even when a write fails.
      schedule.BeginUpdate()

      Try
        ' Each key is a property query resolved against the schedule. Keys that resolve to no
        ' property are skipped.
        For Each keyValuePair In scheduleTemplate.PropertyValues
          ' Each key is guarded separately, so one failing value does not stop the remaining keys.
          Try
            Dim prop = ObjectPropertyQueryHelper.TryResolvePropertyFromQuery(schedule, keyValuePair.Key)
            If prop IsNot Nothing Then
              ' The comparison ignores case. For example, "Occupancy" against "OCCUPANCY" leaves
              ' the name untouched.
              If prop Is schedule.Name Then
                ' Sets value only if different. This will ensure that the property will never be set to a empty value which could occur in offline mode.
                If Not String.Equals(CStr(prop.Value), CStr(keyValuePair.Value), StringComparison.InvariantCultureIgnoreCase) Then
                  prop.Value = keyValuePair.Value
                End If
              Else
                ' Read-only properties are written through FastSetValue instead of Value. Every
                ' written property is then saved.
                If prop.IsReadOnly Then
                  prop.FastSetValue(keyValuePair.Value)
                Else
                  prop.Value = keyValuePair.Value
                End If
              End If

              prop.Save()
            End If
          Catch ex As Exception
            ' Make sure exceptions are properly caught.
          End Try
        Next
      Catch ex As Exception
      Finally
        schedule.EndUpdate()
      End Try
    End Sub

    Public Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
      ' Only the schedule at index 0 is updated, which matches AssignSchedules keeping a single
      ' schedule.
      Dim schedule = GetSchedule(0)
      If schedule IsNot Nothing Then
        schedule.ScheduleValueUnit.Value = GetScheduleValueUnit(ScheduleMode.Value, newSystem)
      End If
    End Sub

    ''' <summary>
    ''' Only the single-setpoint mode has a unit. With US it gives Fahrenheit and with Metric it
    ''' gives Celsius. Every other mode gives None for any system.
    ''' </summary>
    Private Function GetScheduleValueUnit(mode As SmartSenseScheduleMode, system As MeasurementSystem) As EngineeringUnits
      Select Case mode
        Case SmartSenseScheduleMode.SingleSetpointSchedule
          Return If(system = MeasurementSystem.US, EngineeringUnits.Fahrenheit, EngineeringUnits.Celsius)

        Case Else
          Return EngineeringUnits.None
      End Select
    End Function

    Protected Overridable Sub UpdateConfigurationAttributes()
      UpdateOperationalStates()
    End Sub

    Private Sub UpdateOperationalStates()
      UpdateScheduleModeOperationalState()
      UpdateSchedulesOperationalState()
    End Sub

    ''' <summary>
    ''' Enabled marks ScheduleMode operational. Disabled marks it non-operational and read-only.
    ''' UpdateSchedulesOperationalState applies the same rule to Schedules.
    ''' </summary>
    Private Sub UpdateScheduleModeOperationalState()
      If Enabled.Value Then
        ScheduleMode.AddAttribute(New OperationalAttribute(True))
      Else
        ScheduleMode.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
      End If
    End Sub

    Private Sub UpdateSchedulesOperationalState()
      If Enabled.Value Then
        Schedules.AddAttribute(New OperationalAttribute(True))
      Else
        Schedules.AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
      End If
    End Sub

#End Region ' Schedule infrastructure

#Region "Schedule assignment"

    Private Sub AssignSchedules()
      Dim defaultScheduleName As String
      Dim defaultScheduleTemplateNameMetric As String
      Dim defaultScheduleTemplateNameUS As String

      ' Each mode gives a schedule name plus metric and US template names. The single-setpoint
      ' mode uses a fixed name and separate templates. The occupancy modes use the enum
      ' description and share one template for both systems. Any other mode throws
      ' NotImplementedException.
      Select Case ScheduleMode.Value
        Case SmartSenseScheduleMode.SingleSetpointSchedule
          defaultScheduleName = "Temperature setpoint schedule"
          defaultScheduleTemplateNameMetric = "TemperatureSetpointMetricScheduleTemplate"
          defaultScheduleTemplateNameUS = "TemperatureSetpointUSScheduleTemplate"

        Case SmartSenseScheduleMode.OccupancySchedule
          defaultScheduleName = EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), ScheduleMode.Value)
          defaultScheduleTemplateNameMetric = "OccupancyScheduleTemplate"
          defaultScheduleTemplateNameUS = "OccupancyScheduleTemplate"

        Case SmartSenseScheduleMode.OccupancySetpointsSchedule
          defaultScheduleName = EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), ScheduleMode.Value)
          defaultScheduleTemplateNameMetric = "OccupancySetpointsScheduleTemplate"
          defaultScheduleTemplateNameUS = "OccupancySetpointsScheduleTemplate"

        Case SmartSenseScheduleMode.OccupancyCoolingSetpointsSchedule
          defaultScheduleName = EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), ScheduleMode.Value)
          defaultScheduleTemplateNameMetric = "OccupancyCoolingSetpointsScheduleTemplate"
          defaultScheduleTemplateNameUS = "OccupancyCoolingSetpointsScheduleTemplate"

        Case SmartSenseScheduleMode.OccupancyHeatingSetpointsSchedule
          defaultScheduleName = EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), ScheduleMode.Value)
          defaultScheduleTemplateNameMetric = "OccupancyHeatingSetpointsScheduleTemplate"
          defaultScheduleTemplateNameUS = "OccupancyHeatingSetpointsScheduleTemplate"

        Case Else
          Throw New NotImplementedException($"The schedule mode {ScheduleMode.Value} is not supported.")
      End Select

      ' The schedule at index 0 is reused or created, and its schedule reference management takes
      ' the component's Enabled value.
      GetOrCreateSchedule(0, defaultScheduleName, defaultScheduleTemplateNameMetric, defaultScheduleTemplateNameUS).Schedule.Value.ReferenceManagementEnabledProperty.Value = Enabled.Value

      ' Remove all other schedules.
      For i = Schedules.Value.Count - 1 To 1 Step -1
        RemoveSchedule(i)
      Next
    End Sub

    Private Function GetOrCreateSchedule(scheduleIndex As Integer, scheduleName As String, scheduleTemplateNameMetric As String, scheduleTemplateNameUS As String) As SmartSenseSchedule
      ' With no project, Project?.MeasurementSystem is Nothing, the comparison yields Nothing and
      ' If takes the metric template.
      Dim defaultScheduleTemplate = If(Project?.MeasurementSystem = MeasurementSystem.US, SmartSenseScheduleTemplateManager.GetScheduleTemplate(scheduleTemplateNameUS), SmartSenseScheduleTemplateManager.GetScheduleTemplate(scheduleTemplateNameMetric))

      Dim schedule = GetSchedule(scheduleIndex)
      ' An existing schedule whose name already matches, ignoring case, is returned as it is, and
      ' its template is not reapplied.
      If schedule Is Nothing Then
        ' Create schedule if it doesn't exist.
        schedule = CreateSchedule(scheduleIndex, scheduleName, defaultScheduleTemplate)
      ElseIf Not String.Equals(schedule.Name.Value, scheduleName, StringComparison.InvariantCultureIgnoreCase) Then
        ' Update schedule properties.
        schedule.Name.Value = scheduleName
        schedule.Name.Save()
        ApplyTemplate(schedule, defaultScheduleTemplate)
      End If

      Return schedule
    End Function

    Public Function GetAccessRightRoleName() As String
      ' Returns an empty string when the AccessRight property is not there.
      If AccessRight?.Value Is Nothing Then Return String.Empty

      Return GetAccessRightRoleName(AccessRight.Value)
    End Function

    Public Shared Function GetAccessRightRoleName(right As SmartSenseAccessRight) As String
      ' The first SmartSenseRoleNameAttribute on the enum member supplies the role name. A member
      ' without one gives an empty string.
      Dim attribute = EnumTools.GetEnumMemberAttributes(Of SmartSenseRoleNameAttribute)(GetType(SmartSenseAccessRight), right).FirstOrDefault()

      Return If(attribute Is Nothing, String.Empty, attribute.RoleName)
    End Function

#End Region ' Schedule assignment

#Region "Schedule enums"

    Private Function OnQueryScheduleModes() As List(Of PropertyEnumMember)
      ' Lists the five supported modes in a fixed order with their enum descriptions. These are
      ' the same modes AssignSchedules handles.
      Dim result As New List(Of PropertyEnumMember)(New PropertyEnumMember() {
              New PropertyEnumMember(SmartSenseScheduleMode.SingleSetpointSchedule, EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), SmartSenseScheduleMode.SingleSetpointSchedule)),
              New PropertyEnumMember(SmartSenseScheduleMode.OccupancySchedule, EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), SmartSenseScheduleMode.OccupancySchedule)),
              New PropertyEnumMember(SmartSenseScheduleMode.OccupancySetpointsSchedule, EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), SmartSenseScheduleMode.OccupancySetpointsSchedule)),
              New PropertyEnumMember(SmartSenseScheduleMode.OccupancyCoolingSetpointsSchedule, EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), SmartSenseScheduleMode.OccupancyCoolingSetpointsSchedule)),
              New PropertyEnumMember(SmartSenseScheduleMode.OccupancyHeatingSetpointsSchedule, EnumTools.GetEnumMemberDescription(GetType(SmartSenseScheduleMode), SmartSenseScheduleMode.OccupancyHeatingSetpointsSchedule))
          })

      Return result
    End Function

    Private Function OnQueryAccessRights() As List(Of PropertyEnumMember)
      Dim result As New List(Of PropertyEnumMember)
      ' Walks numeric values downward from Administrator to 0 and lists each one with its
      ' description. For example, if Administrator were 2, the list would be 2, 1, 0. Do...Loop
      ' While always adds Administrator first.
      Dim currentRight = SmartSenseAccessRight.Administrator
      Do
        result.Add(New PropertyEnumMember(currentRight, EnumTools.GetEnumMemberDescription(GetType(SmartSenseAccessRight), currentRight)))
        currentRight = CType(currentRight - 1, SmartSenseAccessRight)
      Loop While currentRight >= 0

      Return result
    End Function

#End Region ' Schedule enums

  End Class

End Namespace
