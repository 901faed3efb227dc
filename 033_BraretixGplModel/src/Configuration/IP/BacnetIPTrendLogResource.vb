Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ConfigurationResources
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Connectors.Persistency
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP
    ''' <summary>
    ''' Resource defining a BACnet Trend Log object
    ''' </summary>
    <Serializable>
    <PresentValueCompatible(False)>
    <Description("Trend Log")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.All)>
    <ResourceConfigurationInfo("BacnetTrendLog")>
    <ResourceBlockInfo(GetType(LiveTrendLog))>
    <ObjectXmlReader(GetType(BacnetIPTrendLogResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPTrendLogResourceXmlWriter))>
    Public Class BacnetIPTrendLogResource
        Inherits BacnetIPObjectResource
        Implements IBacnetIPAlarmProvider

        ' The Object Instance Identifier for Trend Log objects is defined as the associated device or object instance added to
        ' an offset that is a multiple of this value.
        Public Const ObjectInstanceIdOffset As Integer = 100000

        ''' <summary>
        ''' Object type
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.trendLog
            End Get
        End Property

        ' Trend log source
        ''' <summary>
        ''' The Object_Property_Reference that specifies the source of the data to be logged
        ''' </summary>
        <DisplayName("Source")>
        <Category("Data Source")>
        <XmlElementName("LogDeviceObjectProperty")>
        <MergeInParent(True)>
        <MergableProperty(False)>
        Public ReadOnly Property Source As GenericProperty(Of BacnetIPObjectReference)
            Get
                Return Properties("Source")
            End Get
        End Property

        ''' <summary>
        ''' The placeholder receives the name of the logged object.
        ''' </summary>
        Private Const TrendLogObjectNameStringFormat As String = "{0} Trend Log"

        <NonSerialized>
        Private m_ManualChange As Boolean

        ' Trending properties
        ''' <summary>
        ''' TRUE if logging is active
        ''' </summary>
        <DefaultValue(True)>
        <DisplayName("Enabled")>
        <Category("Trending")>
        <XmlElementName("Enable")>
        <Reportable(True, 20, "Trending Enabled")>
        Public ReadOnly Property LoggingEnabled As GenericProperty(Of Boolean)
            Get
                Return Properties("LoggingEnabled")
            End Get
        End Property

        ''' <summary>
        ''' Type of LOG_BUFFER entries
        ''' </summary>
        <DisplayName("Logging type")>
        <Category("Trending")>
        <ValueRepresentation(ValueRepresentation.Text)>
        <DefaultValue(BacnetIPTrendLoggingType.Polled)>
        <CustomEnumProvider("OnQueryLoggingType", False, True)>
        Public ReadOnly Property LoggingType As GenericProperty(Of BacnetIPTrendLoggingType)
            Get
                Return Properties("LoggingType")
            End Get
        End Property

        ' Buffer properties
        ''' <summary>
        ''' Maximum number of log entries that may be stored in the Log_Buffer
        ''' </summary>
        <DisplayName("Buffer size")>
        <Category("Log Buffer")>
        <DefaultValue(672)>
        <Range(1, 50000)>
        Public ReadOnly Property BufferSize As GenericProperty(Of Integer)
            Get
                ' With the defaults, 672 entries at the 900 s interval hold 7 days of samples (672
                ' × 900 s = 604800 s).
                Return Properties("BufferSize")
            End Get
        End Property
        ''' <summary>
        ''' TRUE if the logging mechanism should be stopped (i.e., Enable turned to FALSE) by its internal
        ''' algorithms when BufferSize buffer entries have been written. FALSE if the logging mechanism may continue
        ''' accumulating data by overwriting the oldest buffer entries when BufferSize buffer entries have been written
        ''' </summary>
        <DisplayName("Stop when full")>
        <Category("Log Buffer")>
        <DefaultValue(False)>
        Public ReadOnly Property StopWhenFull As GenericProperty(Of Boolean)
            Get
                Return Properties("StopWhenFull")
            End Get
        End Property

        ' Logging parameters
        ''' <summary>
        ''' Interval between sampling *polled* property values, in seconds
        ''' </summary>
        <DisplayName("Logging interval")>
        <Category("Logging Parameters")>
        <DefaultValue(900)>
        <NumericPrecision(2)>
        <Range(1, 65535)>
        Public ReadOnly Property LogInterval As PropertyWithUnits(Of Single)
            Get
                ' Applies to Polled logging only. In Cov mode it is marked not used.
                Return Properties("LogInterval")
            End Get
        End Property

        ''' <summary>
        ''' Interval between sampling when COV subscription subscription is active
        ''' </summary>
        <DisplayName("Fallback poll interval")>
        <Category("Logging Parameters")>
        <DefaultValue(900)>
        <NumericPrecision(2)>
        <Range(1, 65535)>
        <Operational(False)> ' we use a not-the-default here to hide this property in the config dialog but not in the block
        Public ReadOnly Property FallbackPollInterval As PropertyWithUnits(Of Single)
            Get
                ' Applies to Cov logging only.
                Return Properties("FallbackPollInterval")
            End Get
        End Property

        ''' <summary>
        ''' INTEGER if TRUE the polling sampling interval is aligned with wall-clock time. If FALSE, the polling
        ''' interval has no relationship to wall-clock time. Polling Trend Logs only.
        ''' </summary>
        <DisplayName("Align intervals")>
        <Category("Logging Parameters")>
        <DefaultValue(True)>
        Public ReadOnly Property AlignIntervals As GenericProperty(Of Boolean)
            Get
                Return Properties("AlignIntervals")
            End Get
        End Property

        ''' <summary>
        ''' Indicates that the trend log description property will be kept in sync between the trend log object and the
        ''' owner object
        ''' </summary>
        <DefaultValue(True)>
        <Browsable(False)>
        Public ReadOnly Property DescriptionSynchronizeWithOwner As GenericProperty(Of Boolean)
            Get
                Return Properties("DescriptionSynchronizeWithOwner")
            End Get
        End Property

        ''' <summary>
        ''' Integer added to the wall-clock time that defines the polling intervals. Polling Trend Logs only.
        ''' </summary>
        <DisplayName("Interval offset")>
        <Category("Logging Parameters")>
        <DefaultValue(0)>
        <Operational(True)>
        Public ReadOnly Property IntervalOffset As PropertyWithUnits(Of Single)
            Get
                ' Available only for Polled logging with logging enabled and AlignIntervals set.
                Return Properties("IntervalOffset")
            End Get
        End Property

        ''' <summary>
        ''' Minimum amount of change in the monitored Trend Log source's Present_Value property resulting in
        ''' another Trend Log data entry. Propagated to the Increment associated with the monitored Trend Log
        ''' source's Present_Value property if COV reporting is used. If the value derived from the <see cref="Source"/> is merely
        ''' Sample-and-Average, the difference between the existing and latest averages must be at least this
        ''' amount to solicit the next buffer entry. COV Trend Logs only.
        ''' </summary>
        <DisplayName("COV increment")>
        <Category("Logging Parameters")>
        <DefaultValue(0)>
        <Operational(False)>
        <XmlElementPath("Configuration\ClientCovIncrement")>
        <XmlElementName("RealIncrement")>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                ' Used only for Cov logging, and never for binary or multistate sources.
                Return Properties("CovIncrement")
            End Get
        End Property

        ''' <summary>
        ''' Elapsed time (in seconds) between multiple subscriptions for Trend Log data
        ''' </summary>
        <DisplayName("COV subscription time")>
        <Category("Logging Parameters")>
        <DefaultValue(21600)>
        <Range(10, 86400)>
        <Operational(False)>
        Public Overridable ReadOnly Property CovResubscriptionInterval As PropertyWithUnits(Of Single)
            Get
                ' The default of 21600 s is 6 hours. Applies to Cov logging only.
                Return Properties("CovResubscriptionInterval")
            End Get
        End Property

        ''' <summary>
        ''' Notifications specific parameters
        ''' </summary>
        <MergeInParent(True)>
        <Category("Notifications")>
        <XmlElementName("")>
        Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return Properties("Alarm")
            End Get
        End Property

        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' False when there is no alarm object, as well as when the alarm is disabled.
                Return AlarmProperty.Value IsNot Nothing _
                    AndAlso AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' Computed for reports only. It is hidden, not serialized and not written to XML, so there
        ''' is nothing to restore on load.
        ''' </summary>
        <Browsable(False)>
        <Reportable(True, 50, "Device Instance")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableDeviceInstance As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableDeviceInstance")
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 40, "Object Instance")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableObjectInstance As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableObjectInstance")
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 30, "Property")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableProperty As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableProperty")
            End Get
        End Property

        <Browsable(False)>
        <Reportable(True, 10, "Notifications Enabled")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        Public ReadOnly Property ReportableNotificationsEnabled As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableNotificationsEnabled")
            End Get
        End Property

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Needed by the runtime serializer to rebuild the resource.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' The names given here are the keys the property getters look up in Properties, so
            ' they must match exactly.
            Properties.Add(New GenericProperty(Of BacnetIPObjectReference)(Me, "Source", New BacnetIPObjectReference()))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "LoggingEnabled"))
            Properties.Add(New GenericProperty(Of BacnetIPTrendLoggingType)(Me, "LoggingType"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "BufferSize"))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "StopWhenFull"))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovResubscriptionInterval", EngineeringUnits.seconds))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "LogInterval", EngineeringUnits.seconds))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "FallbackPollInterval", EngineeringUnits.seconds))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "AlignIntervals"))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "IntervalOffset", EngineeringUnits.seconds))

            ' Ownership of this default alarm is assigned just below through SetResource.
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPTrendLogAlarm()))

            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableDeviceInstance", AddressOf GetFormattedDeviceInstance))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableObjectInstance", AddressOf GetFormattedObjectInstance))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableProperty", AddressOf GetFormattedProperty))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableNotificationsEnabled", AddressOf IsNotificationsEnabled))

            Properties.Add(New GenericProperty(Of Boolean)(Me, "DescriptionSynchronizeWithOwner"))

            ' Places Tags relative to the alarm entry. This relies on Alarm having been added
            ' above, otherwise IndexOf would not find it.
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' Set the parent resource of the alarm property
            AlarmProperty.Value.SetResource(Me)

            ' Prevent from the UnitsSystem "auto update" which sets the DefaultUnitsSystem and breaks the change
            ' detection in the DDF
            IntervalOffset.FreezeUnits = True
            CovResubscriptionInterval.FreezeUnits = True
            LogInterval.FreezeUnits = True
            FallbackPollInterval.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            Source.KeepDefaultOnClone = True

            UpdateSourceOperationalAttributes()
            UpdateDeviceInstanceBindableAttribute()
            UpdateObjectTypeBindableAttribute()
            UpdateObjectInstanceBindableAttribute()
            UpdatePropertyIdentifierBindableAttribute()

            ' During construction there is usually no ResourceManager yet. In that case the
            ' description stays as it is, and only the read-only attribute is applied.
            UpdateDescriptionProperty()

            ' Runs last so that all the attributes applied above are in place when the state is
            ' saved.
            Save()
        End Sub

        Protected Overrides Sub OnDeserializationProcessCompleted(context As [Shared].Serialization.DeserializationStreamingContext)
            ' We need to update the configuration attributes because it's the device factory responsibility to populate
            ' the valid properties for a resource and user can change them later in the configurator
            UpdateConfigurationAttributes()

            ' The attributes are refreshed before the base completion runs.
            MyBase.OnDeserializationProcessCompleted(context)
        End Sub

        Protected Overrides Sub EndCopyFrom(sourceResource As AdvancedConfigurableResource)
            ' The base copy runs first, so the property identifier copied below overrides whatever
            ' it produced.
            MyBase.EndCopyFrom(sourceResource)

            Dim OtherTrendLog As BacnetIPTrendLogResource = TryCast(sourceResource, BacnetIPTrendLogResource)

            ' Nothing is copied unless both resources are trend logs with a Source value.
            If OtherTrendLog IsNot Nothing AndAlso
                Source.Value IsNot Nothing AndAlso
                OtherTrendLog.Source.Value IsNot Nothing Then

                ' Prevent user setting when copying from DDF.
                Source.Value.PropertyIdentifier.FastSetValue(OtherTrendLog.Source.Value.PropertyIdentifier.Value)
                ' FastSetValue is followed by an explicit Save of the property identifier.
                Source.Value.PropertyIdentifier.Save()
            End If
        End Sub

        Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            ' True only while this class is applying its own dependent updates. Being
            ' NonSerialized, it is always False after deserialization.
            If m_ManualChange Then
                Return False
            End If

            ' A value set to what it already was raises no dependent updates.
            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            ' Runs before the m_ManualChange guard, so alarm ownership follows every replacement
            ' of the alarm object. The old alarm is detached from this resource and the new one is
            ' attached.
            If e.RootEvent.Property Is AlarmProperty AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                If e.RootEvent.OldValue IsNot Nothing Then
                    CType(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                End If

                If e.RootEvent.NewValue IsNot Nothing Then
                    CType(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                End If
            End If

            If ShouldHandleChange(e) Then
                Try
                    ' While this flag is set, ShouldHandleChange ignores the change events raised
                    ' by the updates below, so nested property changes do not re-enter this
                    ' handler.
                    m_ManualChange = True

                    Const IsRoot As Boolean = True
                    ' Select Case True: the cases are tested in order and only the first match
                    ' runs. An event whose root property is Source itself stops at the first case.
                    ' The second case therefore handles only events that reach this resource
                    ' through Source while their root is some other property.
                    Select Case IsRoot
                        Case e.RootEvent.Property Is Source
                            UpdateSourceOperationalAttributes()

                        Case Source IsNot Nothing AndAlso e.Property Is Source
                            UpdateLoggingTypeValue()
                            UpdateCovIncrementOperationalState()
                            UpdateLoggingTypeOperationalState()

                        ' Every dependent setting depends on LoggingEnabled, so all of them are
                        ' refreshed.
                        Case e.RootEvent.Property Is LoggingEnabled
                            UpdateLoggingTypeOperationalState()
                            UpdateBufferSizeOperationalState()
                            UpdateStopWhenFullOperationalState()

                            UpdateLogIntervalOperationalState()
                            UpdateFallbackPollIntervalOperationalState()
                            UpdateAlignIntervalsOperationalState()
                            UpdateIntervalOffsetOperationalState()
                            UpdateCovResubscriptionIntervalOperationalState()
                            UpdateCovIncrementOperationalState()
                        ' Buffer settings do not depend on the logging type, so they are not
                        ' refreshed here.
                        Case e.RootEvent.Property Is LoggingType
                            UpdateLogIntervalOperationalState()
                            UpdateFallbackPollIntervalOperationalState()
                            UpdateAlignIntervalsOperationalState()
                            UpdateIntervalOffsetOperationalState()
                            UpdateCovResubscriptionIntervalOperationalState()
                            UpdateCovIncrementOperationalState()
                        Case e.RootEvent.Property Is AlignIntervals
                            UpdateIntervalOffsetOperationalState()
                        ' Matched on e.Property rather than the root event.
                        Case e.Property Is DescriptionSynchronizeWithOwner
                            UpdateDescriptionProperty()
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        Private Sub UpdateDescriptionProperty()
            ' The description is copied from the owner only while synchronization is enabled.
            If DescriptionSynchronizeWithOwner.Value Then
                Dim AssociatedResource As IPResource = GetTrendLogAssociatedResource()

                If AssociatedResource IsNot Nothing Then
                    Description = AssociatedResource.Description
                End If
            End If
            ' The description is made read-only whenever synchronization is on, even when no owner
            ' is found and the description is left unchanged.
            ObjectDescription.AddAttribute(New ReadOnlyAttribute(DescriptionSynchronizeWithOwner.Value))
        End Sub

        Private Sub UpdateLoggingTypeValue()
            ' Force the LoggingType to Polled if we update the Source property
            ' and select a property that is not present_value or status_flags
            ' to avoid error on the controller or target device.
            If LoggingType.Value = BacnetIPTrendLoggingType.Cov AndAlso Source IsNot Nothing Then
                ' Only presentValue and statusFlags keep Cov logging. Any other property forces
                ' Polled. OnQueryLoggingType applies the same rule when offering choices, so the
                ' two lists must stay in step.
                Select Case Source.Value.PropertyIdentifier.Value
                    Case PropertyIdentifier.presentValue, PropertyIdentifier.statusFlags
                    Case Else
                        LoggingType.Value = BacnetIPTrendLoggingType.Polled
                        ' Setting LoggingType here happens while m_ManualChange is set, so its own
                        ' change event does not reach the LoggingType case. The dependent
                        ' operational states must therefore be refreshed explicitly.
                        UpdateConfigurationAttributes()
                End Select
            End If
        End Sub

        Private Sub UpdateConfigurationAttributes()
            UpdateSourceOperationalAttributes()

            UpdateLoggingTypeOperationalState()
            UpdateBufferSizeOperationalState()
            UpdateStopWhenFullOperationalState()

            UpdateLogIntervalOperationalState()
            UpdateFallbackPollIntervalOperationalState()
            UpdateAlignIntervalsOperationalState()
            UpdateIntervalOffsetOperationalState()
            UpdateCovResubscriptionIntervalOperationalState()
            UpdateCovIncrementOperationalState()

            UpdateDescriptionProperty()
            UpdateDeviceInstanceBindableAttribute()
            UpdateObjectTypeBindableAttribute()
            UpdateObjectInstanceBindableAttribute()
            UpdatePropertyIdentifierBindableAttribute()
        End Sub

        Private Sub UpdatePropertyOperationalState(prop As ObjectMember, used As Boolean, available As Boolean)
            ' Three outcomes: not used gives Operational False; used but unavailable gives
            ' Operational False marked Unavailable; used and available gives Operational True.
            If Not used Then
                prop.AddAttribute(New OperationalAttribute(False))
            Else
                If available Then
                    prop.AddAttribute(New OperationalAttribute(True))
                Else
                    prop.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Unavailable))
                End If
            End If
        End Sub

        Private Sub UpdatePropertyBindableAttribute(prop As ObjectMember, bindable As Boolean)
            prop.AddAttribute(New BindablePropertyAttribute(bindable))
        End Sub

        Private Sub UpdateDeviceInstanceOperationalState()
            If Source.Value IsNot Nothing Then
                ' The Source members are always used but never available, because they are derived
                ' from the logged object rather than edited here.
                UpdatePropertyOperationalState(Source.Value.DeviceInstance, True, False)
            End If
        End Sub

        Private Sub UpdateDeviceInstanceBindableAttribute()
            If Source.Value IsNot Nothing Then
                ' None of the Source members can be bound.
                UpdatePropertyBindableAttribute(Source.Value.DeviceInstance, False)
            End If
        End Sub

        Private Sub UpdateObjectTypeOperationalState()
            If Source.Value IsNot Nothing Then
                UpdatePropertyOperationalState(Source.Value.ObjectType, True, False)
            End If
        End Sub

        Private Sub UpdateObjectTypeBindableAttribute()
            If Source.Value IsNot Nothing Then
                UpdatePropertyBindableAttribute(Source.Value.ObjectType, False)
            End If
        End Sub

        Private Sub UpdateObjectInstanceOperationalState()
            If Source.Value IsNot Nothing Then
                UpdatePropertyOperationalState(Source.Value.ObjectInstance, True, False)
            End If
        End Sub

        Private Sub UpdateObjectInstanceBindableAttribute()
            If Source.Value IsNot Nothing Then
                UpdatePropertyBindableAttribute(Source.Value.ObjectInstance, False)
            End If
        End Sub

        Private Sub UpdatePropertyIdentifierOperationalState()
            If Source.Value IsNot Nothing Then
                ' Only the property identifier can become editable, and only when the reference
                ' allows it.
                UpdatePropertyOperationalState(Source.Value.PropertyIdentifier, True, Source.Value.PropertyIdentifierEditable)
            End If
        End Sub

        Private Sub UpdatePropertyIdentifierBindableAttribute()
            If Source.Value IsNot Nothing Then
                UpdatePropertyBindableAttribute(Source.Value.PropertyIdentifier, False)
            End If
        End Sub

        Private Sub UpdateLoggingTypeOperationalState()
            ' Logging type, buffer size and stop-when-full always apply. They are available only
            ' while logging is enabled.
            UpdatePropertyOperationalState(LoggingType, True, LoggingEnabled.Value)
        End Sub
        Private Sub UpdateBufferSizeOperationalState()
            UpdatePropertyOperationalState(BufferSize, True, LoggingEnabled.Value)
        End Sub
        Private Sub UpdateStopWhenFullOperationalState()
            UpdatePropertyOperationalState(StopWhenFull, True, LoggingEnabled.Value)
        End Sub

        Private Sub UpdateLogIntervalOperationalState()
            Dim used As Boolean = LoggingType.Value = BacnetIPTrendLoggingType.Polled
            Dim available As Boolean = used AndAlso LoggingEnabled.Value
            UpdatePropertyOperationalState(LogInterval, used, available)
        End Sub

        Private Sub UpdateFallbackPollIntervalOperationalState()
            Dim used As Boolean = LoggingType.Value = BacnetIPTrendLoggingType.Cov
            Dim available As Boolean = used AndAlso LoggingEnabled.Value
            UpdatePropertyOperationalState(FallbackPollInterval, used, available)
        End Sub

        Private Sub UpdateAlignIntervalsOperationalState()
            Dim used As Boolean = LoggingType.Value = BacnetIPTrendLoggingType.Polled
            Dim available As Boolean = used AndAlso LoggingEnabled.Value
            UpdatePropertyOperationalState(AlignIntervals, used, available)
        End Sub

        Private Sub UpdateIntervalOffsetOperationalState()
            Dim used As Boolean = LoggingType.Value = BacnetIPTrendLoggingType.Polled
            ' Interval offset also needs AlignIntervals, which is why the AlignIntervals case
            ' refreshes only this property.
            Dim available As Boolean = used AndAlso LoggingEnabled.Value AndAlso AlignIntervals.Value
            UpdatePropertyOperationalState(IntervalOffset, used, available)
        End Sub

        Private Sub UpdateCovResubscriptionIntervalOperationalState()
            Dim used As Boolean = LoggingType.Value = BacnetIPTrendLoggingType.Cov
            Dim available As Boolean = used AndAlso LoggingEnabled.Value
            UpdatePropertyOperationalState(CovResubscriptionInterval, used, available)
        End Sub

        Private Sub UpdateCovIncrementOperationalState()
            Dim used As Boolean = LoggingType.Value = BacnetIPTrendLoggingType.Cov

            ' For binary objects and multistate objects, the alarm limits will be discrete COV. For any other objects
            ' the limits will be continuous COV increments, the units will be the same as in the resource.
            ' So hide the property if object type is binary or multistate.
            Select Case Source.Value.ObjectType.Value
                Case ObjectType.binaryInput, ObjectType.binaryOutput, ObjectType.binaryValue,
                         ObjectType.multiStateInput, ObjectType.multiStateOutput, ObjectType.multiStateValue
                    used = False
            End Select

            Dim available As Boolean = used AndAlso LoggingEnabled.Value
            UpdatePropertyOperationalState(CovIncrement, used, available)
        End Sub

        ''' <summary>
        ''' Handler to query loggingType
        ''' </summary>
        ''' <param name="prop">queried property</param>
        ''' <returns>List of possible values for loggingType according the input properties</returns>
        Protected Function OnQueryLoggingType(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim AllEnumMember As BacnetIPTrendLoggingType() = [Enum].GetValues(GetType(BacnetIPTrendLoggingType))
            Dim values As New List(Of PropertyEnumMember)

            For Each EnumMember As BacnetIPTrendLoggingType In AllEnumMember
                Select Case EnumMember
                    ' Cov is left out of the choices unless the source property is presentValue or
                    ' statusFlags, which matches UpdateLoggingTypeValue.
                    Case BacnetIPTrendLoggingType.Cov
                        If Source IsNot Nothing Then
                            Select Case Source.Value.PropertyIdentifier.Value
                                Case PropertyIdentifier.presentValue, PropertyIdentifier.statusFlags
                                Case Else
                                    ' Unable to add COV option with any other property than presentValue or statusFlags
                                    Continue For
                            End Select
                        End If
                End Select

                values.Add(New PropertyEnumMember(EnumMember, EnumMember.ToString()))
            Next

            Return values
        End Function

        ''' <summary>
        ''' Throws when the resource type has no offset or when the resulting identifier is out of
        ''' range.
        ''' </summary>
        Public Shared Function GenerateTrendLogResourceIndex(resource As IPResource) As Integer
            Dim TrendLogIndex As Integer = GetResourceTrendLogOffset(resource)

            ' The Object Instance Identifier for Trend Log objects is the instance of the object with which it is associated
            ' plus an offset depending on the object type. The resulting identifier must fit in 22 bits.
            TrendLogIndex += resource.Index
            ' Instance identifiers must fit in 22 bits, so the sum has to be below 4194304 (2 ^
            ' 22). For example, an analog value at index 12 gets 3 × 100000 + 12 = 300012. A
            ' multi-sensor object starts at 900000, so its index can be at most 3294303. A
            ' negative result is also rejected.
            If TrendLogIndex < 0 OrElse TrendLogIndex >= 2 ^ 22 Then
                Throw New Exception("Invalid trendlog object identifier.")
            End If

            Return TrendLogIndex
        End Function

        Private Shared Function GetResourceTrendLogOffset(resource As IPResource) As Integer
            If resource Is Nothing Then
                Return 0
            End If

            ' A custom provider is consulted before the type table, so types missing from the
            ' table can still carry trend logs.
            If TypeOf resource Is ICustomTrendLogIdProvider Then
                Return CType(resource, ICustomTrendLogIdProvider).GetResourceTrendLogOffset()
            End If

            Return GetResourceTrendLogOffset(resource.GetType())
        End Function

        ''' <summary>
        ''' Returns the trend log instance offset for a resource type, as a multiple of ObjectInstanceIdOffset:
        ''' 1 - hardware inputs (including VAV actuator position, VAV differential pressure and light and sunblind module inputs),
        ''' 2 - hardware outputs (including VAV actuator command, light outputs and sunblind outputs),
        ''' 3 - analog values,
        ''' 4 - binary values,
        ''' 5 - multi state values,
        ''' 6 - PID,
        ''' 7 - network values,
        ''' 8 and 9 - other supported objects.
        ''' </summary>
        ''' <param name="resourceType">The resource type to check.</param>
        ''' <returns>The value of the offset; an exception is thrown if the resource type does not support trend logs.</returns>
        Public Shared Function GetResourceTrendLogOffset(resourceType As Type) As Integer
            ' Types are compared for exact equality, so a subclass of a listed type falls through
            ' to Else and throws. The only way round this is for the resource to implement
            ' ICustomTrendLogIdProvider. The first group keeps a multiplier of 1, i.e. an offset
            ' of 100000.
            Dim offset = ObjectInstanceIdOffset
            Select Case True
                Case resourceType Is GetType(BacnetIPHardwareInputResource), resourceType Is GetType(BacnetIPVavActuatorPositionResource), resourceType Is GetType(BacnetIPVavDiffPressureResource),
                     resourceType Is GetType(BacnetIPLightAndSunblindModuleInputResource)
                    ' No Offset
                Case resourceType Is GetType(BacnetIPHardwareOutputResource), resourceType Is GetType(BacnetIPVavActuatorCommandResource), resourceType Is GetType(BacnetIPLightOutputResource),
                     resourceType Is GetType(BacnetIPSunblindOutputResource), resourceType Is GetType(BacnetIPSunblindOutputObjectResource)
                    offset *= 2
                Case resourceType Is GetType(BacnetIPAnalogValueResource)
                    offset *= 3
                Case resourceType Is GetType(BacnetIPBinaryValueResource)
                    offset *= 4
                Case resourceType Is GetType(BacnetIPMultiStateValueResource)
                    offset *= 5
                Case resourceType Is GetType(BacnetIPPidResource)
                    offset *= 6
                Case resourceType Is GetType(BacnetIPNetworkValueResource)
                    offset *= 7
                Case resourceType Is GetType(BacnetIPSmartVueObjectResource)
                    offset *= 8
                Case resourceType Is GetType(BacnetIPMultiSensorObjectResource)
                    offset *= 9
                Case Else
                    Throw New Exception("Unsupported trending resource type")
            End Select
            Return offset
        End Function

        Public Shared Function GetResourceAssociatedTrendLog(resource As IPResource) As BacnetIPTrendLogResource
            If resource.ResourceManager Is Nothing Then
                Return Nothing
            End If

            Dim allrelations = resource.ResourceManager.GetRelationsAsSource(resource, GetType(BacnetIPTrendLogResource))

            ' Only the first AssociatedProperty relation is used. Nothing is returned when the
            ' resource has no manager or no such relation.
            Dim existingAssociationRelation As ResourceRelationship = allrelations.Find(Function(r As ResourceRelationship) r.Type = ResourceRelationshipType.SingleOwnership)
            If existingAssociationRelation Is Nothing Then
                Return Nothing
            End If

            Return CType(existingAssociationRelation.ToResource, BacnetIPTrendLogResource)
        End Function

        Public Shared Function AddTrendLogToResource(resource As IPResource) As BacnetIPTrendLogResource
            ' GenerateTrendLogResourceIndex throws for unsupported types before anything is
            ' created. The resource must have a ResourceManager.
            Dim trendlog As BacnetIPTrendLogResource = CType(resource.ResourceManager.CreateInactiveResource(
                GetType(BacnetIPTrendLogResource), GenerateTrendLogResourceIndex(resource)), BacnetIPTrendLogResource)
            trendlog.Name = String.Format("{0} {1}", CType(resource, ResourceUsageInfo).Name, ResourceManager.GetResourceDisplayName(GetType(BacnetIPTrendLogResource)))
            ' Adding the relation triggers NotifyRelationAdded, which renames the trend log
            ' through GetTrendLogName. Outside deserialization, that name replaces the one set
            ' just above.
            resource.ResourceManager.AddRelation(resource, trendlog, ResourceRelationshipType.SingleOwnership)
            Return trendlog
        End Function

        Public Function GetTrendLogAssociatedResource() As IPResource
            If ResourceManager Is Nothing Then
                Return Nothing
            End If

            Dim AllRelations As List(Of ResourceRelationship) = ResourceManager.GetRelationsAsTarget(Me, GetType(IPResource))
            Dim ExistingAssociationRelation As ResourceRelationship = AllRelations.Find(Function(r As ResourceRelationship) r.Type = ResourceRelationshipType.SingleOwnership)

            ' Returns Nothing when no AssociatedProperty relation points at this trend log.
            Return CType(ExistingAssociationRelation?.FromResource, IPResource)
        End Function

        Public Shared Sub UpdateTrendLogDescription(resource As IPResource)
            ' Only owners that have trend logging enabled and are attached to a ResourceManager
            ' are synchronized.
            If TypeOf resource IsNot ITrendLogResourceOwner OrElse
                Not CType(resource, ITrendLogResourceOwner).TrendLogEnabled OrElse
                resource.ResourceManager Is Nothing Then
                Return
            End If

            Dim AllRelations As List(Of ResourceRelationship) = resource.ResourceManager.GetRelationsAsSource(resource, GetType(BacnetIPTrendLogResource))
            Dim ExistingAssociationRelation As ResourceRelationship = AllRelations.Find(Function(r As ResourceRelationship) r.Type = ResourceRelationshipType.SingleOwnership)
            Dim trendlog As BacnetIPTrendLogResource = CType(ExistingAssociationRelation?.ToResource, BacnetIPTrendLogResource)

            ' An owner's description is pushed only to trend logs that have synchronization turned
            ' on.
            If trendlog IsNot Nothing AndAlso trendlog.DescriptionSynchronizeWithOwner.Value Then
                trendlog.Description = resource.Description
            End If
        End Sub

        Public Shared Sub RemoveTrendLogFromResource(resource As IPResource)
            Dim trendlog As BacnetIPTrendLogResource = GetResourceAssociatedTrendLog(resource)
            ' If the trendlog is existing, then remove it from resource By deleting it
            If trendlog IsNot Nothing Then
                ' The trend log is deleted rather than just unlinked. When there is none, this
                ' does nothing.
                CType(trendlog, ResourceUsageInfo).Delete()
            End If
        End Sub

        Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
            MyBase.NotifyRelationAdded(relation)

            ' Update Name when relationship is added.
            If Not InDeserializationProcess Then
                ' Skipped during deserialization so that names loaded from storage are kept as
                ' they are.
                Name = GetTrendLogName(relation.FromResource)
            End If
        End Sub

        Protected Overrides Sub PerformAutomaticNaming()
            ' Automatic Naming update if there is no name (e.g. Paste from XML file).
            If Not InDeserializationProcess Then
                ' Only the first relation in which this trend log is the target is used for the
                ' name. With no relation, the name is left unchanged and base naming is not
                ' called.
                Dim Relations As List(Of ResourceRelationship) = GetRelationsAsTarget()

                If Relations.Count > 0 Then
                    Name = GetTrendLogName(Relations(0).FromResource)
                End If
            Else
                MyBase.PerformAutomaticNaming()
            End If
        End Sub

        Private Function GetTrendLogName(resource As ResourceUsageInfo) As String
            ' Use the resource name if it implements ITrendLogNameProvider
            If TypeOf resource Is ITrendLogNameProvider Then
                ' A name provider overrides the "{0} Trend Log" convention.
                Return CType(resource, ITrendLogNameProvider).TrendLogName
            End If

            ' Otherwise use the default convention
            Return GetFormattedTrendLogName(resource.Name)
        End Function

        Public Shared Function GetFormattedTrendLogName(objectName As String) As String
            ' For example, "AHU Supply Temp" becomes "AHU Supply Temp Trend Log".
            Return String.Format(TrendLogObjectNameStringFormat, objectName)
        End Function

        Private Function GetFormattedDeviceInstance() As String
            ' The reportable values are computed from Source on each read.
            Return Source.Value.DeviceInstance.Value.ToString()
        End Function

        Private Function GetFormattedObjectInstance() As String
            ' Formats the object type and instance together as one identifier string.
            Return New ObjectIdentifier(Source.Value.ObjectType.Value, Source.Value.ObjectInstance.Value).ToString()
        End Function

        Private Function GetFormattedProperty() As String
            Return EnumTools.GetEnumMemberDescription(Source.Value.PropertyIdentifier.ValueType, Source.Value.PropertyIdentifier.Value)
        End Function

        Private Function IsNotificationsEnabled() As String
            ' Reports False when no alarm is set.
            Return AlarmEnabled.ToString()
        End Function

        Private Sub UpdateSourceOperationalAttributes()
            UpdateDeviceInstanceOperationalState()
            UpdateObjectTypeOperationalState()
            UpdateObjectInstanceOperationalState()
            UpdatePropertyIdentifierOperationalState()
        End Sub
    End Class
End Namespace
