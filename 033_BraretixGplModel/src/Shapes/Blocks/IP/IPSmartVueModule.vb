' Defines a collapsible diagram block bound through an "Index" property to an
' IPSmartVueModuleResource, with five analog input ports and twenty-one analog output ports
' grouped by space temperature, humidity, CO2 and motion, plus a standalone Number output.
' Construction builds the ports, hides the secondary ones and assigns display formats. When the
' bound resource changes, UpdateContent asks it which input types it supports and marks each
' group's ports program-only when that type is unsupported. The space temperature unit follows the
' project's measurement system, and the elevation input's conversion follows the MeasurementSystem
' setter. A platform change sets a flag that makes the next UpdateContent snapshot and restore the
' block state, and shapes of version "1" have their CO2 and motion formats reapplied.
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports System.ComponentModel
Imports System.Drawing

Namespace Shapes.Blocks.IP
    ''' <summary>
    ''' This block represent the SmartVue module
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirementAttribute("IP")> _
    <SinglePlatformRequirementAttribute("Template:SmartVueModule")> _
    <ContextualHelp(908)> _
    Public Class IPSmartVueModule
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable
        Implements ILimitedResource
        Implements IResourceDrivenContent
        Implements IMeasurementConvertible

#Region " Fields "
        ''' <summary>
        ''' Backs the ISelfResourceManageable flag. It is not serialized, and both constructors call
        ''' MyBase.New, so its initializer sets it to True on either construction path.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Set by OnDevicePlatformChanged and cleared by the next UpdateContent that receives a
        ''' resource. While it is set, that update captures a BlockState before the port changes and
        ''' restores it afterward. It is not serialized, so it starts as False.
        ''' </summary>
        <NonSerialized()> _
        Private m_Deserializing As Boolean
#End Region

#Region " Properties "

