' Defines the configuration resource behind a ByteLight group block and exposes its BACnet, alarm
' and Bluetooth Smart Network settings as named entries in the inherited Properties collection.
' InitializeProperties creates each entry once, freezes units on the entries that carry them, adds
' the alarm and trending entries and then calls Save. After that, the property getters look their
' entries up by name. The alarm object is pointed back at this resource when it is created and
' again whenever the Alarm value is replaced. The resource reports itself as a BACnet analog
' output with a priority table and supplies a fixed trend log offset.
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data

Namespace Model.Configuration.IP.ByteLight
    ''' <summary>
    ''' The ByteLightGroupResource.
    ''' </summary>
    ''' <remarks>This class represents the corresponding group object in the final device.</remarks>
    <Serializable> _
    <Common.ResourceConfigurationInfo("ByteLightGroup")> _
    <ResourceBlockInfo(GetType(Shapes.Blocks.IP.ByteLight.ByteLightGroup))> _
    <System.ComponentModel.Description("ByteLight Group")> _
    <DefaultResourceMode(ResourceMode.BACnetIP1 Or ResourceMode.BACnetMSTP1 Or ResourceMode.MultiChannel)> _
    <Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(BacnetIPObjectResourceXmlReader))> _
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BacnetIPObjectResourceXmlWriter))> _
    Public Class ByteLightGroupResource
        Inherits BacnetIPObjectResource
        Implements Common.ICovSubscribableObject
        Implements ICustomTrendLogIdProvider
        Implements IBacnetIPAlarmProvider

        ''' <summary>
        ''' Interface view of the COV minimum send time. Unlike the public getters, it checks the
        ''' collection first and returns Nothing when no "CovMinSendTime" entry exists.
        ''' </summary>
        Private ReadOnly Property Common_CovIncrement() As ObjectProperty Implements Common.ICovSubscribableObject.CovMinSendTime
            Get
                If (Properties.Contains("CovMinSendTime")) Then
                    Return Properties("CovMinSendTime")
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same guarded lookup for "CovPeriod", the entry that the public CovPeriod getter exposes
        ''' and that is serialized under the element name CovMaxSendTime.
        ''' </summary>
        Private ReadOnly Property Common_CovPeriod() As ObjectProperty Implements Common.ICovSubscribableObject.CovPeriod
            Get
                If (Properties.Contains("CovPeriod")) Then
                    Return Properties("CovPeriod")
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Reported as a BACnet analog output whatever the settings.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As ObjectType
            Get
                Return ObjectType.AnalogOutput
            End Get
        End Property

#Region "Bacnet properties"

        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("Broadcast mode")> _
        <System.ComponentModel.DefaultValue(0)> _
        <ValueRepresentation(ValueRepresentation.Enumeration)> _
        <ResourceDrivenUserTrigger(True)> _
        Public ReadOnly Property BroadcastMode() As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return Properties("BroadcastMode")
            End Get
        End Property

        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("COV min send time")> _
        <System.ComponentModel.DefaultValue(5)> _
        Public Overridable ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovMinSendTime")
            End Get
        End Property

        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("COV max send time")> _
        <XmlElementName("CovMaxSendTime")> _
        <System.ComponentModel.DefaultValue(300)> _
        Public Overridable ReadOnly Property CovPeriod() As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("COV increment")> _
        <System.ComponentModel.DefaultValue(1)> _
        Public ReadOnly Property CovIncrement() As PropertyWithUnits(Of Single)
            Get
                Return Properties("CovIncrement")
            End Get
        End Property

        ''' <summary>
        ''' Serialized as RelinquishDefault. Its range of 0 to 150 and its default of 100 are in
        ''' percent, the unit fixed in InitializeProperties.
        ''' </summary>
        <System.ComponentModel.Category("BACnet Properties")> _
        <System.ComponentModel.DisplayName("Default value")> _
        <Range(0, 150.0)> _
        <System.ComponentModel.DefaultValue(100)> _
        <XmlElementName("RelinquishDefault")> _
        <Reportable(True, Common.PresentationProperty.DefaultValue, "Default Value")> _
        Public ReadOnly Property DefaultValue() As PropertyWithUnits(Of Integer)
            Get
                Return Properties("DefaultValue")
            End Get
        End Property
#End Region

#Region "Alarm Properties"
        ''' <summary>
        ''' Holds the BacnetIPAlarm created in InitializeAlarmProperties. OnResourcePropertyChanged
        ''' keeps that alarm's back-reference to this resource current.
        ''' </summary>
        <ComponentModel.Category("Alarm")> _
        <MergeInParent(True)> _
        <XmlElementName("")> _
        Public ReadOnly Property AlarmProperty() As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return Properties("Alarm")
            End Get
        End Property

        Public ReadOnly Property AlarmEnabled() As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' AndAlso short-circuits, so a missing alarm object yields False instead of
                ' dereferencing Nothing. When an alarm is present, the result is its Enabled
                ' value.
                Return Me.AlarmProperty.Value IsNot Nothing AndAlso Me.AlarmProperty.Value.Enabled.Value
            End Get
        End Property
