Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.ObjectBrowser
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
Imports Braretix.Shared.Xml

Namespace Configuration.IP
    ''' <summary>
    ''' Implements BACnet IP VAV actuator command
    ''' </summary>
    <Serializable()>
    <Description("VAV Actuator Command")>
    <DefaultResourceMode(ResourceMode.OnNetwork Or ResourceMode.OnDevice Or ResourceMode.IsWriteableViaInputPortSet)>
    <ResourceConfigurationInfo("VavActuatorCommand")>
    <ResourceBlockInfo(GetType(BacnetIPVavInternalActuator))>
    <ObjectXmlReader(GetType(BacnetIPVavActuatorCommandResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPVavActuatorCommandResourceXmlWriter))>
    Public Class BacnetIPVavActuatorCommandResource
        Inherits BacnetIPObjectResource
        Implements ICovSubscribableObject
        Implements IBacnetIPAlarmProvider

#Region "Constants"

        ''' <summary>
        ''' This object is create on module number 1
        ''' </summary>
        Public Const ActuatorCommandObjectInstance As Integer = 107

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
        ''' Represents the type of object (according to BacnetIp object reference).
        ''' </summary>
        ''' <value>The type of the object.</value>
        Public Overrides ReadOnly Property ObjectType() As ObjectType
            Get
                ' Exposed as an analog output with a priority table (see HasPriorityTable). The
                ' companion position point is the analog input.
                Return ObjectType.AnalogOutput
            End Get
        End Property

        ''' <summary>
        ''' Gets the object instance. Represents the index of the instance of the device.
        ''' </summary>
        ''' <value>The index of the object instance</value>
        Public Overrides ReadOnly Property ObjectInstance() As Integer
            Get
                ' Every command resource reports instance 107 whatever its index. The writer pairs
                ' it with module number 1.
                Return ActuatorCommandObjectInstance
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
        ''' Gets the cov min send time property for the resource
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
        ''' Gets the COV max send time property for the resource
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
        ''' Gets the units that are associated with the resource's value (property)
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
        ''' The display text comes from GetFormattedDefaultValue, which is named here by string, so
        ''' renaming that method means updating this attribute. The value is persisted under the
        ''' RelinquishDefault element.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Default value")>
        <XmlElementName("RelinquishDefault")>
        <Reportable(True, 25, "Default Value")>
        <DisplayValueProvider("GetFormattedDefaultValue")>
        <DefaultValue(50)>
        Public ReadOnly Property DefaultValue() As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties.Item("DefaultValue"), PropertyWithUnits(Of Single))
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
        ''' Use this method to add any additional properties that your resource
        ''' has to support
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' These names must match the keys the getters above look up.
            Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))

            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' CovIncrement and DefaultValue start in percent, matching the ObjectUnit default.
            ' OnResourcePropertyChanged rebases CovIncrement when ObjectUnit changes.
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement", EngineeringUnits.Percent))
            Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "DefaultValue", EngineeringUnits.Percent))
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm()))

            ' Alarm must already be added, because Tags is placed relative to Alarm's index.
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ' Set default display name
            ObjectName.Value = "VAV Actuator Command"

            ObjectName.Save()
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            ' The default alarm is bound to this resource here. Replacement alarms are rebound in
            ' OnResourcePropertyChanged.
            AlarmProperty.Value.SetResource(Me)
            DefaultValue.FreezeUnits = True
            CovIncrement.FreezeUnits = True
            InitializeTrendingProperties()

            ' Runs after ObjectUnit is registered, so the format is built from its value.
            InitializeResourceFormat()
        End Sub

        Public Overrides Function HasPriorityTable() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Creates the companion position resource and links it as a shadow copy of this command.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Without a resource manager or device platform, no position point is created, and
            ' setup ends after the base class work.
            If ResourceManager Is Nothing OrElse DevicePlatform Is Nothing Then
                Return
            End If

            Dim position = CType(ResourceManager.CreateNextResource(GetType(BacnetIPVavActuatorPositionResource), Nothing, String.Empty, False), BacnetIPVavActuatorPositionResource)
            ResourceManager.AddRelation(Me, position, ResourceRelationshipType.SingleOwnership)
        End Sub

        ''' <summary>
        ''' Initialize resource format
        ''' </summary>
        Private Sub InitializeResourceFormat()
            ' NoUnits means no format, so values are shown without a unit.
            If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
            Else
                Me.ResourceFormat = Nothing
            End If
        End Sub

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
                ' CovIncrement is expressed in the object's unit. NoUnits clears its base unit.
                Case e.Property Is ObjectUnit
                    If ObjectUnit.Value = EngineeringUnits.NoUnits Then
                        CovIncrement.SetBaseUnits(Nothing)
                    Else
                        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(ObjectUnit.Value))
                    End If
                    InitializeResourceFormat()
            End Select
        End Sub

        ''' <summary>
        ''' This returns the default value with formatting (like units)
        ''' </summary>
        ''' <returns>The value with formatting (like units) in string.</returns>
        Protected Function GetFormattedDefaultValue() As String
            ' Without a format, the Single is converted to text implicitly using the current
            ' culture, so 50.5 can appear as "50,5".
            If Me.ResourceFormat IsNot Nothing Then
                Return (Me.ResourceFormat).GetFormattedText(Me.DefaultValue.Value, Me.Project)
            Else
                Return Me.DefaultValue.Value
            End If
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Only the type check is added here; every property is read by the base class.
    ''' </summary>
    Public Class BacnetIPVavActuatorCommandResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader
#Region "Public Properties"
        ''' <summary>
        ''' Object being read
        ''' </summary>
        ''' <value>The object to read.</value>
        ''' <returns>The object to read.</returns>
        Public Overloads Property ObjectToRead() As BacnetIPVavActuatorCommandResource
            Get
                Return CType(MyBase.ObjectToRead, BacnetIPVavActuatorCommandResource)
            End Get
            Set(ByVal value As BacnetIPVavActuatorCommandResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPVavActuatorCommandResource).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Properties are written by the base class; this class only adds the module number.
    ''' </summary>
    Public Class BacnetIPVavActuatorCommandResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter
#Region "Public Properties"
        ''' <summary>
        ''' Object being written
        ''' </summary>
        ''' <value>The object to write.</value>
        ''' <returns>The object to write.</returns>
        Public Overloads Property ObjectToWrite() As BacnetIPVavActuatorCommandResource
            Get
                Return CType(MyBase.ObjectToWrite, BacnetIPVavActuatorCommandResource)
            End Get
            Set(ByVal value As BacnetIPVavActuatorCommandResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPVavActuatorCommandResource).IsAssignableFrom(objectType)
        End Function


        ''' <summary>
        ''' Writes the VirtualProperties to xml node.
        ''' </summary>
        ''' <param name="node">The node in which the xml fragment related to this object will be written.</param>
        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            ' Always 1, the module that the fixed instance 107 is created on.
            XmlTools.WriteElementValueFromPath(node, "Configuration\ModuleNumber", 1)
        End Sub

    End Class
End Namespace
