' Models a BACnet smart-sensor block with four measurement groups: space temperature, humidity,
' CO2 and occupancy. Each group has a main output, status outputs (out of service, fault,
' reliability), an alarm setpoint input and an in-alarm output; there is also an elevation input
' and a number output. Both constructors build the same port set by name, and the typed properties
' look those ports up by the same strings. A block resource arrives through UpdateContent, which
' runs one update routine per group. Each routine shows or hides that group's ports depending on
' which input types the resource supports and whether the platform supports alarms. A platform
' change sets a flag so that the next content update saves the block's state first and restores it
' afterwards.
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports System.ComponentModel

Namespace Shapes.Blocks.Bacnet

    ''' <summary>
    ''' The BacnetSmartVue Module block
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable(), SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("ComSensor"), ContextualHelp(908)>
    Public Class BacnetSmartVueModule
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IMeasurementConvertible

#Region "Fields"

        ''' <summary>
        ''' Marked NonSerialized, so it is never written to the stream. Because VB runs field
        ''' initializers in every constructor that calls a base constructor, the deserialization
        ''' constructor also starts it at True.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

#End Region ' Fields

#Region "Properties"

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' The resource's own display name is used only when the block sits in a document
                ' and its Index property is bound to a resource. Otherwise the generic display
                ' name of the resource type is returned, so a block on the palette or a detached
                ' block still has a name.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, BacnetSmartVueModuleResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(BacnetSmartVueModuleResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("SmartSensorInput")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property

        ''' <summary>
        ''' Get the InstanceNumber property
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The "Index" entry is added by CreateProperties. The cast assumes that nothing
                ' else has replaced that entry with a different property type.
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Get or set the value of the index.
        ''' </summary>
        ''' <value>The index value.  Ranges from -4194304 to 4194303</value>
        ''' <remarks></remarks>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' The stored value is converted with CInt, so a non-integral value is rounded by
                ' VB's conversion rules rather than truncated.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Get the resource type
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetSmartVueModuleResource)
            End Get
        End Property

        ''' <summary>
        ''' Indicates if the object supports resource management
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                ' Declared Private, so callers can reach this flag only through the
                ' ISelfResourceManageable interface.
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates if we use dynamic port creation
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                ' The port set is fixed by CreatePorts and is never rebuilt from configuration, so
                ' this always returns False.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Get the SpaceTempAlarmSetpoint input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempAlarmSetpoint As InputPort
            Get
                ' Each port accessor looks its port up by a string key. That key must stay
                ' identical to the name used in CreatePorts, or the lookup no longer finds the
                ' port built there.
                Return InputPorts("SpaceTempAlarmSetpoint")
            End Get
        End Property

        ''' <summary>
        ''' Get the humidity alarm setpoint input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityAlarmSetpoint As InputPort
            Get
                Return InputPorts("HumidityAlarmSetpoint")
            End Get
        End Property

        ''' <summary>
        ''' Get the CO2 alarm setpoint input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2AlarmSetpoint As InputPort
            Get
                Return InputPorts("CO2AlarmSetpoint")
            End Get
        End Property

        ''' <summary>
        ''' Get the occupancy alarm value input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OccupancyAlarmValue As InputPort
            Get
                ' The occupancy accessors map onto ports named with "Motion". Renaming either the
                ' property or the port string requires keeping the two in step.
                Return InputPorts("MotionAlarmValue")
            End Get
        End Property

        ''' <summary>
        ''' Get the elevation input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ElevationInput As InputPort
            Get
                Return InputPorts("Elevation")
            End Get
        End Property

        ''' <summary>
        ''' Get the SpaceTemp output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempOutput As OutputPort
            Get
                Return OutputPorts("SpaceTemp")
            End Get
        End Property

        ''' <summary>
        ''' Get the humidity output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityOutput As OutputPort
            Get
                Return OutputPorts("Humidity")
            End Get
        End Property

        ''' <summary>
        ''' Get the CO2 output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2Output As OutputPort
            Get
                Return OutputPorts("CO2")
            End Get
        End Property

        ''' <summary>
        ''' Get the occupancy output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OccupancyOutput As OutputPort
            Get
                Return OutputPorts("Motion")
            End Get
        End Property

        ''' <summary>
        ''' Get the SpaceTempOutOfService output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("SpaceTempOutOfService")
            End Get
        End Property

        ''' <summary>
        ''' Get the SpaceTempFault output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempFaultOutput As OutputPort
            Get
                Return OutputPorts("SpaceTempFault")
            End Get
        End Property

        ''' <summary>
        ''' Get the CO2OutOfService output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2OutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("CO2OutOfService")
            End Get
        End Property

        ''' <summary>
        ''' Get the CO2Fault output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2FaultOutput As OutputPort
            Get
                Return OutputPorts("CO2Fault")
            End Get
        End Property

        ''' <summary>
        ''' Get the SpaceTempReliability output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempReliabilityOutput As OutputPort
            Get
                Return OutputPorts("SpaceTempReliability")
            End Get
        End Property

        ''' <summary>
        ''' Get the CO2Reliability output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2ReliabilityOutput As OutputPort
            Get
                Return OutputPorts("CO2Reliability")
            End Get
        End Property

        ''' <summary>
        ''' Get the HumidityOutOfService output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("HumidityOutOfService")
            End Get
        End Property

        ''' <summary>
        ''' Get the HumidityFault output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityFaultOutput As OutputPort
            Get
                Return OutputPorts("HumidityFault")
            End Get
        End Property

        ''' <summary>
        ''' Get the HumidityReliability output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityReliabilityOutput As OutputPort
            Get
                Return OutputPorts("HumidityReliability")
            End Get
        End Property

        ''' <summary>
        ''' Get the OccupancyOutOfService output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OccupancyOutOfServiceOutput As OutputPort
            Get
                Return OutputPorts("MotionOutOfService")
            End Get
        End Property

        ''' <summary>
        ''' Get the OccupancyFault output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OccupancyFaultOutput As OutputPort
            Get
                Return OutputPorts("MotionFault")
            End Get
        End Property

        ''' <summary>
        ''' Get the OccupancyReliability output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OccupancyReliabilityOutput As OutputPort
            Get
                Return OutputPorts("MotionReliability")
            End Get
        End Property

        ''' <summary>
        ''' Gets the SpaceTemp alarm output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempInAlarm As OutputPort
            Get
                Return OutputPorts("SpaceTempInAlarm")
            End Get
        End Property
        ''' <summary>
        ''' Gets the CO2 alarm output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2InAlarm As OutputPort
            Get
                Return OutputPorts("CO2InAlarm")
            End Get
        End Property

        ''' <summary>
        ''' Gets the humidity alarm output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityInAlarm As OutputPort
            Get
                Return OutputPorts("HumidityInAlarm")
            End Get
        End Property

        ''' <summary>
        ''' Gets the occupancy alarm output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OccupancyInAlarm As OutputPort
            Get
                Return OutputPorts("MotionInAlarm")
            End Get
        End Property

        ''' <summary>
        ''' Get the number output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                ' The "Number" output belongs to no sensor group, and none of the Update*Ports
                ' routines touches it.
                Return OutputPorts("Number")
            End Get
        End Property

        ''' <summary>
        ''' Get the shape version.
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property Version As String
            Get
                ' OnShapeVersionChanged compares the stored version against this value. A saved
                ' block reporting "1" gets the CO2 and occupancy formats reapplied when it is
                ' upgraded.
                Return "2"
            End Get
        End Property

#End Region ' Properties

#Region "Construction"

        ''' <summary>
        ''' Default Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' The width is set before the ports are created. It is wider than the ExternalPoint
            ' block's setting of 144 minus 24, which leaves room for the port labels.
            Me.Width = 120

            'Create the ports
            Me.CreatePorts()

            'Set the port formats of the non visible output ports
            Me.SpaceTempOutOfServiceOutput.Format = New BooleanFormat()
            ' Status outputs follow one pattern throughout: out-of-service, fault and in-alarm use
            ' a boolean format, and reliability uses the shared BACnet reliability enumeration.
            ' SpaceTempOutput gets no format here, because UpdateSpaceTempPorts chooses one from
            ' the project's measurement system.
            Me.SpaceTempFaultOutput.Format = New BooleanFormat()
            ' Every reliability output, in all four groups, uses the same enumeration format,
            ' looked up by this key.
            Me.SpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.SpaceTempInAlarm.Format = New BooleanFormat()

            ' Humidity has only one unit, so its format is fixed here rather than depending on the
            ' measurement system.
            Me.HumidityOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PercentageRelativeHumidity))
            Me.HumidityOutOfServiceOutput.Format = New BooleanFormat()
            Me.HumidityFaultOutput.Format = New BooleanFormat()
            Me.HumidityReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.HumidityInAlarm.Format = New BooleanFormat()

            ' The CO2 and occupancy formats set here are the same ones OnShapeVersionChanged
            ' applies to blocks saved at version 1.
            Me.CO2Output.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PartsPerMillion))
            Me.CO2OutOfServiceOutput.Format = New BooleanFormat()
            Me.CO2FaultOutput.Format = New BooleanFormat()
            Me.CO2ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.CO2InAlarm.Format = New BooleanFormat()

            ' The main occupancy output is boolean, unlike the other three main outputs, which
            ' carry engineering units.
            Me.OccupancyOutput.Format = New BooleanFormat()
            Me.OccupancyOutOfServiceOutput.Format = New BooleanFormat()
            Me.OccupancyFaultOutput.Format = New BooleanFormat()
            Me.OccupancyReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.OccupancyInAlarm.Format = New BooleanFormat()
        End Sub

        ''' <summary>
        ''' Deserialization Constructor
        ''' </summary>
        ''' <param name="info">Serialization information</param>
        ''' <param name="context">Streaming context</param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base constructor restores the serialized state, and then the ports are rebuilt
            ' with the same names as in the default constructor. No formats are assigned on this
            ' path.
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub

