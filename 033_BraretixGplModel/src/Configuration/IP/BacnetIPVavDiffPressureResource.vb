Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP

Imports Braretix.Shared
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml

Namespace Configuration.IP

    ''' <summary>
    ''' A Class to handle configuration of a BACNet_IP Element with ObjectType Analog Input and an explicit ObjectInstance of 105.
    ''' </summary>
    ''' <remarks>
    ''' This is a virtual object: it has no hardware of its own.
    ''' </remarks>
    <ResourceConfigurationInfo("VavDiffPressure")>
    <Description("Differential Pressure")>
    <DefaultResourceMode(ResourceMode.NoHardware)>
    <ResourceBlockInfo(GetType(Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPVavDiffPressure))>
    <ObjectXmlReader(GetType(BacnetIPVavDiffPressureResourceXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPVavDiffPressureResourceXmlWriter))>
    <Serializable>
    Public Class BacnetIPVavDiffPressureResource
        Inherits BacnetIPObjectResource
        Implements ICovSubscribableObject
        Implements IBacnetIPAlarmProvider


        ''' <summary>
        ''' Pre-defined BACnet Instance number of this virtual object.
        ''' </summary>
        Public Const DiffPressureObjectInstance As Integer = 105


#Region "Wrapping of BACNet interfaces"

        ''' <summary>
        ''' The BacnetIPVavDiffPressureResource implements the interface <see cref="ICovSubscribableObject"/>, 
        ''' on which the directive of non-public must be respected, therefore explicit interface implementation is used when forwarding access to 
        ''' other GPL framework objects that should not be able to access the interfaces methods.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Callers of the COV interface get Nothing, not a missing entry, so they must
                ' handle Nothing.
                If Properties.Contains("CovMinSendTime") Then Return Properties("CovMinSendTime")
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' The BacnetIPVavDiffPressureResource implements the interface <see cref="ICovSubscribableObject"/>, 
        ''' on which the directive of non-public must be respected, therefore explicit interface implementation is used when forwarding access to 
        ''' other GPL framework objects that should not be able to access the interfaces methods.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                ' This follows the same Nothing-when-absent rule as CovMinSendTime.
                If Properties.Contains("CovPeriod") Then Return Properties("CovPeriod")
                Return Nothing
            End Get
        End Property

#End Region


#Region "Bacnet Mandatory Properties Overriding"

        ''' <summary>
        ''' Setting of the read Bacnet Object Type of a Analog Input Module.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType As Braretix.Network.Data.Bacnet.ObjectType
            Get
                Return Braretix.Network.Data.Bacnet.ObjectType.AnalogInput
            End Get
        End Property

        ''' <summary>
        ''' Provides the predefined Bacnet Object Instance.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectInstance As Integer
            Get
                ' The instance never depends on the constructor index, so every resource of this
                ' type reports instance 105.
                Return DiffPressureObjectInstance
            End Get
        End Property

#End Region


#Region "Object Properties"

        ''' <summary>
        ''' Broadcast mode
        '''   Yabe name: BroadcastMode
        '''   Source: BACNet Object Parameters.xlsx
        '''   Category: Bacnet Properties
        '''   Sort Order:
        '''   Description: Defines how the network value is sent to the network
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Broadcast mode")>
        <ResourceDrivenUserTrigger(True)>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.AsHex)>
        Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
            Get
                Return Properties("BroadcastMode")
            End Get
        End Property

        ''' <summary>
        ''' COV min send time
        '''   Yabe name: CovMinSendTime
        '''   Source: BACNet Object Parameters.xlsx
        '''   Category: Bacnet Properties
        '''   Sort Order:
        '''   Description: Minimum time between COV transmissions
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' COV max send time
        '''   Yabe name: CovMaxSendTime
        '''   Source: BACNet Object Parameters.xlsx
        '''   Category: Bacnet Properties
        '''   Sort Order:
        '''   Description: Maximum allowed time between COV transmissions
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <XmlElementName("CovMaxSendTime")>
        Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                ' The internal key is "CovPeriod", but XmlElementName writes it as CovMaxSendTime.
                ' The key must also match the COV interface member and InitializeProperties.
                Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' COV increment
        '''   Yabe name: CovIncrement
        '''   Source: BACNet Object Parameters.xlsx
        '''   Category: Bacnet Properties
        '''   Sort Order:
        '''   Description: An analog input is transmitted by COV if and only if its value changed by an amount equal to or greater than 
        '''   this number (in Present_Value's first engineering units) since the last transmission.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        <NumericPrecision(16)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property

        ''' <summary>
        ''' Units
        '''   Yabe name: Units
        '''   Source: BACNet Object Parameters.xlsx
        '''   Category: 
        '''   Sort Order: 5
        '''   Description: Units for the Analog Input
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("Units")>
        <XmlElementName("Units")>
        <ValueRepresentation(ValueRepresentation.AsHex)>
        <UnitGroupRestriction("Pressure")>
        <DefaultValue(95)>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
            Get
                Return Properties("ObjectUnit")
            End Get
        End Property

        <Category("Alarm")>
        <MergeInParent(True)>
        <XmlElementName("")>
        Public ReadOnly Property AlarmProperty As GenericProperty(Of BacnetIPAlarm) Implements IBacnetIPAlarmProvider.AlarmProperty
            Get
                Return Properties("Alarm")
            End Get
        End Property

        ''' <summary>
        ''' Returns a boolean indicating that alarm generation state for this resource.
        ''' </summary>
        ''' <value>Alarm generation state</value>	
        Public ReadOnly Property AlarmEnabled As Boolean Implements IBacnetIPAlarmProvider.AlarmEnabled
            Get
                ' AndAlso stops Enabled from being read when no alarm is assigned. In that case
                ' the result is False.
                Return AlarmProperty.Value IsNot Nothing AndAlso AlarmProperty.Value.Enabled.Value
            End Get
        End Property
#End Region


#Region "Construction"
        ''' <summary>
        ''' No summarized object identification is provided for this resource.
        ''' </summary>
        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Creates the resource with the given index.
        ''' </summary>
        ''' <param name="index">Automatically populated by the framework with the next free resource unique identifier created for the given project </param>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub


        ''' <summary>
        ''' Deserialization constructor. It should NOT contain any more logic or initialization (see <see cref="InitializeProperties"/>).
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Ensures that the resource object contains internal object member resource property <see cref="ObjectProperty"/>.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            'Add the properties to the property list
            MyBase.InitializeProperties()
            ' These keys must match the strings used by the getters and by the COV interface
            ' members.
            Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.seconds)))
            Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.seconds)))
            Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
            Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
            ' A default analog alarm is created here, so AlarmProperty.Value is set unless it is
            ' later replaced.
            Properties.Add(New GenericProperty(Of BacnetIPAlarm)(Me, "Alarm", New BacnetIPAnalogAlarm()))
            ' This must run after the alarm is added, because the target index is taken from the
            ' alarm's position. If the alarm sits at index 8, Tags is moved to index 7.
            Properties.MoveItemToIndex(Tags, Properties.IndexOf(AlarmProperty) - 1)

            ObjectName.Value = "VAV Differential Pressure"
            ObjectName.Save()
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            ' The default alarm is linked back to this resource. Replacement alarms are linked in
            ' OnResourcePropertyChanged.
            AlarmProperty.Value.SetResource(Me)
            CovIncrement.FreezeUnits = True
            'Initialize trending properties
            InitializeTrendingProperties()

        End Sub
