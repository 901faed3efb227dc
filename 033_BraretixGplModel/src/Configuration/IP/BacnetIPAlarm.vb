' Holds one alarm's configuration as named property objects and gates how those properties can be
' edited. The class registers each property under a string key in InitializeProperties, and the
' typed getters fetch them back by that key. A change to Enabled, NotifyType or EventEnable is
' routed through OnPropertyChanged to update routines that re-apply operational attributes to
' dependent properties. A shared ManualChange flag keeps those routines from re-entering the
' handler. A nested component holds three transition flags that can round-trip through
' comma-separated text.
Imports System.Runtime.Serialization
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel

Namespace Configuration.IP

    ''' <summary>
    ''' Each getter below casts the entry stored under its string key to the type registered in
    ''' InitializeProperties, so a key or type changed in one place must be changed in the other.
    ''' </summary>
    <Serializable(), ObjectXmlReader(GetType(BacnetIPAlarmXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPAlarmXmlWriter))>
    Public Class BacnetIPAlarm : Inherits IPResourceOwnedComponent

#Region "Properties"

        ''' <summary>
        ''' Hides the inherited Name from XML and marks it fixed when operational; the value itself
        ''' is the base one, unchanged.
        ''' </summary>
        <Operational(False, PropertyOperationState.Fixed), XmlVisible(False)> _
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Stored under the key "Enabled" but written to XML as EventDetectionEnable; its value
        ''' decides which operational attribute every dependent property receives in
        ''' UpdateConfigurationAfterEnabledChanged.
        ''' </summary>
        <DefaultValue(False), XmlElementName("EventDetectionEnable")> _
        Public ReadOnly Property Enabled As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("Enabled"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' The default of -1 matches the "None" entry that OnQueryAlarmInhibitBinaryValueObjectList
        ''' always puts first, so an unset value shows as None.
        ''' </summary>
        <XmlVisible(False), DisplayName("Inhibit binary value"), DefaultValue(-1)> _
        <CustomEnumProvider("OnQueryAlarmInhibitBinaryValueObjectList", False, True)> _
        <Operational(False, PropertyOperationState.Modifiable)> _
        Public Overridable ReadOnly Property AlarmInhibitBinaryValue As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("AlarmInhibitBinaryValue"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Limited to 0 through 65535 whole units; InitializeProperties freezes the units at
        ''' seconds, so a value of 30 always means 30 seconds.
        ''' </summary>
        <DisplayName("Time delay"), DefaultValue(0)> _
        <Range(0, 65535), NumericPrecision(0)> _
        <Operational(False, PropertyOperationState.Modifiable)> _
        Public Overridable ReadOnly Property TimeDelay As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("TimeDelay"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <DisplayName("Time delay (Normal)"), DefaultValue(0)> _
        <Range(0, 65535), NumericPrecision(0)> _
        <Operational(False, PropertyOperationState.Modifiable)> _
        Public Overridable ReadOnly Property TimeDelayNormal As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("TimeDelayNormal"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' The enum is presented by its value representation rather than by another form.
        ''' </summary>
        <DisplayName("Notify type")> <Operational(False, PropertyOperationState.Modifiable)> _
        <ValueRepresentation(Global.Braretix.Shared.Properties.ValueRepresentation.Value)> _
        Public ReadOnly Property NotifyType As GenericProperty(Of BacnetIPAlarmNotifyType)
            Get
                Return DirectCast(Properties("NotifyType"), GenericProperty(Of BacnetIPAlarmNotifyType))
            End Get
        End Property

        ''' <summary>
        ''' Wraps the nested transitions component; InitializeProperties gives it a fresh instance,
        ''' so Value is not Nothing after initialization.
        ''' </summary>
        <DisplayName("Events enabled")> <Operational(False, PropertyOperationState.Modifiable), GroupProperties(True)> _
        <XmlElementName("EventEnable")> _
        Public ReadOnly Property EventEnable As GenericProperty(Of BacnetIPTransitionsProperty)
            Get
                Return DirectCast(Properties("EventEnable"), GenericProperty(Of BacnetIPTransitionsProperty))
            End Get
        End Property

        ''' <summary>
        ''' The three message texts share the same default format and are grouped under one XML
        ''' element path, each with its own element name.
        ''' </summary>
        <DisplayName("To normal message")> <Operational(False, PropertyOperationState.Modifiable)> _
        <DefaultValue(BacnetIPAlarm.EventMessageFormatTextDefault)> _
        <XmlElementPath("EventMessageTextsConfig"), XmlElementName("Normal"), LargeText()> _
         Public ReadOnly Property ToNormalEventMessageTextConfig As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("ToNormalEventMessageTextConfig"), GenericProperty(Of String))
            End Get
        End Property

        <DisplayName("To fault message")> <Operational(False, PropertyOperationState.Modifiable)> _
        <DefaultValue(BacnetIPAlarm.EventMessageFormatTextDefault)> _
        <XmlElementPath("EventMessageTextsConfig"), XmlElementName("Fault"), LargeText()> _
        Public ReadOnly Property ToFaultEventMessageTextConfig As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("ToFaultEventMessageTextConfig"), GenericProperty(Of String))
            End Get
        End Property

        <DisplayName("To offnormal message")> <Operational(False, PropertyOperationState.Modifiable)> _
        <DefaultValue(BacnetIPAlarm.EventMessageFormatTextDefault)> _
         <XmlElementPath("EventMessageTextsConfig"), XmlElementName("OffNormal"), LargeText()> _
        Public ReadOnly Property ToOffNormalEventMessageTextConfig As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("ToOffNormalEventMessageTextConfig"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' -1 is the "None" entry from OnQueryNotificationClass; CopyPropertyTo copies this
        ''' property by raw value instead of through the base copy.
        ''' </summary>
        <DisplayName("Notify class"), DefaultValue(-1)> _
        <CustomEnumProvider("OnQueryNotificationClass", False, True)> _
        <Operational(False, PropertyOperationState.Modifiable)> _
        <XmlElementName("NotificationClass")> _
        Public ReadOnly Property NotificationClass As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("NotificationClass"), GenericProperty(Of Integer))
            End Get
        End Property


        ''' <summary>
        ''' Not serialized, so a deserialized instance starts with the flag False; it is True only
        ''' while OnPropertyChanged runs an update routine.
        ''' </summary>
        <NonSerialized()> _
        Private m_ManualChange As Boolean

        Protected Property ManualChange() As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                m_ManualChange = value
            End Set
        End Property