#End Region ' Construction

#Region "Public Methods"

        Protected Overrides Sub CreateProperties()
            ' A single limited-resource property named "Index" is registered, and it is tied to
            ' the SmartVue resource type. IndexProperty, Index and ProgrammaticName all read
            ' through this entry.
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetSmartVueModuleResource)))
        End Sub

        ''' <summary>
        ''' Create the ports
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreatePorts()
            'Inputs
            Me.InputPorts.Add(New InputPort(Me, "SpaceTempAlarmSetpoint", PortType.Numeric))

            'Outputs
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTemp", PortType.Numeric, False))
            ' For each group the main output is created first and its four status outputs after
            ' it, so the port collections stay in group order: space temperature, humidity, CO2,
            ' then occupancy.
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempOutOfService", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempFault", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempReliability", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempInAlarm", PortType.Numeric))

            'Inputs
            Me.InputPorts.Add(New InputPort(Me, "HumidityAlarmSetpoint", PortType.Numeric))

            'Outputs
            Me.OutputPorts.Add(New OutputPort(Me, "Humidity", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityOutOfService", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityFault", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityReliability", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityInAlarm", PortType.Numeric))

            'Inputs
            Me.InputPorts.Add(New InputPort(Me, "CO2AlarmSetpoint", PortType.Numeric))

            'Outputs
            Me.OutputPorts.Add(New OutputPort(Me, "CO2", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2OutOfService", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2Fault", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2Reliability", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2InAlarm", PortType.Numeric))

            'Inputs
            Me.InputPorts.Add(New InputPort(Me, "Elevation", PortType.Numeric))
            ' The elevation input is created here, among the occupancy ports. Its visibility and
            ' program-only state, however, follow CO2 support in UpdateCO2Ports.
            Me.InputPorts.Add(New InputPort(Me, "MotionAlarmValue", PortType.Numeric))

            'Outputs
            Me.OutputPorts.Add(New OutputPort(Me, "Motion", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionOutOfService", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionFault", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionReliability", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionInAlarm", PortType.Numeric))

            'Output
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

            'Define unit conversions for elevation input
            ElevationInput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.Feet, EngineeringUnits.Feet, True, False)

            'In theory all internal firmware ports should remain invisible (all in the Calculation property of the firmware function block).
            'These ports have been exported automatically, but in the end this is not necessary, even if requested on paper when preparing this custom component:
            'That's also why their conversion function was never properly implemented by them in the first place.
            Me.SpaceTempAlarmSetpoint.Visible = False
            ' Every port other than the four main outputs starts hidden. The update routines later
            ' change Visible only for those four main outputs, so the rest stay hidden and only
            ' their program-only state varies with the resource.
            Me.SpaceTempInAlarm.Visible = False

            Me.SpaceTempOutOfServiceOutput.Visible = False
            Me.SpaceTempFaultOutput.Visible = False
            Me.SpaceTempReliabilityOutput.Visible = False

            Me.HumidityAlarmSetpoint.Visible = False
            Me.HumidityInAlarm.Visible = False

            Me.HumidityOutOfServiceOutput.Visible = False
            Me.HumidityFaultOutput.Visible = False
            Me.HumidityReliabilityOutput.Visible = False

            Me.CO2AlarmSetpoint.Visible = False
            Me.CO2InAlarm.Visible = False

            Me.CO2OutOfServiceOutput.Visible = False
            Me.CO2FaultOutput.Visible = False
            Me.CO2ReliabilityOutput.Visible = False

            Me.ElevationInput.Visible = False

            Me.OccupancyAlarmValue.Visible = False
            Me.OccupancyInAlarm.Visible = False

            Me.OccupancyOutOfServiceOutput.Visible = False
            Me.OccupancyFaultOutput.Visible = False
            Me.OccupancyReliabilityOutput.Visible = False

            ' The number output is hidden once here and is never made visible again anywhere in
            ' this class.
            Me.NumberOutput.Visible = False
        End Sub

        ''' <summary>
        ''' Create a copy of the shape.
        ''' </summary>
        ''' <returns>Return the shape clone.</returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            ' The clone is built through the default constructor, so it receives a fresh port set
            ' and default formats before CopyShapeProperties runs on it.
            Dim newClone As BacnetSmartVueModule = New BacnetSmartVueModule()
            Me.CopyShapeProperties(newClone)
            Return newClone
        End Function

        Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
        End Sub

        ''' <summary>
        ''' Update the block according to the resource
        ''' </summary>
        ''' <param name="resource">Resource used to update the block</param>
        Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' When the resource is Nothing, nothing happens: the ports keep whatever visibility
            ' and program-only state they already had.
            If resource IsNot Nothing Then
                Dim state As BlockState = Nothing
                ' A BlockState snapshot is taken only on the first update after a platform change.
                ' Ordinary updates therefore apply their visibility changes without any restore
                ' step.
                If Me.m_Deserializing Then
                    state = New BlockState(Me)
                End If

                ' The casts require the resource to be a BacnetSmartVueModuleResource; any other
                ' ConfigurableResource makes CType throw. The four groups are independent of each
                ' other, so the order of these calls does not affect the result.
                UpdateSpaceTempPorts(CType(resource, BacnetSmartVueModuleResource))
                UpdateHumidityPorts(CType(resource, BacnetSmartVueModuleResource))
                UpdateCO2Ports(CType(resource, BacnetSmartVueModuleResource))
                UpdateMotionPorts(CType(resource, BacnetSmartVueModuleResource))

                If Me.m_Deserializing Then
                    'do not update apm on the other phases if this block was 
                    'deserialized othersize we might end up in an infinite loop
                    Me.m_Deserializing = False
                    ' Clearing the flag before restoring makes this a one-shot path. Only a new
                    ' platform change can trigger the snapshot-and-restore sequence again.
                    If state IsNot Nothing Then state.Restore(Me)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Update the space temp ports visibility given the resource used
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <remarks></remarks>
        Private Sub UpdateSpaceTempPorts(ByVal resource As BacnetSmartVueModuleResource)
            ' Alarm support is read from the resource's device platform, not from the project. The
            ' same check is repeated in each of the group routines.
            Dim spaceTempSupported As Boolean = resource.SupportsInputType(SmartVueInputType.SpaceTemp)
            Dim supportsAlarms = resource.DevicePlatform.SupportsRequirement("Alarms")

            ' Only the main temperature output depends on the measurement system. For example, a
            ' US project gets degrees Fahrenheit, while any other value, such as Metric, gets
            ' degrees Celsius.
            If resource.Project.MeasurementSystem = MeasurementSystem.US Then
                Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
            Else
                Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
            End If

            ' When space temperature is unsupported, the main output becomes program-only and is
            ' hidden. When it is supported, the output is shown and is not program-only.
            Me.SpaceTempOutput.SetProgramOnly(Not spaceTempSupported)
            Me.SpaceTempOutput.Visible = spaceTempSupported

            Me.SpaceTempOutOfServiceOutput.SetProgramOnly(Not spaceTempSupported)
            Me.SpaceTempFaultOutput.SetProgramOnly(Not spaceTempSupported)
            Me.SpaceTempReliabilityOutput.SetProgramOnly(Not spaceTempSupported)

            ' The alarm ports require both conditions. For example, if space temperature is
            ' supported but the platform lacks "Alarms", then Not True OrElse Not False evaluates
            ' to True, so the setpoint and in-alarm ports become program-only while the status
            ' outputs do not.
            Me.SpaceTempAlarmSetpoint.SetProgramOnly(Not spaceTempSupported OrElse Not supportsAlarms)
            Me.SpaceTempInAlarm.SetProgramOnly(Not spaceTempSupported OrElse Not supportsAlarms)
        End Sub

        ''' <summary>
        ''' Update the humidity ports visibility given the resource used
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <remarks></remarks>
        Private Sub UpdateHumidityPorts(ByVal resource As BacnetSmartVueModuleResource)
            Dim humiditySupported As Boolean = resource.SupportsInputType(SmartVueInputType.Humidity)
            Dim supportsAlarms = resource.DevicePlatform.SupportsRequirement("Alarms")

            ' This follows the same rule as the space-temperature routine, except that no unit
            ' format is chosen, because the humidity format is fixed in the constructor.
            Me.HumidityOutput.SetProgramOnly(Not humiditySupported)
            Me.HumidityOutput.Visible = humiditySupported

            Me.HumidityOutOfServiceOutput.SetProgramOnly(Not humiditySupported)
            Me.HumidityFaultOutput.SetProgramOnly(Not humiditySupported)
            Me.HumidityReliabilityOutput.SetProgramOnly(Not humiditySupported)

            Me.HumidityAlarmSetpoint.SetProgramOnly(Not humiditySupported OrElse Not supportsAlarms)
            Me.HumidityInAlarm.SetProgramOnly(Not humiditySupported OrElse Not supportsAlarms)
        End Sub

        ''' <summary>
        ''' Update the CO2 ports visibility given the resource used
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <remarks></remarks>
        Private Sub UpdateCO2Ports(ByVal resource As BacnetSmartVueModuleResource)
            Dim CO2Supported As Boolean = resource.SupportsInputType(SmartVueInputType.CO2)
            Dim supportsAlarms = resource.DevicePlatform.SupportsRequirement("Alarms")

            ' The elevation input is tied to CO2 support, not to any other group. A resource
            ' without CO2 makes it program-only even when the other sensors are present.
            Me.ElevationInput.SetProgramOnly(Not CO2Supported)

            Me.CO2Output.SetProgramOnly(Not CO2Supported)
            Me.CO2Output.Visible = CO2Supported

            Me.CO2OutOfServiceOutput.SetProgramOnly(Not CO2Supported)
            Me.CO2FaultOutput.SetProgramOnly(Not CO2Supported)
            Me.CO2ReliabilityOutput.SetProgramOnly(Not CO2Supported)

            Me.CO2AlarmSetpoint.SetProgramOnly(Not CO2Supported OrElse Not supportsAlarms)
            Me.CO2InAlarm.SetProgramOnly(Not CO2Supported OrElse Not supportsAlarms)
        End Sub

        ''' <summary>
        ''' Update the occupancy ports visibility given the resource used.
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <remarks></remarks>
        Private Sub UpdateMotionPorts(ByVal resource As BacnetSmartVueModuleResource)
            ' Occupancy support decides the state of the "Motion" ports, with the same main,
            ' status and alarm rules as the other groups.
            Dim occupancySupported As Boolean = resource.SupportsInputType(SmartVueInputType.Motion)
            Dim supportsAlarms = resource.DevicePlatform.SupportsRequirement("Alarms")

            Me.OccupancyOutput.SetProgramOnly(Not occupancySupported)
            Me.OccupancyOutput.Visible = occupancySupported

            Me.OccupancyOutOfServiceOutput.SetProgramOnly(Not occupancySupported)
            Me.OccupancyFaultOutput.SetProgramOnly(Not occupancySupported)
            Me.OccupancyReliabilityOutput.SetProgramOnly(Not occupancySupported)

            Me.OccupancyAlarmValue.SetProgramOnly(Not occupancySupported OrElse Not supportsAlarms)
            Me.OccupancyInAlarm.SetProgramOnly(Not occupancySupported OrElse Not supportsAlarms)
        End Sub

        Protected Overrides Sub OnShapeVersionChanged(oldVersion As String)
            MyBase.OnShapeVersionChanged(oldVersion)

            ' Only an upgrade from version "1" reapplies the CO2 and occupancy formats.
            ' Space-temperature and humidity formats are left untouched, and any other old version
            ' changes nothing here.
            If oldVersion = "1" Then
                Me.CO2Output.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PartsPerMillion))
                Me.CO2OutOfServiceOutput.Format = New BooleanFormat()
                Me.CO2FaultOutput.Format = New BooleanFormat()
                Me.CO2ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
                Me.CO2InAlarm.Format = New BooleanFormat()

                Me.OccupancyOutput.Format = New BooleanFormat()
                Me.OccupancyOutOfServiceOutput.Format = New BooleanFormat()
                Me.OccupancyFaultOutput.Format = New BooleanFormat()
                Me.OccupancyReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
                Me.OccupancyInAlarm.Format = New BooleanFormat()
            End If
        End Sub

        Private Property MeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' When the block has no project, Metric is reported as the measurement system.
                Return If(Project IsNot Nothing, Project.MeasurementSystem, MeasurementSystem.Metric)
            End Get
            Set(ByVal value As MeasurementSystem)
                ' Assigning a measurement system converts only the elevation input's unit
                ' settings. It does not change the other port formats and does not update the
                ' project.
                Me.ElevationInput.Configuration.UnitConversion.ChangeMeasurementSystem(value)
            End Set
        End Property

        ''' <summary>
        ''' Also NonSerialized, so it starts as False after construction or deserialization. It is
        ''' set only by OnDevicePlatformChanged and cleared only by UpdateContent.
        ''' </summary>
        <NonSerialized()>
        Private m_Deserializing As Boolean

        Protected Overrides Sub OnDevicePlatformChanged(ByVal e As System.EventArgs)
            ' The flag is raised before the base handler runs, so any UpdateContent call reached
            ' while the platform change is handled takes the snapshot-and-restore path.
            Me.m_Deserializing = True
            MyBase.OnDevicePlatformChanged(e)
        End Sub

#End Region ' Methods

    End Class

End Namespace