#End Region


#Region "Def. of predefined values of object properties"

        ''' <summary>
        ''' Updates the resource format before saving.
        ''' </summary>
        Protected Overrides Sub InternalSave()
            ' The format is rebuilt from ObjectUnit before the base save, so the saved format
            ' follows the current units.
            UpdateResourceFormat()
            MyBase.InternalSave()
        End Sub

        ''' <summary>
        ''' GPL framework Setup Method.
        ''' For a new resource, initializes the COV increment and the units according to the project measurement system.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            ' Only new resources receive defaults. Loaded resources keep their stored increment
            ' and units.
            If IsNew Then
                CovIncrement.FastSetValue(1)
                ' The default increment is 1 Pa. It is converted only if the unit change below
                ' reaches UpdateCovIncrementUnit and the conditions there hold.
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(EngineeringUnits.Pascals))
                CovIncrement.Save()
                If Project.MeasurementSystem = MeasurementSystem.Metric Then
                    ObjectUnit.Value = EngineeringUnits.Pascals
                Else
                    ObjectUnit.Value = EngineeringUnits.InchesOfWater
                End If
                ObjectUnit.Save()
            End If

        End Sub

#End Region

#Region " Events handling "

        ''' <summary>
        ''' Ensures the execution of related coding when mandatory properties are changed.
        '''  - Updates the COV increment units and the resource format when the units change
        '''  - Controls "Alarm" property, reciprocally sets this and "Alarm.Resource" values. 
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            'When the "Alarm" property is changed, unset its previous owner resource field and set its new owner field with this resource
            If e.RootEvent.Property Is AlarmProperty AndAlso Not [Equals](e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                ' The old alarm is unlinked before the new one is linked, so an alarm never keeps
                ' pointing at a resource that has dropped it.
                If e.RootEvent.OldValue IsNot Nothing Then DirectCast(e.RootEvent.OldValue, BacnetIPAlarm).SetResource(Nothing)
                If e.RootEvent.NewValue IsNot Nothing Then DirectCast(e.RootEvent.NewValue, BacnetIPAlarm).SetResource(Me)
            End If

            ' The increment units are updated before the format, and both follow the new
            ' ObjectUnit.
            If e.Property Is ObjectUnit Then
                UpdateCovIncrementUnit()
                UpdateResourceFormat()
            End If

        End Sub

        Private Sub UpdateCovIncrementUnit()
            ' NoUnits clears the increment's base units without touching its value.
            If ObjectUnit.Value = EngineeringUnits.NoUnits Then
                CovIncrement.SetBaseUnits(Nothing)
            Else
                Dim newUnit As Unit = UnitsManager.GetUnit(ObjectUnit.Value)
                ' The value is converted only outside an update, when units already exist, and
                ' when the old and new units share a group but differ. For example, an increment
                ' of 1 Pa becomes about 0.004 inches of water. Across groups, or with no current
                ' units, the number is kept and only its units change.
                If Not InUpdate AndAlso CovIncrement.Units IsNot Nothing AndAlso newUnit.Group.Name.Equals(CovIncrement.Units.Group.Name, StringComparison.InvariantCultureIgnoreCase) AndAlso newUnit.Id <> CovIncrement.Units.Id Then
                    CovIncrement.FastSetValue(CovIncrement.Units.ConvertValue(CovIncrement.Value, newUnit))
                End If
                CovIncrement.SetBaseUnits(newUnit)
                CovIncrement.Save()
            End If
            ' Listeners are notified in both branches, so they see a unit change even when the
            ' number stays the same.
            CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
        End Sub

        Private Sub UpdateResourceFormat()
            ' NoUnits leaves the resource with no format at all.
            If ObjectUnit.Value <> EngineeringUnits.NoUnits Then
                ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(ObjectUnit.Value))
            Else
                ResourceFormat = Nothing
            End If
        End Sub


        ''' <summary>
        ''' Handles a Change of the Project Measurement System.
        ''' </summary>    
        ''' <param name="newSystem">The new <see cref="MeasurementSystem"/>.</param>
        Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)
            ' This only acts while the increment is in the Pressure group. Any pressure unit
            ' chosen earlier is replaced by Pa or inches of water.
            If CovIncrement.Units IsNot Nothing AndAlso CovIncrement.Units.Group.Name = "Pressure" Then
                If Project.MeasurementSystem = MeasurementSystem.Metric Then
                    ObjectUnit.Value = EngineeringUnits.Pascals
                Else
                    ObjectUnit.Value = EngineeringUnits.InchesOfWater
                End If
                ObjectUnit.Save()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Updates the COV increment units and the resource format after deserialization. 
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            ' This repeats the steps a unit change triggers, bringing the increment units and the
            ' format into line with the restored ObjectUnit.
            UpdateCovIncrementUnit()
            UpdateResourceFormat()
        End Sub

    End Class

    ''' <summary>
    ''' Selected through the ObjectXmlReader attribute, this reader adds only type matching and
    ''' typed access.
    ''' </summary>
    Public Class BacnetIPVavDiffPressureResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader

        ''' <summary>
        ''' Shadows the base property to give typed access. CType throws if the base holds a
        ''' different type.
        ''' </summary>
        Public Shadows Property ObjectToRead() As BacnetIPVavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToRead, BacnetIPVavDiffPressureResource)
            End Get
            Set(ByVal toBeRead As BacnetIPVavDiffPressureResource)
                MyBase.ObjectToRead = toBeRead
            End Set
        End Property


        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPVavDiffPressureResource).IsAssignableFrom(objectType)
        End Function
    End Class

    Public Class BacnetIPVavDiffPressureResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

        Public Shadows Property ObjectToWrite() As BacnetIPVavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToWrite, BacnetIPVavDiffPressureResource)
            End Get
            Set(ByVal toBeWritten As BacnetIPVavDiffPressureResource)
                MyBase.ObjectToWrite = toBeWritten
            End Set
        End Property


        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' IsAssignableFrom also accepts subclasses of the resource.
            Return GetType(BacnetIPVavDiffPressureResource).IsAssignableFrom(objectType)
        End Function


        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            ' Runs after the base writer, so the fixed module number 1 is written last at this
            ' path.
            XmlTools.WriteElementValueFromPath(node, "Configuration\ModuleNumber", 1)
        End Sub
    End Class

End Namespace