#End Region

#Region "Bluetooth Smart Network properties"
        ''' <summary>
        ''' Range keeps it to one byte, 0 to 255, with a default of 0.
        ''' </summary>
        <ComponentModel.Category("Bluetooth Smart Network")> _
        <ComponentModel.DisplayName("Group number")> _
        <XmlElementName("GroupNumber")> _
        <ComponentModel.DefaultValue(0)> _
        <Range(0, 255)> _
        Public Overridable ReadOnly Property GroupNumber() As GenericProperty(Of Integer)
            Get
                Return Properties("GroupNumber")
            End Get
        End Property

        ''' <summary>
        ''' Seconds between 0.1 and 30, shown with two decimals, with a default of 5.
        ''' </summary>
        <ComponentModel.Category("Bluetooth Smart Network")> _
        <ComponentModel.DisplayName("Timeout")> _
        <XmlElementName("Timeout")> _
        <ComponentModel.DefaultValue(5)> _
        <Range(0.1, 30.0)> _
        <NumericPrecision(2)> _
        Public Overridable ReadOnly Property Timeout() As PropertyWithUnits(Of Single)
            Get
                Return Properties("Timeout")
            End Get
        End Property

        ''' <summary>
        ''' Marked read-only, with a default of 3 within the declared range of 0 to 7.
        ''' </summary>
        <ComponentModel.Category("Bluetooth Smart Network")> _
        <ComponentModel.DisplayName("Channel number")> _
        <XmlElementName("ChannelId")> _
        <System.ComponentModel.DefaultValue(3)> _
        <Range(0, 7)> _
        <ReadOnlyProperty(True)> _
        Public Overridable ReadOnly Property ChannelNumber() As GenericProperty(Of Integer)
            Get
                Return Properties("ChannelNumber")
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Creates a resource for the given index; the base constructor handles the index.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor; its state comes from the base class reading info.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Builds the property set in a fixed order: base entries, then this class's entries, then
        ''' FreezeUnits. FreezeUnits is reached through the typed getters, so the entries must
        ''' already exist. The alarm and trending entries follow, and Save runs last, once the full
        ''' set is present.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", EngineeringUnits.seconds))
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", EngineeringUnits.seconds))
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement", EngineeringUnits.percent))
            Me.Properties.Add(New PropertyWithUnits(Of Integer)(Me, "DefaultValue", EngineeringUnits.percent))
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "GroupNumber"))
            Me.Properties.Add(New PropertyWithUnits(Of Single)(Me, "Timeout", EngineeringUnits.seconds))
            Me.Properties.Add(New GenericProperty(Of Integer)(Me, "ChannelNumber"))

            ' Freezing keeps the seconds and percent units given above attached to these values.
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            CovIncrement.FreezeUnits = True
            Timeout.FreezeUnits = True
            DefaultValue.FreezeUnits = True

            ' Overridable hook, so a subclass can supply a different alarm setup at this point.
            InitializeAlarmProperties()

            MyBase.InitializeTrendingProperties()
            Save()
        End Sub

        ''' <summary>
        ''' Creates the Alarm entry with a new BacnetIPAlarm and points it back at this resource.
        ''' AlarmEnabled and OnResourcePropertyChanged rely on that link.
        ''' </summary>
        Protected Overridable Sub InitializeAlarmProperties()
            Me.Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAlarm()))
            Me.AlarmProperty.Value.SetResource(Me)
        End Sub

        ''' <summary>
        ''' Always True: this resource reports that it has a BACnet priority table.
        ''' </summary>
        Public Overrides Function HasPriorityTable() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' When the Alarm value is replaced by a different object, the old alarm is detached from
        ''' this resource and the new one attached, so only the current alarm refers back here.
        ''' Equal values are skipped, and a Nothing on either side is left alone. The base handler
        ''' runs for every change, including alarm changes.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If e.RootEvent.Property Is Me.AlarmProperty AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                If Not e.RootEvent.OldValue Is Nothing Then
                    CType(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                End If
                If Not e.RootEvent.NewValue Is Nothing Then
                    CType(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                End If
            End If
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Fixed trend log offset of 2000000. It is protected and overridable, so a subclass can
        ''' return another value.
        ''' </summary>
        Protected Overridable Function ICustomTrendLogIdProvider_GetResourceTrendLogOffset() As Integer
            Return 2000000
        End Function

        ''' <summary>
        ''' Private interface implementation that forwards to the overridable function, so callers
        ''' going through ICustomTrendLogIdProvider see any subclass override.
        ''' </summary>
        Private Function ICustomTrendLogIdProvider_GetResourceTrendLogOffset_IFace() As Integer Implements ICustomTrendLogIdProvider.GetResourceTrendLogOffset
            Return ICustomTrendLogIdProvider_GetResourceTrendLogOffset()
        End Function
    End Class
End Namespace