#End Region

#Region "Constants"

        ''' <summary>
        ''' Used as the declared default for all three message texts; it must stay a constant
        ''' because attribute arguments have to be compile-time values.
        ''' </summary>
        Public Const EventMessageFormatTextDefault As String = "{D.ObjectName}\{ObjectName}\{N.ObjectName}\{EventState}"

#End Region

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Serialization constructor required by the Serializable attribute; it only forwards to
        ''' the base class.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Initialization"

        ''' <summary>
        ''' Base properties are registered first, then this class's properties, and defaults are
        ''' applied only after every property exists.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            AddProperty(New GenericProperty(Of Boolean)(Me, "Enabled"))
            AddProperty(New GenericProperty(Of Integer)(Me, "AlarmInhibitBinaryValue"))
            AddProperty(New PropertyWithUnits(Of Single)(Me, "TimeDelay", EngineeringUnits.UNITS_SECONDS))
            AddProperty(New PropertyWithUnits(Of Single)(Me, "TimeDelayNormal", EngineeringUnits.UNITS_SECONDS))
            AddProperty(New GenericProperty(Of BacnetIPAlarmNotifyType)(Me, "NotifyType"))
            ' Created with its own component instance so the nested flags can be set and given
            ' attributes a few lines below.
            AddProperty(New GenericProperty(Of BacnetIPTransitionsProperty)(Me, "EventEnable", New BacnetIPTransitionsProperty()))
            AddProperty(New GenericProperty(Of String)(Me, "ToOffNormalEventMessageTextConfig"))
            AddProperty(New GenericProperty(Of String)(Me, "ToFaultEventMessageTextConfig"))
            AddProperty(New GenericProperty(Of String)(Me, "ToNormalEventMessageTextConfig"))

            AddProperty(New GenericProperty(Of Integer)(Me, "NotificationClass"))

            ' Freezing keeps both delays in seconds regardless of later unit changes.
            TimeDelay.FreezeUnits = True
            TimeDelayNormal.FreezeUnits = True

            ' All three transitions start enabled by default.
            EventEnable.Value.ToOffNormal.Value = True
            EventEnable.Value.ToFault.Value = True
            EventEnable.Value.ToNormal.Value = True

            ' Nested flags get the same non-operational, modifiable attribute that
            ' UpdateEventEnableAttributes applies when Enabled is False.
            EventEnable.Value.ToOffNormal.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Modifiable))
            EventEnable.Value.ToFault.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Modifiable))
            EventEnable.Value.ToNormal.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Modifiable))

            ' Save runs last so it sees every property and default assigned above.
            Save()
        End Sub

