Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    ''' <summary>
    ''' Implements BACnet IP VAV actuator position
    ''' </summary>
    <Serializable()>
    <Description("VAV Actuator Position")>
    <DefaultResourceMode(ResourceMode.OnNetwork Or ResourceMode.OnDevice Or ResourceMode.IsWriteableViaInputPortSet)>
    <ResourceConfigurationInfo("VavActuatorPosition")>
    <ResourceBlockInfo(GetType(BacnetIPVavInternalActuator))>
    <ObjectXmlReader(GetType(BacnetIPVavActuatorPositionResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPVavActuatorPositionResourceXmlWriter))>
    Public Class BacnetIPVavActuatorPositionResource
        Inherits BacnetIPObjectResource
        Implements ICovSubscribableObject
        Implements IBacnetIPAlarmProvider

#Region "Constants"

        ''' <summary>
        ''' This object is create On module number 1
        ''' </summary>
        Public Const ActuatorPositionObjectInstance As Integer = 106

#End Region

#Region "Interface Implementations"

        ''' <summary>
        ''' Guarded by Contains, so a property absent from the collection yields Nothing.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime() As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties.Item("CovMinSendTime")
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod() As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties.Item("CovPeriod")
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Represents the type of object (According to Bacnet object reference).
        ''' </summary>
        ''' <value>The type of the object.</value>
        Public Overrides ReadOnly Property ObjectType() As ObjectType
            Get
                ' Exposed as an analog input with no priority table. The command point is the
                ' analog output.
                Return ObjectType.AnalogInput
            End Get
        End Property

        ''' <summary>
        ''' Gets the object instance. Represents the index of the instance of the device.
        ''' </summary>
        ''' <value>The index of the object instance</value>
        Public Overrides ReadOnly Property ObjectInstance() As Integer
            Get
                ' Reports instance 106 whatever its index. This resource is created alongside the
                ' command resource (instance 107) by that resource's InternalSetupResource.
                Return ActuatorPositionObjectInstance
            End Get
        End Property

        ''' <summary>
        ''' Gets the BroadcastMode property for the resource
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Broadcast mode")>
        <DefaultValue(BacnetIPNetworkValueBroadcastMode.None)>
        <ValueRepresentation(ValueRepresentation.String)>
        <ResourceDrivenUserTrigger(True)>
        Public ReadOnly Property BroadcastMode() As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return CType(Properties.Item("BroadcastMode"), GenericProperty(Of BacnetIPNetworkValueBroadcastMode))
            End Get
        End Property

        ''' <summary>
        ''' Gets the CovMinSendTime property for the resource
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        Public Overridable ReadOnly Property CovMinSendTime() As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties.Item("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets the cov max send time property for the resource
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <XmlElementName("CovMaxSendTime")>
        <DefaultValue(300)>
        Public Overridable ReadOnly Property CovPeriod() As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties.Item("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets the CovIncrement property for the resource
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties.Item("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Gets the units that are associated with the resource's value (Property)
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <ReadOnlyProperty(True)>
        <XmlElementName("Units")>
        <ValueRepresentation(ValueRepresentation.String)>
        <DefaultValue(EngineeringUnits.Percent)>
        Public ReadOnly Property ObjectUnit() As GenericProperty(Of EngineeringUnits)
            Get
                Return CType(Properties.Item("ObjectUnit"), GenericProperty(Of EngineeringUnits))
            End Get
        End Property

        ''' <summary>
        ''' Gets the alarm property.
        ''' </summary>
        ''' <value>The alarm property.</value>
        <Category("Alarm")>
        <MergeInParent(True)>
        <XmlElementName("")>
        Public ReadOnly Property AlarmProperty() As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                ' The collection key is "Alarm", not the member name.
                Return CType(Properties.Item("Alarm"), GenericProperty(Of BacnetIPAlarm))
            End Get
        End Property

        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' False when no alarm object is set, so callers need no separate Nothing check.
                Return AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' Get a generic summary about the object identification.
        ''' </summary>
        ''' <value>A string with the resource summarized object identification.</value>
        ''' <returns>A string with the resource summarized object identification.</returns>
        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                Return String.Empty
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overriden Methods"

        ''' <summary>
        ''' Initializes properties you specifically need for your resource.  
        ''' use this method to add any additional properties that your resource
        ''' has to support
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' These names must match the keys the getters above look up. Unlike the command point,
            ' there is no DefaultValue here.
            Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))

            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' Starts in percent, matching the ObjectUnit default. It is rebased when ObjectUnit
            ' changes.
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement", EngineeringUnits.Percent))
            Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm()))

            ' Alarm must already be added, because Tags is placed relative to Alarm's index.
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' Set default display name
            ObjectName.Value = "VAV Actuator Position"

            ObjectName.Save()
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            ' The default alarm is bound to this resource here. Replacement alarms are rebound in
            ' OnResourcePropertyChanged.
            AlarmProperty.Value.SetResource(Me)
            CovIncrement.FreezeUnits = True
            InitializeTrendingProperties()

            ' Runs after ObjectUnit is registered. It runs again whenever ObjectUnit changes.
            UpdateResourceFormat()
        End Sub

        Public Overrides Function HasPriorityTable() As Boolean
            Return False
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Shared Equals accepts Nothing on either side. The old alarm is unbound before the
            ' new one is bound, so only the current alarm points back at this resource.
            If e.RootEvent.Property Is AlarmProperty AndAlso Not Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                ' Must change the parent of the alarm property when the value is changed.
                If e.RootEvent.OldValue IsNot Nothing Then
                    DirectCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                End If

                If e.RootEvent.NewValue IsNot Nothing Then
                    DirectCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
                End If
            End If

            ' Units might have changed: update the trend properties units too.
            Select Case True
                ' CovIncrement follows the object's unit, and NoUnits clears it. The format is
                ' refreshed too, so displayed values carry the new unit.
                Case e.Property Is ObjectUnit
                    If ObjectUnit.Value = EngineeringUnits.NoUnits Then
                        CovIncrement.SetBaseUnits(Nothing)
                    Else
                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(ObjectUnit.Value))
                    End If

                    UpdateResourceFormat()
            End Select
        End Sub

        ''' <summary>
        ''' Initialize resource format
        ''' </summary>
        Private Sub UpdateResourceFormat()
            ' NoUnits means no format, so values are shown without a unit.
            If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
            Else
                Me.ResourceFormat = Nothing
            End If
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Only the type check is added here; every property is read by the base class.
    ''' </summary>
    Public Class BacnetIPVavActuatorPositionResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader
#Region "Public Properties"
        ''' <summary>
        ''' Object being read
        ''' </summary>
        ''' <value>The object to read.</value>
        ''' <returns>The object to read.</returns>
        Public Overloads Property ObjectToRead() As BacnetIPVavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToRead, BacnetIPVavActuatorPositionResource)
            End Get
            Set(ByVal value As BacnetIPVavActuatorPositionResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPVavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function
    End Class
End Namespace