#Region " Base properties "

        ''' <summary>
        ''' Gets the name of the shape for refering to it into the program.
        ''' For example: %1_SpaceTemp
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' The resource name is used only when the shape sits in a document and the index
                ' property already holds a resource. Otherwise the generic display name registered
                ' for the resource type is returned.
                If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    ' The cast relies on the Index property having been created with ResourceType,
                    ' so its resource is an IPSmartVueModuleResource.
                    Return CType(Me.IndexProperty.Resource, IPSmartVueModuleResource).GetDefaultNameToDisplay()
                Else
                    Return Configuration.ResourceManager.GetResourceDisplayName(GetType(IPSmartVueModuleResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            ' Uses the shared smart sensor input image.
            Return Shape.GetBlockImage("SmartSensorInput")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property

        ''' <summary>
        ''' Looks up the property that CreateProperties adds under the key "Index". The two keys
        ''' must match, or the lookup and cast will not find the property.
        ''' </summary>
        Public Overloads ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return CType(Me.Properties.Item("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the value of the Index limited-resource property. The getter converts
        ''' the stored value with CType, so that value must be convertible to Integer.
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CType(Me.IndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' The resource type corresponding to this shape. It is used by the automatic
        ''' resource management process implemented in this mixin.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                ' Passed to the Index property in CreateProperties and assumed by the casts in
                ' ProgrammaticName and UpdateContent. An override must return a type those casts
                ' accept.
                Return GetType(IPSmartVueModuleResource)
            End Get
        End Property

        ''' <summary>
        ''' Private, so it is only reachable through the ISelfResourceManageable interface.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Always False. The ports are created once in CreatePorts and are only shown, hidden or
        ''' marked program-only afterward.
        ''' </summary>
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Each port accessor finds its port by the string name used in CreatePorts or
        ''' CreateInputPorts. The occupancy accessors map to ports named "Motion...", so a rename
        ''' has to change both sides.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property SpaceTempAlarmSetpoint() As InputPort
            Get
                Return Me.InputPorts("SpaceTempAlarmSetpoint")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HumidityAlarmSetpoint() As InputPort
            Get
                Return Me.InputPorts("HumidityAlarmSetpoint")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CO2AlarmSetpoint() As InputPort
            Get
                Return Me.InputPorts("CO2AlarmSetpoint")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OccupancyAlarmValue() As InputPort
            Get
                Return Me.InputPorts("MotionAlarmValue")
            End Get
        End Property

        ''' <summary>
        ''' The elevation input belongs to the CO2 group: UpdateCO2Ports makes it program-only when
        ''' CO2 is unsupported, and the MeasurementSystem setter converts its units.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property ElevationInput() As InputPort
            Get
                Return Me.InputPorts("Elevation")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SpaceTempOutput() As OutputPort
            Get
                Return Me.OutputPorts("SpaceTemp")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HumidityOutput() As OutputPort
            Get
                Return Me.OutputPorts("Humidity")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CO2Output() As OutputPort
            Get
                Return Me.OutputPorts("CO2")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OccupancyOutput() As OutputPort
            Get
                Return Me.OutputPorts("Motion")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SpaceTempOutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("SpaceTempOutOfService")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SpaceTempFaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("SpaceTempFault")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CO2OutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("CO2OutOfService")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CO2FaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("CO2Fault")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SpaceTempReliabilityOutput() As OutputPort
            Get
                Return Me.OutputPorts("SpaceTempReliability")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CO2ReliabilityOutput() As OutputPort
            Get
                Return Me.OutputPorts("CO2Reliability")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HumidityOutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("HumidityOutOfService")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HumidityFaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("HumidityFault")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HumidityReliabilityOutput() As OutputPort
            Get
                Return Me.OutputPorts("HumidityReliability")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OccupancyOutOfServiceOutput() As OutputPort
            Get
                Return Me.OutputPorts("MotionOutOfService")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OccupancyFaultOutput() As OutputPort
            Get
                Return Me.OutputPorts("MotionFault")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OccupancyReliabilityOutput() As OutputPort
            Get
                Return Me.OutputPorts("MotionReliability")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SpaceTempInAlarm() As OutputPort
            Get
                Return Me.OutputPorts("SpaceTempInAlarm")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CO2InAlarm() As OutputPort
            Get
                Return Me.OutputPorts("CO2InAlarm")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HumidityInAlarm() As OutputPort
            Get
                Return Me.OutputPorts("HumidityInAlarm")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OccupancyInAlarm() As OutputPort
            Get
                Return Me.OutputPorts("MotionInAlarm")
            End Get
        End Property

        ''' <summary>
        ''' Not tied to any sensor group, so no Update method touches it, and it stays hidden as set
        ''' in CreatePorts.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return Me.OutputPorts("Number")
            End Get
        End Property

        ''' <summary>
        ''' Current shape version. OnShapeVersionChanged upgrades shapes whose old version is "1".
        ''' </summary>
        <Browsable(False)> _
        Public Overrides ReadOnly Property Version() As String
            Get
                Return "2"
            End Get
        End Property

#End Region

#End Region

#Region " Methods "

#Region " Constructors "

        ''' <summary>
        ''' Public constructor with no parameter, will build the shape 
        ''' </summary>
        Public Sub New()
            ' Ports must exist before any format is assigned, because each accessor looks its port
            ' up by name.
            MyBase.New()
            Me.Width = 120
            Me.CreatePorts()

            ' Status outputs get Boolean formats, and reliability outputs get the shared BACnet
            ' reliability enumeration format. The SpaceTemp output itself receives its unit format
            ' later, in UpdateSpaceTempPorts, from the project's measurement system.
            Me.SpaceTempOutOfServiceOutput.Format = New BooleanFormat()
            Me.SpaceTempFaultOutput.Format = New BooleanFormat()
            Me.SpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.SpaceTempInAlarm.Format = New BooleanFormat

            ' Humidity is fixed to percent relative humidity and CO2 to parts per million,
            ' whatever the measurement system.
            Me.HumidityOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PercentRelativeHumidity))
            Me.HumidityOutOfServiceOutput.Format = New BooleanFormat()
            Me.HumidityFaultOutput.Format = New BooleanFormat()
            Me.HumidityReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.HumidityInAlarm.Format = New BooleanFormat

            Me.CO2Output.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PartsPerMillion))
            Me.CO2OutOfServiceOutput.Format = New BooleanFormat()
            Me.CO2FaultOutput.Format = New BooleanFormat()
            Me.CO2ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.CO2InAlarm.Format = New BooleanFormat

            Me.OccupancyOutput.Format = New BooleanFormat
            Me.OccupancyOutOfServiceOutput.Format = New BooleanFormat()
            Me.OccupancyFaultOutput.Format = New BooleanFormat()
            Me.OccupancyReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.OccupancyInAlarm.Format = New BooleanFormat
        End Sub

        ''' <summary>
        ''' Protected constructor used by the object serialization process
        ''' </summary>
        ''' <param name="info">The serialization information to be used to recreate this object ( source object )</param>
        ''' <param name="context">The serialization context</param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Only the ports are rebuilt on this path; the formats assigned in the parameterless
            ' constructor are not reassigned here.
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub

        ''' <summary>
        ''' Creates the properties for this instance
        ''' </summary>
        Protected Overrides Sub CreateProperties()

            ' The Index property is created with ResourceType, which ties it to
            ' IPSmartVueModuleResource. IndexProperty later finds it under the same "Index" key.
            Me.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
        End Sub

#End Region

        ''' <summary>
        ''' Called from both constructors. It creates the inputs first through the overridable
        ''' CreateInputPorts, then five outputs per sensor group plus Number, and finally hides
        ''' every output except the four main readings.
        ''' </summary>
        Private Sub CreatePorts()
            'Input ports
            Me.CreateInputPorts()

            'Output Ports    
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTemp", PortType.Analog, False))
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempOutOfService", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempFault", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempReliability", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "SpaceTempInAlarm", PortType.Analog))

            Me.OutputPorts.Add(New OutputPort(Me, "Humidity", PortType.Analog, False))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityOutOfService", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityFault", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityReliability", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "HumidityInAlarm", PortType.Analog))

            Me.OutputPorts.Add(New OutputPort(Me, "CO2", PortType.Analog, False))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2OutOfService", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2Fault", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2Reliability", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "CO2InAlarm", PortType.Analog))

            Me.OutputPorts.Add(New OutputPort(Me, "Motion", PortType.Analog, False))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionOutOfService", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionFault", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionReliability", PortType.Analog))
            Me.OutputPorts.Add(New OutputPort(Me, "MotionInAlarm", PortType.Analog))

            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Analog))

            'Dynamic       
            Me.SpaceTempInAlarm.Visible = False
            ' After construction only SpaceTemp, Humidity, CO2 and Motion remain visible. The
            ' Update methods then show each of these four only when its type is supported.
            Me.SpaceTempOutOfServiceOutput.Visible = False
            Me.SpaceTempFaultOutput.Visible = False
            Me.SpaceTempReliabilityOutput.Visible = False

            Me.HumidityInAlarm.Visible = False
            Me.HumidityOutOfServiceOutput.Visible = False
            Me.HumidityFaultOutput.Visible = False
            Me.HumidityReliabilityOutput.Visible = False

            Me.CO2InAlarm.Visible = False
            Me.CO2OutOfServiceOutput.Visible = False
            Me.CO2FaultOutput.Visible = False
            Me.CO2ReliabilityOutput.Visible = False

            Me.OccupancyInAlarm.Visible = False
            Me.OccupancyOutOfServiceOutput.Visible = False
            Me.OccupancyFaultOutput.Visible = False
            Me.OccupancyReliabilityOutput.Visible = False

            'non associated
            Me.NumberOutput.Visible = False
        End Sub

        ''' <summary>
        ''' Creates the input ports
        ''' </summary>
        Protected Overridable Sub CreateInputPorts()
            ' Runs from the constructors through CreatePorts, so an override executes before any
            ' subclass constructor body and cannot rely on fields set there.
            Me.InputPorts.Add(New InputPort(Me, "SpaceTempAlarmSetpoint", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "HumidityAlarmSetpoint", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "CO2AlarmSetpoint", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "Elevation", PortType.Analog))
            Me.InputPorts.Add(New InputPort(Me, "MotionAlarmValue", PortType.Analog))

            ' Elevation starts with a meters-to-meters conversion. The MeasurementSystem setter
            ' later calls ChangeMeasurementSystem on this same object.
            Me.ElevationInput.Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.Meters, EngineeringUnits.Meters, True, False)

            'Dynamic
            Me.SpaceTempAlarmSetpoint.Visible = False
            ' All five inputs start hidden.
            Me.HumidityAlarmSetpoint.Visible = False
            Me.CO2AlarmSetpoint.Visible = False
            Me.ElevationInput.Visible = False
            Me.OccupancyAlarmValue.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape
            ' Builds the copy through the parameterless constructor, so its ports and default
            ' formats are recreated, then copies the shape properties onto it.
            Dim shape As IPSmartVueModule = New IPSmartVueModule()
            Me.CopyShapeProperties(shape)
            Return shape
        End Function

        Public Sub DeattachFromResource(ByVal resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

        End Sub

        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' A Nothing resource leaves every port unchanged and keeps the deserializing flag set.
            If resource IsNot Nothing Then
                Dim originalState As BlockState = Nothing
                ' After a platform change, the state is captured before the port updates and
                ' restored after them. The flag is then cleared, so only this first update does
                ' the capture and restore.
                If Me.m_Deserializing Then
                    originalState = New BlockState(Me)
                End If

                ' Every group is updated from the same resource, and the casts require an
                ' IPSmartVueModuleResource. For example, a resource supporting only SpaceTemp and
                ' Humidity leaves all CO2 ports, the Elevation input and all Motion ports
                ' program-only, and hides the CO2 and Motion outputs.
                Me.UpdateSpaceTempPorts(CType(resource, IPSmartVueModuleResource))
                Me.UpdateHumidityPorts(CType(resource, IPSmartVueModuleResource))
                Me.UpdateCO2Ports(CType(resource, IPSmartVueModuleResource))
                Me.UpdateMotionPorts(CType(resource, IPSmartVueModuleResource))

                If Me.m_Deserializing Then
                    Me.m_Deserializing = False
                    If originalState IsNot Nothing Then
                        originalState.Restore(Me)
                    End If
                End If
            End If
        End Sub

        Private Sub UpdateSpaceTempPorts(ByVal resource As IPSmartVueModuleResource)
            ' alarmsSupported is fixed at True in each Update method, so the alarm ports follow
            ' only the group's support flag.
            Dim spaceTempSupported As Boolean = resource.SupportsInputType(SmartVueInputType.SpaceTemp)
            Dim alarmsSupported As Boolean = True

            ' Reads the project through ResourceUsageInfo. Metric gives degrees Celsius, and any
            ' other system, including Unknown, gives Fahrenheit. The format is reassigned on every
            ' update, so a project switched to Metric gets Celsius on the next update.
            If (CType(resource, ResourceUsageInfo).Project.MeasurementSystem = MeasurementSystem.Metric) Then
                Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesCelsius))
            Else
                Me.SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.DegreesFahrenheit))
            End If
            ' An unsupported group has its ports marked program-only and its main output hidden.
            ' The status outputs keep the hidden state set in CreatePorts either way.
            Me.SpaceTempOutput.SetProgramOnly(Not spaceTempSupported)
            Me.SpaceTempOutput.Visible = spaceTempSupported

            Me.SpaceTempOutOfServiceOutput.SetProgramOnly(Not spaceTempSupported)
            Me.SpaceTempFaultOutput.SetProgramOnly(Not spaceTempSupported)
            Me.SpaceTempReliabilityOutput.SetProgramOnly(Not spaceTempSupported)

            'Space temp Alarms
            Me.UpdateSpaceTempAlarmInputPorts(spaceTempSupported, alarmsSupported)
            ' The alarm setpoint input goes through an overridable hook. The in-alarm output
            ' becomes program-only when either the group or alarms are unsupported.
            Me.SpaceTempInAlarm.SetProgramOnly(Not spaceTempSupported OrElse Not alarmsSupported)
        End Sub

        ''' <summary>
        ''' Overridable hook for the space temperature alarm setpoint. The base version marks it
        ''' program-only when either flag is False.
        ''' </summary>
        Protected Overridable Sub UpdateSpaceTempAlarmInputPorts(ByVal spaceTempSupported As Boolean, ByVal alarmsSupported As Boolean)
            Me.SpaceTempAlarmSetpoint.SetProgramOnly(Not spaceTempSupported OrElse Not alarmsSupported)
        End Sub

        Private Sub UpdateHumidityPorts(ByVal resource As IPSmartVueModuleResource)
            Dim humiditySupported As Boolean = resource.SupportsInputType(SmartVueInputType.Humidity)
            Dim alarmsSupported As Boolean = True

            Me.HumidityOutput.SetProgramOnly(Not humiditySupported)
            Me.HumidityOutput.Visible = humiditySupported

            Me.HumidityOutOfServiceOutput.SetProgramOnly(Not humiditySupported)
            Me.HumidityFaultOutput.SetProgramOnly(Not humiditySupported)
            Me.HumidityReliabilityOutput.SetProgramOnly(Not humiditySupported)

            Me.UpdateHumidityAlarmInputPorts(humiditySupported, alarmsSupported)
            Me.HumidityInAlarm.SetProgramOnly(Not humiditySupported OrElse Not alarmsSupported)
        End Sub

        ''' <summary>
        ''' Same rule as the space temperature hook, applied to the humidity alarm setpoint.
        ''' </summary>
        Protected Overridable Sub UpdateHumidityAlarmInputPorts(ByVal humiditySupported As Boolean, ByVal alarmsSupported As Boolean)
            Me.HumidityAlarmSetpoint.SetProgramOnly(Not humiditySupported OrElse Not alarmsSupported)
        End Sub

        Private Sub UpdateCO2Ports(ByVal resource As IPSmartVueModuleResource)
            Dim co2Supported As Boolean = resource.SupportsInputType(SmartVueInputType.Co2)
            Dim alarmsSupported As Boolean = True

            ' Elevation follows CO2 support, not a separate input type.
            Me.ElevationInput.SetProgramOnly(Not co2Supported)
            Me.CO2Output.SetProgramOnly(Not co2Supported)
            Me.CO2Output.Visible = co2Supported

            Me.CO2OutOfServiceOutput.SetProgramOnly(Not co2Supported)
            Me.CO2FaultOutput.SetProgramOnly(Not co2Supported)
            Me.CO2ReliabilityOutput.SetProgramOnly(Not co2Supported)

            Me.UpdateCO2AlarmInputPorts(co2Supported, alarmsSupported)
            Me.CO2InAlarm.SetProgramOnly(Not co2Supported OrElse Not alarmsSupported)
        End Sub

        ''' <summary>
        ''' Same rule as the other alarm hooks, applied to the CO2 alarm setpoint.
        ''' </summary>
        Protected Overridable Sub UpdateCO2AlarmInputPorts(ByVal co2Supported As Boolean, ByVal alarmsSupported As Boolean)
            Me.CO2AlarmSetpoint.SetProgramOnly(Not co2Supported OrElse Not alarmsSupported)
        End Sub

        ''' <summary>
        ''' Unlike the other groups, the motion alarm input is set directly here, with no
        ''' overridable hook.
        ''' </summary>
        Private Sub UpdateMotionPorts(ByVal resource As IPSmartVueModuleResource)
            Dim motionSupported As Boolean = resource.SupportsInputType(SmartVueInputType.Motion)
            Dim alarmsSupported As Boolean = True

            Me.OccupancyOutput.SetProgramOnly(Not motionSupported)
            Me.OccupancyOutput.Visible = motionSupported

            Me.OccupancyOutOfServiceOutput.SetProgramOnly(Not motionSupported)
            Me.OccupancyFaultOutput.SetProgramOnly(Not motionSupported)
            Me.OccupancyReliabilityOutput.SetProgramOnly(Not motionSupported)

            Me.OccupancyAlarmValue.SetProgramOnly(Not motionSupported OrElse Not alarmsSupported)
            Me.OccupancyInAlarm.SetProgramOnly(Not motionSupported OrElse Not alarmsSupported)
        End Sub

        Protected Overrides Sub OnShapeVersionChanged(ByVal oldVersion As String)
            MyBase.OnShapeVersionChanged(oldVersion)

            ' Only shapes saved as version "1" are upgraded. They receive the same CO2 and motion
            ' formats the constructor assigns, while the space temperature and humidity formats
            ' are left as stored.
            If (oldVersion = "1") Then
                Me.CO2Output.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.PartsPerMillion))
                Me.CO2OutOfServiceOutput.Format = New BooleanFormat()
                Me.CO2FaultOutput.Format = New BooleanFormat()
                Me.CO2ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
                Me.CO2InAlarm.Format = New BooleanFormat
                Me.OccupancyOutput.Format = New BooleanFormat
                Me.OccupancyOutOfServiceOutput.Format = New BooleanFormat()
                Me.OccupancyFaultOutput.Format = New BooleanFormat()
                Me.OccupancyReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
                Me.OccupancyInAlarm.Format = New BooleanFormat
            End If
        End Sub

#Region " IMeasurementConvertible Implementation "


        ''' <summary>
        ''' The getter falls back to Unknown when the shape has no project. The setter changes only
        ''' the elevation input's unit conversion; the space temperature format is left to
        ''' UpdateSpaceTempPorts.
        ''' </summary>
        Private Property MeasurementSystem() As Network.Data.MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                If Me.Project IsNot Nothing Then
                    Return Me.Project.MeasurementSystem
                End If
                Return MeasurementSystem.Unknown
            End Get
            Set(ByVal value As MeasurementSystem)

                Me.ElevationInput.Configuration.UnitConversion.ChangeMeasurementSystem(value)

            End Set
        End Property

#End Region

        Protected Overrides Sub OnDevicePlatformChanged(ByVal e As System.EventArgs)
            'Mark as deserializing before checking the document type that could change (ex: from device template to Template:IP_Plateform shape)
            m_Deserializing = True

            ' The flag is set before the base call, so any UpdateContent reached from that call
            ' already sees it.
            MyBase.OnDevicePlatformChanged(e)


        End Sub
#End Region

    End Class

End Namespace
