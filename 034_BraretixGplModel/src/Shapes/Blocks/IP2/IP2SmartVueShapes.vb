Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Shapes.UI
Imports Braretix.Shared.Collections
Namespace Shapes.Blocks.IP2
    ''' <summary>
    ''' Represents a SmartVue module.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2"),
    SinglePlatformRequirement("Template:SmartVueModule")>
    Public Class IP2SmartVueModule
        Inherits IPSmartVueModule

        ''' <summary>
        ''' The module, condition and register all return this same resource type. The two selectors
        ''' do not override it.
        ''' </summary>
        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2SmartVueModuleResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets the SpaceTempAlarmHighLimit input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempAlarmHighLimit() As InputPort
            Get
                ' The key must match the name given in CreateInputPorts exactly. The same holds
                ' for every alarm port getter below, so a rename has to be made in both places.
                Return DirectCast(Me.InputPorts("SpaceTempAlarmHighLimit"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the SpaceTempAlarmLowLimit input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempAlarmLowLimit() As InputPort
            Get
                Return DirectCast(Me.InputPorts("SpaceTempAlarmLowLimit"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the SpaceTempAlarmDeadband input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempAlarmDeadband() As InputPort
            Get
                Return DirectCast(Me.InputPorts("SpaceTempAlarmDeadband"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the HumidityAlarmHighLimit input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityAlarmHighLimit() As InputPort
            Get
                Return DirectCast(Me.InputPorts("HumidityAlarmHighLimit"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the HumidityAlarmLowLimit input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityAlarmLowLimit() As InputPort
            Get
                Return DirectCast(Me.InputPorts("HumidityAlarmLowLimit"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the HumidityAlarmDeadband input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property HumidityAlarmDeadband() As InputPort
            Get
                Return DirectCast(Me.InputPorts("HumidityAlarmDeadband"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the CO2AlarmHighLimit input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2AlarmHighLimit() As InputPort
            Get
                Return DirectCast(Me.InputPorts("CO2AlarmHighLimit"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the CO2AlarmLowLimit input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2AlarmLowLimit() As InputPort
            Get
                Return DirectCast(Me.InputPorts("CO2AlarmLowLimit"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the CO2AlarmDeadband input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property CO2AlarmDeadband() As InputPort
            Get
                Return DirectCast(Me.InputPorts("CO2AlarmDeadband"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueModule"/> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueModule"/> class.
        ''' </summary>
        ''' <param name="info">The serialization info instance.</param>
        ''' <param name="context">The streaming context instance.</param>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            ' Forwards to the base only. This class declares no fields of its own to restore.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The base CreateInputPorts is not called, so the ports this method adds are only the
        ''' eleven below. Their names are the keys the alarm port getters look up.
        ''' </summary>
        Protected Overrides Sub CreateInputPorts()
            Me.InputPorts.Add(New InputPort(Me, "SpaceTempAlarmHighLimit", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "SpaceTempAlarmLowLimit", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "SpaceTempAlarmDeadband", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "HumidityAlarmHighLimit", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "HumidityAlarmLowLimit", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "HumidityAlarmDeadband", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "CO2AlarmHighLimit", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "CO2AlarmLowLimit", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "CO2AlarmDeadband", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "Elevation", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "MotionAlarmValue", PortType.Analog))

            ' This runs after every Add so that the ports touched from here on already exist.
            ' Source and target unit are both feet.
            Me.ElevationInput.Configuration.UnitConversion = New PortUnitConversionInfo(Network.Data.Units.EngineeringUnits.Feet, Network.Data.Units.EngineeringUnits.Feet, True, False)

            'hide the following alarms because they already exist in input ports
            SpaceTempAlarmHighLimit.Visible = False
            SpaceTempAlarmLowLimit.Visible = False
            SpaceTempAlarmDeadband.Visible = False
            HumidityAlarmHighLimit.Visible = False
            HumidityAlarmLowLimit.Visible = False
            HumidityAlarmDeadband.Visible = False
            CO2AlarmHighLimit.Visible = False
            CO2AlarmLowLimit.Visible = False
            CO2AlarmDeadband.Visible = False
            ' Elevation and the occupancy alarm value are hidden along with the alarm limits.
            ' Hidden ports still exist and still receive the program-only updates below.
            ElevationInput.Visible = False
            OccupancyAlarmValue.Visible = False

        End Sub

        ''' <summary>
        ''' Marks the three space temperature alarm ports program-only unless both space temperature
        ''' and alarms are supported. For example, spaceTempSupported True with alarmsSupported
        ''' False gives Not True OrElse Not False = True, so the ports become program-only. Only
        ''' True with True leaves them not program-only.
        ''' </summary>
        Protected Overrides Sub UpdateSpaceTempAlarmInputPorts(spaceTempSupported As Boolean, alarmsSupported As Boolean)
            'alarm filter
            SpaceTempAlarmHighLimit.SetProgramOnly((Not spaceTempSupported OrElse Not alarmsSupported))
            SpaceTempAlarmLowLimit.SetProgramOnly((Not spaceTempSupported OrElse Not alarmsSupported))
            SpaceTempAlarmDeadband.SetProgramOnly((Not spaceTempSupported OrElse Not alarmsSupported))
        End Sub

        ''' <summary>
        ''' Same rule as the space temperature ports: all three humidity alarm ports are
        ''' program-only unless humidity and alarms are both supported.
        ''' </summary>
        Protected Overrides Sub UpdateHumidityAlarmInputPorts(humiditySupported As Boolean, alarmsSupported As Boolean)
            'alarm filter
            HumidityAlarmHighLimit.SetProgramOnly((Not humiditySupported OrElse Not alarmsSupported))
            HumidityAlarmLowLimit.SetProgramOnly((Not humiditySupported OrElse Not alarmsSupported))
            HumidityAlarmDeadband.SetProgramOnly((Not humiditySupported OrElse Not alarmsSupported))
        End Sub

        ''' <summary>
        ''' Same rule again for CO2: if either flag is False, all three CO2 alarm ports become
        ''' program-only.
        ''' </summary>
        Protected Overrides Sub UpdateCO2AlarmInputPorts(co2Supported As Boolean, alarmsSupported As Boolean)
            'alarm filter
            CO2AlarmHighLimit.SetProgramOnly((Not co2Supported OrElse Not alarmsSupported))
            CO2AlarmLowLimit.SetProgramOnly((Not co2Supported OrElse Not alarmsSupported))
            CO2AlarmDeadband.SetProgramOnly((Not co2Supported OrElse Not alarmsSupported))
        End Sub

        ''' <summary>
        ''' Clones the current instance.
        ''' </summary>
        ''' <returns>The clone instance.</returns>
        Public Overrides Function Clone() As Shape
            ' Builds this exact type so the copy keeps its IP2 and SmartVue template platform
            ' requirements. The base then copies the shape properties.
            Dim result As New IP2SmartVueModule()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Represents a SmartVue module condition.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2"),
    SinglePlatformRequirement("Template:SmartVueModule")>
    Public Class IP2SmartVueCondition
        Inherits IPSmartVueCondition

        ''' <summary>
        ''' Shares the module's resource type instead of having one of its own.
        ''' </summary>
        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2SmartVueModuleResource)
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueCondition"/> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueCondition"/> class.
        ''' </summary>
        ''' <param name="info">The serialization info instance.</param>
        ''' <param name="context">The streaming context instance.</param>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            ' Forwards to the base only. This condition adds no fields to restore.
            MyBase.New(info, context)
        End Sub


        ''' <summary>
        ''' Clones the current instance.
        ''' </summary>
        ''' <returns>The clone instance.</returns>
        Public Overrides Function Clone() As Shape
            ' Constructs an IP2SmartVueCondition rather than the base type, so the clone stays
            ' tied to the IP2 platform.
            Dim result As New IP2SmartVueCondition()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Represents a SmartVue module condition selector.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2"),
    SinglePlatformRequirement("Template:SmartVueModule")>
    Public Class IP2SmartVueConditionSelector
        Inherits IPSmartVueConditionSelector

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueConditionSelector"/> class.
        ''' </summary>
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueConditionSelector"/> class.
        ''' </summary>
        ''' <param name="info">The serialization info instance.</param>
        ''' <param name="context">The streaming context instance.</param>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            ' Restores only base state. This selector adds no fields and no ResourceType override,
            ' so both come from IPSmartVueConditionSelector.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Clones the current instance.
        ''' </summary>
        ''' <returns>The clone instance.</returns>
        Public Overrides Function Clone() As Shape
            ' Creates the IP2 selector type so the copy keeps both platform requirements declared
            ' on this class.
            Dim result As New IP2SmartVueConditionSelector()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Represents a SmartVue module register.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2"),
    SinglePlatformRequirement("Template:SmartVueModule")>
    Public Class IP2SmartVueRegister
        Inherits IPSmartVueRegister

        ''' <summary>
        ''' Registers use the module's resource type, as conditions do.
        ''' </summary>
        Public Overrides ReadOnly Property ResourceType As Type
            Get
                Return GetType(IP2SmartVueModuleResource)
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueRegister"/> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueRegister"/> class.
        ''' </summary>
        ''' <param name="info">The serialization info instance.</param>
        ''' <param name="context">The streaming context instance.</param>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Clones the current instance.
        ''' </summary>
        ''' <returns>The clone instance.</returns>
        Public Overrides Function Clone() As Shape
            ' Creates the IP2 register type first so the copied properties land on an instance
            ' with the IP2 resource type.
            Dim result As New IP2SmartVueRegister()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Represents a SmartVue module register selector.
    ''' </summary>
    <Serializable, Platforms.PlatformInheritedSurrogate(),
    SinglePlatformRequirement("IP2"),
    SinglePlatformRequirement("Template:SmartVueModule")>
    Public Class IP2SmartVueRegisterSelector
        Inherits IPSmartVueRegisterSelector

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueRegisterSelector"/> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartVueRegisterSelector"/> class.
        ''' </summary>
        ''' <param name="info">The serialization info instance.</param>
        ''' <param name="context">The streaming context instance.</param>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            ' Restores only base state. Like the condition selector, this class keeps the
            ' inherited resource type.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Clones the current instance.
        ''' </summary>
        ''' <returns>The clone instance.</returns>
        Public Overrides Function Clone() As Shape
            ' Creates the IP2 register selector so the clone keeps the IP2 and SmartVue template
            ' requirements.
            Dim result As New IP2SmartVueRegisterSelector()
            MyBase.CopyShapeProperties(result)
            Return result
        End Function
    End Class


End Namespace