#End Region

#Region "Property changed Handlers"

        ''' <summary>
        ''' Returns False while an update routine is running, which stops attribute changes made by
        ''' that routine from re-triggering the handler, and also when old and new values are equal
        ''' by Object.Equals (two Nothing values count as equal). Example: Enabled going False to
        ''' True returns True.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If ManualChange Then
                Return False
            End If

            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns False while the owning resource is mid-update or this object is being
        ''' deserialized; otherwise True.
        ''' </summary>
        Protected Function ShouldAutoUpdateProperties() As Boolean
            If (Resource IsNot Nothing) AndAlso (Resource.InUpdate) Then
                Return False
            End If

            If Deserializing OrElse InDeserializationProcess Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Dispatches by reference identity of the property that raised the root event; the base
        ''' handler runs in every case, including skipped and unmatched changes.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            If ShouldHandleChange(e) Then
                Try
                    ' Select Case True takes the first branch whose condition is True; properties
                    ' not listed fall into the empty Case Else.
                    Select Case True
                        Case e.RootEvent.Property Is Enabled
                            ManualChange = True
                            UpdateConfigurationAfterEnabledChanged()
                        Case e.RootEvent.Property Is NotifyType
                            ManualChange = True
                            UpdateConfigurationAfterNotifyTypeChanged()
                        Case e.RootEvent.Property Is EventEnable
                            ManualChange = True
                            UpdateConfigurationAfterEventEnableChanged()
                        Case e.RootEvent.Property Is NotificationClass
                            ManualChange = True
                            UpdateConfigurationAfterNotificationClassChanged()
                        Case Else
                    End Select

                Finally
                    ' Cleared in Finally so an exception in an update routine does not leave every
                    ' later change ignored.
                    ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)
        End Sub


#Region "UpdateConfiguration..."

        ''' <summary>
        ''' Only NotifyType's own attribute is refreshed when the notify type changes.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterNotifyTypeChanged()
            UpdateNotifyTypeAttributes()
        End Sub

        ''' <summary>
        ''' Refreshes the group and its three nested flags together.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterEventEnableChanged()
            UpdateEventEnableAttributes()
        End Sub

        ''' <summary>
        ''' Every routine reads Enabled.Value directly. Example: Enabled True gives each dependent
        ''' property OperationalAttribute(True); False gives OperationalAttribute(False,
        ''' Modifiable).
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterEnabledChanged()
            UpdateAlarmInhibitAttributes()

            UpdateTimeDelayAttributes()
            UpdateTimeDelayNormalAttributes()
            UpdateNotifyTypeAttributes()
            UpdateNotificationClassAttributes()
            UpdateEventEnableAttributes()

            UpdateToNormalEventMessageTextConfigAttributes()
            UpdateToFaultEventMessageTextConfigAttributes()
            UpdateToOffNormalEventMessageTextConfigAttributes()
        End Sub

        ''' <summary>
        ''' Intentionally empty here; overrides in derived classes receive the call from
        ''' OnPropertyChanged.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterNotificationClassChanged()
        End Sub

#End Region

#Region "Updates Or Group of dependency properties"

        ''' <summary>
        ''' Attribute chosen by the current Enabled value; the same pattern repeats in each routine
        ''' below.
        ''' </summary>
        Protected Overridable Sub UpdateAlarmInhibitAttributes()
            AlarmInhibitBinaryValue.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        Protected Overridable Sub UpdateTimeDelayAttributes()
            TimeDelay.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        Protected Overridable Sub UpdateTimeDelayNormalAttributes()
            TimeDelayNormal.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        Protected Overridable Sub UpdateNotifyTypeAttributes()
            NotifyType.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        Protected Overridable Sub UpdateNotificationClassAttributes()
            NotificationClass.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        ''' <summary>
        ''' Returns early if the group property is absent, then applies the attribute to the group
        ''' and to each of its three nested flags.
        ''' </summary>
        Protected Overridable Sub UpdateEventEnableAttributes()
            If EventEnable Is Nothing Then Return
            EventEnable.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
            EventEnable.Value.ToOffNormal.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
            EventEnable.Value.ToFault.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
            EventEnable.Value.ToNormal.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        Protected Overridable Sub UpdateToNormalEventMessageTextConfigAttributes()
            ToNormalEventMessageTextConfig.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        Protected Overridable Sub UpdateToFaultEventMessageTextConfigAttributes()
            ToFaultEventMessageTextConfig.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

        Protected Overridable Sub UpdateToOffNormalEventMessageTextConfigAttributes()
            ToOffNormalEventMessageTextConfig.AddAttribute(If(Enabled.Value, New OperationalAttribute(True), New OperationalAttribute(False, PropertyOperationState.Modifiable)))
        End Sub

#End Region

        ''' <summary>
        ''' NotificationClass is copied with FastSetValue straight from the source value; every
        ''' other property takes the base copy path.
        ''' </summary>
        Public Overrides Sub CopyPropertyTo(source As ObjectProperty, target As ObjectProperty)
            If source Is NotificationClass Then
                target.FastSetValue(source.Value)
            Else
                MyBase.CopyPropertyTo(source, target)
            End If
        End Sub

#End Region

#Region "PropertyValidator"

        ''' <summary>
        ''' Always returns at least the "None" entry at index 0 with value -1, even when the
        ''' resource, project or platform is Nothing. Example: two available resources with indices
        ''' 3 and 5 give None(-1), then 3 and 5 in platform order.
        ''' </summary>
        Protected Function OnQueryNotificationClass(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim ls As New List(Of PropertyEnumMember)()
            If Me.Resource IsNot Nothing AndAlso Me.Resource.Project IsNot Nothing AndAlso Me.Resource.DevicePlatform IsNot Nothing Then
                ' Each returned item is cast to the notification class resource type by the typed
                ' loop variable.
                For Each resourceInfo As BacnetIPNotificationClassResource In Resource.DevicePlatform.GetAvailableResources(Resource.Project, GetType(BacnetIPNotificationClassResource))
                    ls.Add(New PropertyEnumMember(resourceInfo.Index, resourceInfo.Name))
                Next
            End If
            ls.Insert(0, New PropertyEnumMember(-1, "None"))
            Return ls
        End Function

        ''' <summary>
        ''' Same construction as OnQueryNotificationClass, listing binary value resources instead.
        ''' </summary>
        Protected Function OnQueryAlarmInhibitBinaryValueObjectList(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim ls As New List(Of PropertyEnumMember)()
            If Me.Resource IsNot Nothing AndAlso Me.Resource.Project IsNot Nothing AndAlso Me.Resource.DevicePlatform IsNot Nothing Then
                For Each r As BacnetIPBinaryValueResource In Resource.DevicePlatform.GetAvailableResources(Resource.Project, GetType(BacnetIPBinaryValueResource))
                    ls.Add(New PropertyEnumMember(r.Index, r.Name))
                Next
            End If
            ls.Insert(0, New PropertyEnumMember(-1, "None"))
            Return ls
        End Function


        ''' <summary>
        ''' Nothing is validated while disabled. When enabled, NotificationClass and
        ''' AlarmInhibitBinaryValue are validated only if a resource exists and has validators
        ''' turned on, while every other property is always validated. Example: Enabled True with no
        ''' Resource validates TimeDelay but skips NotificationClass.
        ''' </summary>
        Public Overrides Sub ValidateProperty(prop As ObjectProperty)
            If Me.Enabled.Value Then
                If ((prop IsNot Me.NotificationClass) AndAlso (prop IsNot Me.AlarmInhibitBinaryValue())) OrElse ((Me.Resource IsNot Nothing) AndAlso (Me.Resource.PropertyValidatorsEnabled)) Then
                    MyBase.ValidateProperty(prop)
                End If
            End If
        End Sub


#End Region

    End Class

    ''' <summary>
    ''' Holds the three transition flags and is read and written with the generic component XML
    ''' reader and writer.
    ''' </summary>
    <Serializable()> _
    <ObjectXmlWriter(GetType(Braretix.Shared.Properties.ComponentXmlWriter))> _
    <ObjectXmlReader(GetType(Braretix.Shared.Properties.ComponentXmlReader))> _
    Public Class BacnetIPTransitionsProperty : Inherits Braretix.Shared.Properties.Component


#Region "Properties"

        <Operational(False, PropertyOperationState.Fixed), XmlVisible(False)> _
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property


        <DisplayName("To offnormal")> _
        Public ReadOnly Property ToOffNormal As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("ToOffNormal"), GenericProperty(Of Boolean))
            End Get
        End Property

        <DisplayName("To normal")> _
        Public ReadOnly Property ToNormal As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("ToNormal"), GenericProperty(Of Boolean))
            End Get
        End Property

        <DisplayName("To fault")> _
        Public ReadOnly Property ToFault As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("ToFault"), GenericProperty(Of Boolean))
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Initialization"

        ''' <summary>
        ''' Registers the three flags without defaults; the owning alarm sets them to True.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            AddProperty(New GenericProperty(Of Boolean)(Me, "ToOffNormal"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "ToFault"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "ToNormal"))
        End Sub

#End Region

#Region "Bitstring"

        ''' <summary>
        ''' Boolean.ToString yields "True" or "False", so the result reads like "True,False,True",
        ''' ordered OffNormal, Fault, Normal; the leading String.Empty has no effect on the text.
        ''' </summary>
        Public Function GetValuesAsBitString() As String
            Return String.Empty & ToOffNormal.Value.ToString() & "," & ToFault.Value.ToString() & "," & ToNormal.Value.ToString()
        End Function

        ''' <summary>
        ''' Empty entries are dropped before counting, so "True,,False,True" still yields three
        ''' values; any other count is ignored silently. Convert.ToBoolean accepts "True"/"False" in
        ''' any case and throws on other text, in which case flags converted earlier in the sequence
        ''' are already set and Save is not reached.
        ''' </summary>
        Public Sub SetValuesFromBitString(value As String)
            Dim values() As String = value.Split(New [Char]() {","c}, StringSplitOptions.RemoveEmptyEntries)
            If values.Length = 3 Then
                Me.ToOffNormal.FastSetValue(Convert.ToBoolean(values(0)))
                Me.ToFault.FastSetValue(Convert.ToBoolean(values(1)))
                Me.ToNormal.FastSetValue(Convert.ToBoolean(values(2)))
                Save()
            End If
        End Sub

#End Region

    End Class


End Namespace
