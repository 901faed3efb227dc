' Models a SmartSense module as a diagram block whose ports come in two bands. The first band is a
' fixed set built in CreatePorts for the space temperature, humidity, CO2, motion and lux level
' readings and their alarms and status. The second is a set of dynamic ports that a SmartSense
' platform extension builds from the attached resource. The counts taken at the end of CreatePorts
' mark where the static band ends, and every dynamic-port method relies on that boundary.
' Attaching goes through UpdateContent, which adjusts the static ports to the sensors the resource
' supports, rebuilds dynamic ports only when they differ, then restores a saved block state.
Imports System.ComponentModel
Imports System.Drawing

Imports Braretix.Gpl.Model.CustomEnumerations


Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Serialization
Imports Braretix.Gpl.Model.Shapes.Operations
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.IP.SmartSense

    ''' <summary>
    ''' Represents a SmartSense module device.
    ''' </summary>
    <Serializable,
    SinglePlatformRequirement("IP"),
    SinglePlatformRequirement("Template:SmartSenseModule"),
    ContextualHelpAttribute(2200)>
    Public Class SmartSenseModule
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource
        Implements IResourceDrivenContent
        Implements IMeasurementConvertible
        Implements CustomEnumerations.IEnumerationsUser

#Region "FIELDS"
        ''' <summary>
        ''' Indicates if resource management is enabled. When set to False, the object will not be affected by other objects' attach/detach operations.
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Number of ports defined at object creation by default. When the resource changes, those ports remain the same.
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Private m_StaticInputPortCount As Integer
        ''' <summary>
        ''' Output-side counterpart of m_StaticInputPortCount. Both are filled only at the end of
        ''' CreatePorts, and their sum is what UpdateContent compares against to tell whether any
        ''' dynamic ports are present.
        ''' </summary>
        <NonSerialized()>
        Private m_StaticOutputPortCount As Integer

        ''' <summary>
        ''' Collection of bindings of the dynamic ports to context objects like Values.
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()>
        Private m_DynamicPortBindings As New Dictionary(Of Port, SmartSenseModuleDynamicPortBindingInfo)

        ''' <summary>
        ''' State of the block saved when it is detached from its resource.
        ''' </summary>
        <NonSerialized()>
        Private m_BackupState As BlockState = Nothing
#End Region

#Region "PROPERTIES"

        ''' <summary>
        ''' Sum of the static input and output counts. With this class's own CreateInputPorts that
        ''' is 12 inputs plus 27 outputs, so 39. UpdateContent treats a total port count equal to
        ''' this as meaning no dynamic ports are attached.
        ''' </summary>
        <Browsable(False)>
        Private ReadOnly Property StaticPortsCount As Integer
            Get
                Return m_StaticInputPortCount + m_StaticOutputPortCount
            End Get
        End Property

        ''' <summary>
        ''' Returns the dictionary held in m_DynamicPortBindings itself, not a new one. Entries
        ''' added or removed through it change what IsValuePort, GetValueFromPort and the
        ''' dynamic-port comparison read. Its keys are the dynamic Port objects.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property DynamicPortBindings As Dictionary(Of Port, SmartSenseModuleDynamicPortBindingInfo)
            Get
                Return m_DynamicPortBindings
            End Get
        End Property

        ''' <summary>
        ''' When the block is in a document and its Index property has a resolved resource, the name
        ''' comes from that resource. Otherwise the generic display name registered for the
        ''' SmartSenseModuleResource type is returned. The DirectCast throws InvalidCastException if
        ''' the resolved resource is of another type.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return DirectCast(IndexProperty.Resource, SmartSenseModuleResource).GetModuleResourceNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(SmartSenseModuleResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("BleRoomDevice")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property

        ''' <summary>
        ''' Each port accessor looks its port up by name on every call. The string must therefore
        ''' match the one used in CreatePorts or CreateInputPorts exactly, and the DirectCast fixes
        ''' the port's direction type.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property EnabledInput As InputPort
            Get
                Return DirectCast(InputPorts("Enabled"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Number"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Reliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempAlarmSetpointInput As InputPort
            Get
                Return DirectCast(InputPorts("SpaceTempAlarmSetpoint"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempAlarmInhibitInput As InputPort
            Get
                Return DirectCast(InputPorts("SpaceTempAlarmInhibit"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityAlarmSetpointInput As InputPort
            Get
                Return DirectCast(InputPorts("HumidityAlarmSetpoint"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityAlarmInhibitInput As InputPort
            Get
                Return DirectCast(InputPorts("HumidityAlarmInhibit"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CO2AlarmSetpointInput As InputPort
            Get
                Return DirectCast(InputPorts("CO2AlarmSetpoint"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CO2AlarmInhibitInput As InputPort
            Get
                Return DirectCast(InputPorts("CO2AlarmInhibit"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MotionAlarmValueInput As InputPort
            Get
                Return DirectCast(InputPorts("MotionAlarmValue"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MotionAlarmInhibitInput As InputPort
            Get
                Return DirectCast(InputPorts("MotionAlarmInhibit"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ElevationInput As InputPort
            Get
                Return DirectCast(InputPorts("Elevation"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Each of the five measurement outputs (SpaceTemp, Humidity, CO2, Motion, LuxLevel) has
        ''' OutOfService, Fault, Reliability and InAlarm companions, and the accessors below follow
        ''' that grouping.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property SpaceTempOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("SpaceTemp"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Humidity"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CO2Output As OutputPort
            Get
                Return DirectCast(OutputPorts("CO2"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MotionOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Motion"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempOutOfServiceOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("SpaceTempOutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempFaultOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("SpaceTempFault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CO2OutOfServiceOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("CO2OutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CO2FaultOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("CO2Fault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("SpaceTempReliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CO2ReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("CO2Reliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityOutOfServiceOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("HumidityOutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityFaultOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("HumidityFault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("HumidityReliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MotionOutOfServiceOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("MotionOutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MotionFaultOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("MotionFault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MotionReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("MotionReliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpaceTempInAlarmOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("SpaceTempInAlarm"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property CO2InAlarmOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("CO2InAlarm"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property HumidityInAlarmOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("HumidityInAlarm"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property MotionInAlarmOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("MotionInAlarm"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' The lux level group mirrors the other sensors: an alarm setpoint and inhibit input, plus
        ''' a value output with its four status outputs, all resolved by name like the accessors
        ''' above.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property LuxLevelAlarmSetpointInput As InputPort
            Get
                Return DirectCast(InputPorts("LuxLevelAlarmSetpoint"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LuxLevelAlarmInhibitInput As InputPort
            Get
                Return DirectCast(InputPorts("LuxLevelAlarmInhibit"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LuxLevelOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("LuxLevel"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LuxLevelOutOfServiceOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("LuxLevelOutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LuxLevelFaultOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("LuxLevelFault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LuxLevelReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("LuxLevelReliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property LuxLevelInAlarmOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("LuxLevelInAlarm"), OutputPort)
            End Get
        End Property

#End Region

#Region "CONSTRUCTOR"

        ''' <summary>
        ''' Creates a new object instance.
        ''' </summary>
        Public Sub New()
            ' Field initializers, including the new binding dictionary, run right after this base
            ' call. So m_DynamicPortBindings exists before any port work starts.
            MyBase.New()
            Width = 144

            ' Ports must exist before the format assignments that follow, since each accessor
            ' resolves its port by name from the collections CreatePorts fills.
            CreatePorts()

            'Output ports formatting
            SpaceTempOutOfServiceOutput.Format = New BooleanFormat() 'OutOfService format is Boolean
            SpaceTempFaultOutput.Format = New BooleanFormat() 'Fault format is Boolean
            SpaceTempReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability") 'Setting the Reliability as the BACnet Reliability enumeration
            SpaceTempInAlarmOutput.Format = New BooleanFormat()
            ' Humidity, CO2 and lux level values get fixed engineering-unit formats here.
            ' SpaceTempOutput gets none in this constructor; its unit is assigned by
            ' ChangeMeasurementSystem when the measurement system is set.
            HumidityOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Humidity))
            HumidityOutOfServiceOutput.Format = New BooleanFormat()
            HumidityFaultOutput.Format = New BooleanFormat()
            HumidityReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            HumidityInAlarmOutput.Format = New BooleanFormat()
            CO2Output.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.CarbonDioxide))
            CO2OutOfServiceOutput.Format = New BooleanFormat()
            CO2FaultOutput.Format = New BooleanFormat()
            CO2ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            CO2InAlarmOutput.Format = New BooleanFormat()
            ' Motion is the only measurement output given a Boolean format rather than engineering
            ' units, so its value is shown like the on/off status outputs.
            MotionOutput.Format = New BooleanFormat()
            MotionOutOfServiceOutput.Format = New BooleanFormat()
            MotionFaultOutput.Format = New BooleanFormat()
            MotionReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            MotionInAlarmOutput.Format = New BooleanFormat()
            LuxLevelOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.IlluminanceInLux))
            LuxLevelReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            LuxLevelOutOfServiceOutput.Format = New BooleanFormat()
            LuxLevelFaultOutput.Format = New BooleanFormat()
            LuxLevelInAlarmOutput.Format = New BooleanFormat()


        End Sub

        ''' <summary>
        ''' Creates a new instance using deserialization.
        ''' </summary>
        ''' <param name="info">Serialization information.</param>
        ''' <param name="context">Streaming context information.</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The static port counts are NonSerialized, so CreatePorts runs again to rebuild the
            ' ports and recompute the counts. The per-port formats assigned in the parameterless
            ' constructor are not repeated on this path; only the block-level Reliability format
            ' set inside CreatePorts is applied.
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region

#Region "METHODS"

        Protected Overrides Sub CreateProperties()
            ' AutoAssign is set on the Index property. Its type comes from the overridable
            ' ResourceType, so a subclass returning another type changes what resource the
            ' property is bound to.
            Properties.Add(New LimitedResourceProperty("Index", ResourceType) With {.AutoAssign = True})
        End Sub

        Private Sub CreatePorts()

            ' Inputs are added before outputs. m_StaticInputPortCount, taken at the end, then
            ' counts whatever an override of CreateInputPorts adds.
            CreateInputPorts()

            'Output ports
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric)) 'Delegated to internal Value block
            OutputPorts.Add(New OutputPort(Me, "SpaceTemp", PortType.Numeric, False)) ' Must redefine because can be two types
            OutputPorts.Add(New OutputPort(Me, "SpaceTempOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SpaceTempFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SpaceTempReliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "SpaceTempInAlarm", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "Humidity", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "HumidityOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "HumidityFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "HumidityReliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "HumidityInAlarm", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "CO2", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "CO2OutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "CO2Fault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "CO2Reliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "CO2InAlarm", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "Motion", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "MotionOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "MotionFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "MotionReliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "MotionInAlarm", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "LuxLevel", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LuxLevelOutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LuxLevelFault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LuxLevelReliability", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LuxLevelInAlarm", PortType.Numeric))

            'The format of the reliability port must be the BACnet Reliability enumeration
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")

            ' The bookkeeping, status and alarm outputs all start hidden. Only the five
            ' measurement outputs are left alone here, and the Update*Ports methods later show or
            ' hide those five according to the resource.
            NumberOutput.Visible = False
            ReliabilityOutput.Visible = False
            SpaceTempInAlarmOutput.Visible = False
            SpaceTempOutOfServiceOutput.Visible = False
            SpaceTempFaultOutput.Visible = False
            SpaceTempReliabilityOutput.Visible = False

            HumidityInAlarmOutput.Visible = False
            HumidityOutOfServiceOutput.Visible = False
            HumidityFaultOutput.Visible = False
            HumidityReliabilityOutput.Visible = False

            CO2InAlarmOutput.Visible = False
            CO2OutOfServiceOutput.Visible = False
            CO2FaultOutput.Visible = False
            CO2ReliabilityOutput.Visible = False

            MotionInAlarmOutput.Visible = False
            MotionOutOfServiceOutput.Visible = False
            MotionFaultOutput.Visible = False
            MotionReliabilityOutput.Visible = False

            LuxLevelInAlarmOutput.Visible = False
            LuxLevelOutOfServiceOutput.Visible = False
            LuxLevelFaultOutput.Visible = False
            LuxLevelReliabilityOutput.Visible = False

            ' Every sensor-related output starts program-only. UpdateStaticPorts lifts that flag
            ' for the groups the attached resource supports, so a block that was never attached
            ' keeps all of them program-only.
            SpaceTempOutput.SetProgramOnly(True)
            SpaceTempFaultOutput.SetProgramOnly(True)
            SpaceTempReliabilityOutput.SetProgramOnly(True)
            SpaceTempOutOfServiceOutput.SetProgramOnly(True)
            SpaceTempInAlarmOutput.SetProgramOnly(True)

            HumidityOutput.SetProgramOnly(True)
            HumidityFaultOutput.SetProgramOnly(True)
            HumidityReliabilityOutput.SetProgramOnly(True)
            HumidityOutOfServiceOutput.SetProgramOnly(True)
            HumidityInAlarmOutput.SetProgramOnly(True)

            CO2Output.SetProgramOnly(True)
            CO2FaultOutput.SetProgramOnly(True)
            CO2ReliabilityOutput.SetProgramOnly(True)
            CO2OutOfServiceOutput.SetProgramOnly(True)
            CO2InAlarmOutput.SetProgramOnly(True)

            MotionOutput.SetProgramOnly(True)
            MotionFaultOutput.SetProgramOnly(True)
            MotionReliabilityOutput.SetProgramOnly(True)
            MotionOutOfServiceOutput.SetProgramOnly(True)
            MotionInAlarmOutput.SetProgramOnly(True)

            LuxLevelOutput.SetProgramOnly(True)
            LuxLevelFaultOutput.SetProgramOnly(True)
            LuxLevelReliabilityOutput.SetProgramOnly(True)
            LuxLevelOutOfServiceOutput.SetProgramOnly(True)
            LuxLevelInAlarmOutput.SetProgramOnly(True)

            ' The counts are taken last: after every static port is added and before any dynamic
            ' port can exist. Everything from GetDynamicInputPorts to RemoveDynamicPorts treats
            ' indexes at or beyond these counts as dynamic. With this class's ports they are 12
            ' and 27.
            m_StaticInputPortCount = InputPorts.Count
            m_StaticOutputPortCount = OutputPorts.Count

        End Sub

        ''' <summary>
        ''' Overridable so a subclass can supply a different set of inputs; the static input count
        ''' adopts whatever it adds. The trailing integer arguments run 1 to 12 in declaration
        ''' order. Dynamic inputs later get values from 101 upward through SetPriority.
        ''' </summary>
        Protected Overridable Sub CreateInputPorts()

            'Input ports
            InputPorts.Add(New InputPort(Me, "Enabled", PortType.Numeric, False, 1)) ' Bacnet Type should be overriden
            InputPorts.Add(New InputPort(Me, "SpaceTempAlarmSetpoint", PortType.Numeric, False, 2))
            InputPorts.Add(New InputPort(Me, "SpaceTempAlarmInhibit", PortType.Numeric, False, 3))
            InputPorts.Add(New InputPort(Me, "HumidityAlarmSetpoint", PortType.Numeric, False, 4))
            InputPorts.Add(New InputPort(Me, "HumidityAlarmInhibit", PortType.Numeric, False, 5))
            InputPorts.Add(New InputPort(Me, "CO2AlarmSetpoint", PortType.Numeric, False, 6))
            InputPorts.Add(New InputPort(Me, "CO2AlarmInhibit", PortType.Numeric, False, 7))
            InputPorts.Add(New InputPort(Me, "Elevation", PortType.Numeric, False, 8))
            InputPorts.Add(New InputPort(Me, "MotionAlarmValue", PortType.Numeric, False, 9))
            InputPorts.Add(New InputPort(Me, "MotionAlarmInhibit", PortType.Numeric, False, 10))
            InputPorts.Add(New InputPort(Me, "LuxLevelAlarmSetpoint", PortType.Numeric, False, 11))
            InputPorts.Add(New InputPort(Me, "LuxLevelAlarmInhibit", PortType.Numeric, False, 12))

            ' Enabled gets a default value of 1.0 and is hidden. Unlike the other inputs, it is
            ' not marked program-only below.
            EnabledInput.DefaultValue = New DefaultValueInfo(1.0)
            EnabledInput.Visible = False
            SpaceTempAlarmSetpointInput.Visible = False
            SpaceTempAlarmInhibitInput.Visible = False
            HumidityAlarmSetpointInput.Visible = False
            HumidityAlarmInhibitInput.Visible = False
            CO2AlarmSetpointInput.Visible = False
            CO2AlarmInhibitInput.Visible = False
            ElevationInput.Visible = False
            MotionAlarmValueInput.Visible = False
            MotionAlarmInhibitInput.Visible = False
            LuxLevelAlarmSetpointInput.Visible = False
            LuxLevelAlarmInhibitInput.Visible = False


            ' The alarm and elevation inputs start program-only. They are released per sensor by
            ' the Update*AlarmInputPorts helpers and, for Elevation, by UpdateCO2Ports.
            SpaceTempAlarmSetpointInput.SetProgramOnly(True)
            SpaceTempAlarmInhibitInput.SetProgramOnly(True)
            HumidityAlarmSetpointInput.SetProgramOnly(True)
            HumidityAlarmInhibitInput.SetProgramOnly(True)
            CO2AlarmSetpointInput.SetProgramOnly(True)
            CO2AlarmInhibitInput.SetProgramOnly(True)
            ElevationInput.SetProgramOnly(True)
            MotionAlarmValueInput.SetProgramOnly(True)
            MotionAlarmInhibitInput.SetProgramOnly(True)
            LuxLevelAlarmSetpointInput.SetProgramOnly(True)
            LuxLevelAlarmInhibitInput.SetProgramOnly(True)

        End Sub

        ''' <summary>
        ''' The copy is built with the parameterless constructor, so it gets fresh static ports and
        ''' formats and an empty binding dictionary. CopyShapeProperties then carries over the
        ''' shape's properties; this method itself adds no dynamic ports to the copy.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim clonedModule As New SmartSenseModule()
            CopyShapeProperties(clonedModule)
            Return clonedModule
        End Function

        Private Sub IResourceDrivenContent_DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' The snapshot includes Links and is taken before RemoveDynamicPorts. So connections
            ' on dynamic ports are captured while those ports still exist, and UpdateContent
            ' restores them if the block returns with only its static ports.
            m_BackupState = New BlockState(Me, BlockStateOptions.Properties Or BlockStateOptions.Links Or BlockStateOptions.DefaultValues Or BlockStateOptions.PortVisibility Or BlockStateOptions.PortProgramOnly)
            ' The Index property gives up its resource before the ports are trimmed. After this
            ' the block holds only its static ports and an empty binding dictionary.
            IndexProperty.ReleaseResource()
            RemoveDynamicPorts()
        End Sub

        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent

            ' A Nothing resource returns early and leaves any saved backup state in place for a
            ' later call.
            If resource Is Nothing Then
                Return
            End If

            Dim stateToRestore As BlockState

            ' The saved backup is used only when the block holds exactly its static ports, as
            ' right after DeattachFromResource. Example: 12 inputs and 27 outputs give 39, equal
            ' to StaticPortsCount, so the backup with its links is used. With two dynamic ports
            ' present the total is 41, and a fresh snapshot without links is taken instead.
            If m_BackupState IsNot Nothing AndAlso InputPorts.Count + OutputPorts.Count = StaticPortsCount Then
                stateToRestore = m_BackupState
            Else
                stateToRestore = New BlockState(Me, BlockStateOptions.Properties Or BlockStateOptions.DefaultValues Or BlockStateOptions.PortVisibility Or BlockStateOptions.PortProgramOnly)
            End If

            ' The backup is consumed once. A second UpdateContent without a detach in between
            ' always takes a fresh snapshot.
            m_BackupState = Nothing

            ' Static ports are adjusted before dynamic ones. Both casts throw InvalidCastException
            ' if the resource is not a SmartSenseModuleResource.
            UpdateStaticPorts(DirectCast(resource, SmartSenseModuleResource))
            UpdateDynamicPorts(DirectCast(resource, SmartSenseModuleResource))

            ' The snapshot chosen above, taken before either update, is applied only after both
            ' have run, so its recorded settings are reapplied onto the rebuilt port set.
            stateToRestore.Restore(Me)
        End Sub


        ''' <summary>
        ''' The block lists no enumerations of its own. It forwards the request to the resource
        ''' behind its Index property when that resource implements IEnumerationsUser, and returns
        ''' an empty list when there is no resource or it does not.
        ''' </summary>
        Private Function GetUsedEnumerations() As System.Collections.Generic.List(Of Enumeration) Implements CustomEnumerations.IEnumerationsUser.GetUsedEnumerations
            Dim enumerationsUsed As New List(Of Enumeration)
            Dim ressource = TryCast(Me.IndexProperty.Resource, IEnumerationsUser)

            'Get the enumeration used by the index property reference Resource
            If ressource IsNot Nothing Then
                enumerationsUsed.AddRange(ressource.GetUsedEnumerations())
            End If

            Return enumerationsUsed
        End Function

#Region "INTERFACE IMPLEMENTATION ILimitedResource"

        ''' <summary> Resource Index property. </summary>
        <Browsable(False)>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Looks up the property added in CreateProperties by its name, so the two strings
                ' must stay in step.
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary> Resource Index. </summary>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' CInt converts whatever the property holds, so a value that cannot become an
                ' Integer throws here on read.
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        ''' <summary> Get the resource Type. It must inherit from <see cref="LimitedResource" />. </summary>
        Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                ' CreateProperties passes this type to the Index property, so overriding it
                ' changes the resource type the block binds to.
                Return GetType(SmartSenseModuleResource)
            End Get
        End Property

#End Region

#Region "IMPLEMENT ISelfResourceManageable"

        ''' <summary> Indicates if resource management is enabled. When set to False, the object will not be affected by other objects' attach/detach operations. </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                ' The property is Private, so the flag is reached only through the
                ' ISelfResourceManageable interface; this class only stores it.
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                'This block overrides the 'static ports' of the module (ie, the two I/O ports) with some ports 
                'that must be accessed by subblocks, therefore those ports must be "closed" when the block is 
                'closed and "open" when the block is open.
                Return True
            End Get
        End Property
#End Region

#Region "IMPLEMENT IMeasurementConvertible"

        Private Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)

            ' Any value other than Imperial, including International, selects Celsius. Only
            ' SpaceTempOutput is switched; the other measurement outputs keep the units set in the
            ' constructor.
            If newSystem = MeasurementSystem.Imperial Then
                SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Fahrenheit))
            Else
                SpaceTempOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Celsius))
            End If
        End Sub

        'Demande au block de se rafraichir quand la mesure system change
        Private Property MeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' The getter reports the project's system, or International when the block has no
                ' project. It never reads back what the setter applied, since the setter only
                ' reformats the space temperature output.
                If Project IsNot Nothing Then
                    'Use Temperature default system to rendered the body
                    Return Project.MeasurementSystem
                Else
                    Return MeasurementSystem.International
                End If
            End Get
            Set(ByVal value As MeasurementSystem)
                ChangeMeasurementSystem(value)
            End Set
        End Property

#End Region

#Region "STATIC PORTS MANAGEMENT"

        ''' <summary>
        ''' The five groups touch disjoint ports and each reads only the resource, so the call order
        ''' here does not change the result.
        ''' </summary>
        Private Sub UpdateStaticPorts(ByVal resource As SmartSenseModuleResource)
            UpdateSpaceTempPorts(resource)
            UpdateHumidityPorts(resource)
            UpdateCO2Ports(resource)
            UpdateMotionPorts(resource)
            UpdateLuxLevelPorts(resource)
        End Sub

        Private Sub UpdateSpaceTempPorts(ByVal resource As SmartSenseModuleResource)

            ' SupportsInputType decides the whole group. An unsupported sensor hides its value
            ' output and marks its value, status and alarm ports program-only; a supported one
            ' shows the value output and clears those flags.
            Dim supportsSpaceTemp = resource.SupportsInputType(SmartSenseInputType.SpaceTemp)
            ' With alarms fixed to True, the alarm conditions below reduce to the support flag
            ' alone. For example, an unsupported SpaceTemp still makes its alarm inputs and
            ' InAlarm output program-only.
            Dim supportsSpaceTempAlarms = True 'For now, the alarms are always supported

            ' Also update the output ports visibility
            SpaceTempOutput.SetProgramOnly(Not supportsSpaceTemp)
            ' Only the main value output changes visibility. The OutOfService, Fault, Reliability
            ' and InAlarm outputs stay hidden from CreatePorts, and only their program-only flag
            ' follows support.
            SpaceTempOutput.Visible = supportsSpaceTemp
            SpaceTempOutOfServiceOutput.SetProgramOnly(Not supportsSpaceTemp)
            SpaceTempFaultOutput.SetProgramOnly(Not supportsSpaceTemp)
            SpaceTempReliabilityOutput.SetProgramOnly(Not supportsSpaceTemp)

            UpdateSpaceTempAlarmInputPorts(supportsSpaceTemp, supportsSpaceTempAlarms)
            SpaceTempInAlarmOutput.SetProgramOnly(Not supportsSpaceTemp OrElse Not supportsSpaceTempAlarms)
        End Sub
        ''' <summary>
        ''' Overridable so a subclass can handle these inputs differently. Each input is
        ''' program-only unless both the sensor and its alarms are supported.
        ''' </summary>
        Protected Overridable Sub UpdateSpaceTempAlarmInputPorts(ByVal spaceTempSupported As Boolean, ByVal alarmsSupported As Boolean)
            SpaceTempAlarmSetpointInput.SetProgramOnly(Not spaceTempSupported OrElse Not alarmsSupported)
            SpaceTempAlarmInhibitInput.SetProgramOnly(Not spaceTempSupported OrElse Not alarmsSupported)
        End Sub

        Private Sub UpdateHumidityPorts(ByVal resource As SmartSenseModuleResource)
            ' Same rules as UpdateSpaceTempPorts, applied to the humidity group.
            Dim supportsHumidity = resource.SupportsInputType(SmartSenseInputType.Humidity)
            Dim supportsHumidityAlarms = True 'For now, the alarms are always supported

            ' Also update the output ports visibility
            HumidityOutput.SetProgramOnly(Not supportsHumidity)
            HumidityOutput.Visible = supportsHumidity
            HumidityOutOfServiceOutput.SetProgramOnly(Not supportsHumidity)
            HumidityFaultOutput.SetProgramOnly(Not supportsHumidity)
            HumidityReliabilityOutput.SetProgramOnly(Not supportsHumidity)

            UpdateHumidityAlarmInputPorts(supportsHumidity, supportsHumidityAlarms)
            HumidityInAlarmOutput.SetProgramOnly(Not supportsHumidity OrElse Not supportsHumidityAlarms)

        End Sub
        Protected Overridable Sub UpdateHumidityAlarmInputPorts(ByVal humiditySupported As Boolean, ByVal alarmsSupported As Boolean)
            HumidityAlarmSetpointInput.SetProgramOnly(Not humiditySupported OrElse Not alarmsSupported)
            HumidityAlarmInhibitInput.SetProgramOnly(Not humiditySupported OrElse Not alarmsSupported)
        End Sub

        Private Sub UpdateCO2Ports(ByVal resource As SmartSenseModuleResource)
            ' CO2 support also drives the Elevation input, which GetInputResourceFromPort likewise
            ' maps to the CO2 input resource.
            Dim supportsCO2 = resource.SupportsInputType(SmartSenseInputType.CO2)
            Dim supportsCO2Alarms = True ' For now, the alarms are always supported

            ElevationInput.SetProgramOnly(Not supportsCO2)

            ' Also update the output ports visibility
            CO2Output.SetProgramOnly(Not supportsCO2)
            CO2Output.Visible = supportsCO2
            CO2OutOfServiceOutput.SetProgramOnly(Not supportsCO2)
            CO2FaultOutput.SetProgramOnly(Not supportsCO2)
            CO2ReliabilityOutput.SetProgramOnly(Not supportsCO2)

            UpdateCO2AlarmInputPorts(supportsCO2, supportsCO2Alarms)
            CO2InAlarmOutput.SetProgramOnly(Not supportsCO2 OrElse Not supportsCO2Alarms)

        End Sub
        Protected Overridable Sub UpdateCO2AlarmInputPorts(ByVal co2Supported As Boolean, ByVal alarmsSupported As Boolean)
            CO2AlarmSetpointInput.SetProgramOnly(Not co2Supported OrElse Not alarmsSupported)
            CO2AlarmInhibitInput.SetProgramOnly(Not co2Supported OrElse Not alarmsSupported)

        End Sub

        Private Sub UpdateMotionPorts(ByVal resource As SmartSenseModuleResource)

            ' Same rules as UpdateSpaceTempPorts, applied to the motion group, whose alarm input
            ' is MotionAlarmValue rather than a setpoint.
            Dim supportsMotion = resource.SupportsInputType(SmartSenseInputType.Motion)
            Dim supportsMotionAlarms = True 'For now, the alarms are always supported

            ' Also update the output ports visibility
            MotionOutput.SetProgramOnly(Not supportsMotion)
            MotionOutput.Visible = supportsMotion
            MotionOutOfServiceOutput.SetProgramOnly(Not supportsMotion)
            MotionFaultOutput.SetProgramOnly(Not supportsMotion)
            MotionReliabilityOutput.SetProgramOnly(Not supportsMotion)

            UpdateMotionAlarmInputPorts(supportsMotion, supportsMotionAlarms)
            MotionInAlarmOutput.SetProgramOnly(Not supportsMotion OrElse Not supportsMotionAlarms)

        End Sub
        ''' <summary>
        ''' Unlike the other four alarm helpers, this one is not Overridable, so a subclass cannot
        ''' replace how the motion alarm inputs are set.
        ''' </summary>
        Protected Sub UpdateMotionAlarmInputPorts(ByVal motionSupported As Boolean, ByVal alarmsSupported As Boolean)
            MotionAlarmValueInput.SetProgramOnly(Not motionSupported OrElse Not alarmsSupported)
            MotionAlarmInhibitInput.SetProgramOnly(Not motionSupported OrElse Not alarmsSupported)

        End Sub

        Private Sub UpdateLuxLevelPorts(ByVal resource As SmartSenseModuleResource)

            ' Same rules as UpdateSpaceTempPorts, applied to the lux level group.
            Dim supportsLuxLevel = resource.SupportsInputType(SmartSenseInputType.LuxLevel)
            Dim supportsLuxLevelAlarms = True 'For now, the alarms are always supported

            ' Also update the output ports visibility
            LuxLevelOutput.SetProgramOnly(Not supportsLuxLevel)
            LuxLevelOutput.Visible = supportsLuxLevel
            LuxLevelOutOfServiceOutput.SetProgramOnly(Not supportsLuxLevel)
            LuxLevelFaultOutput.SetProgramOnly(Not supportsLuxLevel)
            LuxLevelReliabilityOutput.SetProgramOnly(Not supportsLuxLevel)

            UpdateLuxLevelAlarmInputPorts(supportsLuxLevel, supportsLuxLevelAlarms)
            LuxLevelInAlarmOutput.SetProgramOnly(Not supportsLuxLevel OrElse Not supportsLuxLevelAlarms)

        End Sub
        Protected Overridable Sub UpdateLuxLevelAlarmInputPorts(ByVal luxLevelSupported As Boolean, ByVal alarmsSupported As Boolean)
            LuxLevelAlarmSetpointInput.SetProgramOnly(Not luxLevelSupported OrElse Not alarmsSupported)
            LuxLevelAlarmInhibitInput.SetProgramOnly(Not luxLevelSupported OrElse Not alarmsSupported)

        End Sub

#End Region

#Region "DYNAMIC PORTS MANAGEMENT"

        ''' <summary>
        ''' Updates dynamic ports using subblocks present on the associated resource.
        ''' </summary>
        ''' <param name="resource">Resource to use to create the ports.</param>
        ''' <remarks></remarks>
        Private Sub UpdateDynamicPorts(ByVal resource As SmartSenseModuleResource)
            ' The platform extension fills this empty creation info. If no extension is found, it
            ' stays empty, and ApplyDynamicPortChanges then removes any dynamic ports the block
            ' currently has.
            Dim portsCreationInfo = New SmartSenseModuleDymanicPortsCreationInfo()

            'Delegate container creation to platform that will contribute
            Dim platformExtension = System.Linq.Enumerable.FirstOrDefault(resource.Project.DevicePlatform.GetPlatformExtensions().OfType(Of SmartSensePlatformExtension)())
            ' The first SmartSensePlatformExtension of the resource's project platform is used,
            ' and the Project and DevicePlatform chain is dereferenced without null checks. The
            ' assertion fires only in debug builds; release builds reach the Nothing check below.
            System.Diagnostics.Debug.Assert(platformExtension IsNot Nothing, "Module should belong to a platform that contains a SmartSense platform extension.")

            If platformExtension IsNot Nothing Then
                platformExtension.CreateSmartSenseModuleDynamicBlockPorts(Me, resource, portsCreationInfo)
            End If

            ApplyDynamicPortChanges(portsCreationInfo)
        End Sub

        ''' <summary>
        ''' Builds the ports the resource gives this block and fails when two of its inputs, or two
        ''' of its outputs, share a name (a read/write value has an input and an output of one name).
        ''' </summary>
        Public Sub ValidateDuplicatePortNames(ByVal resource As SmartSenseModuleResource)
            ' Validation first rebuilds the dynamic ports from the resource, so calling it changes
            ' the block's port set as a side effect.
            UpdateDynamicPorts(resource)

            ' Names are grouped case-insensitively, inputs and outputs separately. Example: inputs
            ' named Setpoint and SETPOINT form one group of two and throw. An input Value and an
            ' output Value fall in different groups and pass.
            Dim duplicate = Me.InputPorts.Cast(Of IPort)().GroupBy(Function(p) p.Name, StringComparer.InvariantCultureIgnoreCase).Concat(Me.OutputPorts.Cast(Of IPort)().GroupBy(Function(p) p.Name, StringComparer.InvariantCultureIgnoreCase)).FirstOrDefault(Function(g) g.Count() > 1)
            If duplicate IsNot Nothing Then
                Throw New InvalidConfigurationException(String.Format("More than one port of {0} is named {1}.", resource.ObjectName.Value, duplicate.Key), Nothing, Braretix.Gpl.Model.Compilation.ErrorSeverity.Error)
            End If
        End Sub

        Private Sub ApplyDynamicPortChanges(ByVal portsCreationInfo As SmartSenseModuleDymanicPortsCreationInfo)

            ' Locking the bindings dictionary keeps two rebuilds from interleaving removal and
            ' re-creation. The query methods further down read the dictionary without taking this
            ' lock.
            SyncLock m_DynamicPortBindings

                'Update collections
                If HaveDynamicPortsChanged(portsCreationInfo) Then

                    ' Taken only when a change is detected, and before RemoveDynamicPorts, so the
                    ' old port objects and their bindings are still there for CreateDynamicPorts
                    ' to reuse by name. When nothing changed, the current dynamic ports stay
                    ' exactly as they are.
                    Dim backupState As New SmartSenseModuleDynamicPortsState(Me)

                    'Remove all existing dynamic ports
                    RemoveDynamicPorts()

                    'Create new ports based on collection.
                    CreateDynamicPorts(portsCreationInfo, backupState)

                End If

            End SyncLock
        End Sub

        Public Function GetDynamicInputPorts() As PortCollection
            Dim dynamicPorts = New PortCollection()
            ' Builds a new collection of the ports at index m_StaticInputPortCount and beyond.
            ' With 12 static inputs and 15 in total, that is the three at indexes 12 to 14.
            ' Removing from the result does not remove ports from the block.
            dynamicPorts.AddRange(InputPorts.Where(Function(p) InputPorts.IndexOf(p) >= m_StaticInputPortCount))
            Return dynamicPorts
        End Function

        Public Function GetDynamicOutputPorts() As PortCollection
            Dim dynamicPorts = New PortCollection()
            ' Same as GetDynamicInputPorts, bounded by m_StaticOutputPortCount.
            dynamicPorts.AddRange(OutputPorts.Where(Function(p) OutputPorts.IndexOf(p) >= m_StaticOutputPortCount))
            Return dynamicPorts
        End Function

        Private Function HaveDynamicPortsChanged(ByVal portsCreationInfo As SmartSenseModuleDymanicPortsCreationInfo) As Boolean
            ' Both sides skip the static band, so only dynamic ports are compared. Inputs are
            ' checked before outputs, and the first difference returns at once.
            If Not ArePortCollectionEqual(InputPorts.Skip(m_StaticInputPortCount), portsCreationInfo.InputPorts) Then
                Return True
            ElseIf Not ArePortCollectionEqual(OutputPorts.Skip(m_StaticOutputPortCount), portsCreationInfo.OutputPorts) Then
                Return True
            End If

            Return False
        End Function

        Private Function ArePortCollectionEqual(actualPorts As IEnumerable(Of IPort), ByVal creationPorts As SmartSenseModuleDymanicPortCreationInfoCollection) As Boolean
            ' A count mismatch ends the check at once. Otherwise ports are compared position by
            ' position, so the same ports in a new order count as changed.
            If actualPorts.Count <> creationPorts.Count Then
                Return False
            End If


            For i As Integer = 0 To creationPorts.Count - 1

                Dim actualPort = actualPorts(i)
                Dim creationPort = creationPorts(i).Port

                ' A current port with no entry in the bindings dictionary is compared as having a
                ' Nothing binding.
                Dim oldBinding As SmartSenseModuleDynamicPortBindingInfo = If(DynamicPortBindings.ContainsKey(DirectCast(actualPort, Port)), DynamicPortBindings(DirectCast(actualPort, Port)), Nothing)
                Dim newBinding = creationPorts(i).BindingInfo

                If Not ArePortEqual(actualPort, oldBinding, creationPort, newBinding) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Private Function ArePortEqual(ByVal actualPort As IPort, ByVal actualPortBindingInfo As SmartSenseModuleDynamicPortBindingInfo,
                                      ByVal creationPort As IPort, ByVal creationPortBindingInfo As SmartSenseModuleDynamicPortBindingInfo) As Boolean

            ' Names are compared ordinally and case-sensitively here, unlike the case-insensitive
            ' grouping in ValidateDuplicatePortNames. Bindings go through the shared
            ' AreBindingInfoEqual helper. Formats use Object.Equals, so two format objects match
            ' only when their type's Equals says so.
            If Not String.Equals(actualPort.Name, creationPort.Name) Then
                Return False
            End If

            If Not SmartSenseModuleDynamicPortBindingInfo.AreBindingInfoEqual(actualPortBindingInfo, creationPortBindingInfo) Then
                Return False
            End If

            If Not Object.Equals(actualPort.Format, creationPort.Format) Then
                Return False
            End If

            Return True
        End Function

        Private Sub RemoveDynamicPorts()
            ' RemoveRange starts at the first dynamic index and removes the rest. When only static
            ' ports remain, the count passed is zero and nothing is removed. Example: 15 inputs
            ' with 12 static removes 3, starting at index 12.
            If InputPorts.Count > 0 Then
                InputPorts.RemoveRange(m_StaticInputPortCount, InputPorts.Count - m_StaticInputPortCount)
            End If

            If OutputPorts.Count > 1 Then
                OutputPorts.RemoveRange(m_StaticOutputPortCount, OutputPorts.Count - m_StaticOutputPortCount)
            End If

            ' Clearing the bindings together with the ports keeps the dictionary free of keys for
            ' ports no longer on the block.
            DynamicPortBindings.Clear()

        End Sub

        Private Sub CreateDynamicPorts(ByVal portsCreationInfo As SmartSenseModuleDymanicPortsCreationInfo, ByVal dynamicPortsState As SmartSenseModuleDynamicPortsState)

            ' For each requested input, an old port of the same name from the snapshot is kept,
            ' with its old binding, only if ArePortEqual finds no change. Otherwise the newly
            ' created port and binding take its place. Keeping the old object leaves the same Port
            ' instance on the block across the rebuild.
            For Each creationInfo In portsCreationInfo.InputPorts

                ' The code treats Nothing from this name lookup as meaning no old port had that
                ' name, which sends it to the else branch.
                Dim dynamicPort As Port = DirectCast(dynamicPortsState.DynamicInputPorts(creationInfo.Port.Name), Port)
                Dim bindingInfo As SmartSenseModuleDynamicPortBindingInfo

                If dynamicPort IsNot Nothing Then
                    'The port already exists
                    bindingInfo = Nothing
                    ' TryGetValue leaves bindingInfo as Nothing when the old port had no binding,
                    ' and ArePortEqual then compares against Nothing.
                    dynamicPortsState.DynamicPortBindings.TryGetValue(dynamicPort, bindingInfo)

                    'Verify if state has changed
                    If Not ArePortEqual(dynamicPort, bindingInfo, creationInfo.Port, creationInfo.BindingInfo) Then

                        'The port has changed, use create info
                        dynamicPort = creationInfo.Port
                        bindingInfo = creationInfo.BindingInfo
                    End If
                Else
                    'The port does not exist yet

                    dynamicPort = creationInfo.Port
                    bindingInfo = creationInfo.BindingInfo

                End If

                ' Priority is computed before Add, from how many dynamic inputs are already
                ' present. Example: with 12 static inputs, the first dynamic input sees a count of
                ' 12 and gets 100 + 0 + 1 = 101, the second gets 102, and so on.
                DirectCast(dynamicPort, InputPort).SetPriority(100 + (InputPorts.Count - m_StaticInputPortCount) + 1)
                InputPorts.Add(dynamicPort)

                ' Dictionary.Add throws ArgumentException if the same port object is added twice,
                ' so each creation entry must yield a distinct port.
                DynamicPortBindings.Add(dynamicPort, bindingInfo)

            Next

            ' Outputs follow the same keep-or-replace rule as inputs but get no priority.
            For Each creationInfo In portsCreationInfo.OutputPorts

                Dim dynamicPort As Port = DirectCast(dynamicPortsState.DynamicOutputPorts(creationInfo.Port.Name), Port)
                Dim bindingInfo As SmartSenseModuleDynamicPortBindingInfo

                If dynamicPort IsNot Nothing Then
                    'The port already exists
                    bindingInfo = Nothing
                    dynamicPortsState.DynamicPortBindings.TryGetValue(dynamicPort, bindingInfo)

                    'Verify if state has changed
                    If Not ArePortEqual(dynamicPort, bindingInfo, creationInfo.Port, creationInfo.BindingInfo) Then

                        'The port has changed, use create info
                        dynamicPort = creationInfo.Port
                        bindingInfo = creationInfo.BindingInfo
                    End If
                Else
                    'The port does not exist yet

                    dynamicPort = creationInfo.Port
                    bindingInfo = creationInfo.BindingInfo

                End If

                OutputPorts.Add(dynamicPort)

                DynamicPortBindings.Add(dynamicPort, bindingInfo)

            Next


        End Sub

#End Region

#Region "METHOD FOR USERS MODULE"

        Public Overridable Function GetInputResourceFromPort(port As Port) As SmartSenseObjectResource

            ' DirectCast of a missing resource yields Nothing, which the check below turns into
            ' InvalidOperationException. A resource of another type throws InvalidCastException
            ' instead.
            Dim moduleResource As SmartSenseModuleResource = DirectCast(Me.IndexProperty.Resource, SmartSenseModuleResource)

            If moduleResource Is Nothing Then
                Throw New InvalidOperationException($"The block '{Me.Name}' is not associated with any resource.")
            End If

            ' Select Case True takes the first Case whose list has any True expression, and each
            ' test uses Is, a reference comparison against one group's static ports. Elevation
            ' belongs to the CO2 group. Enabled, Number, Reliability and every dynamic port fall
            ' to Case Else and yield Nothing.
            Select Case True
                Case port Is SpaceTempAlarmSetpointInput, port Is SpaceTempAlarmInhibitInput,
                     port Is SpaceTempOutput, port Is SpaceTempFaultOutput, port Is SpaceTempReliabilityOutput, port Is SpaceTempOutOfServiceOutput, port Is SpaceTempInAlarmOutput
                    Return moduleResource.GetInputResource(SmartSenseInputType.SpaceTemp, False)

                Case port Is HumidityAlarmSetpointInput, port Is HumidityAlarmInhibitInput,
                     port Is HumidityOutput, port Is HumidityFaultOutput, port Is HumidityReliabilityOutput, port Is HumidityOutOfServiceOutput, port Is HumidityInAlarmOutput
                    Return moduleResource.GetInputResource(SmartSenseInputType.Humidity, False)

                Case port Is ElevationInput, port Is CO2AlarmSetpointInput, port Is CO2AlarmInhibitInput,
                     port Is CO2Output, port Is CO2FaultOutput, port Is CO2ReliabilityOutput, port Is CO2OutOfServiceOutput, port Is CO2InAlarmOutput
                    Return moduleResource.GetInputResource(SmartSenseInputType.CO2, False)

                Case port Is MotionAlarmValueInput, port Is MotionAlarmInhibitInput,
                    port Is MotionOutput, port Is MotionFaultOutput, port Is MotionReliabilityOutput, port Is MotionOutOfServiceOutput, port Is MotionInAlarmOutput
                    Return moduleResource.GetInputResource(SmartSenseInputType.Motion, False)

                Case port Is LuxLevelAlarmSetpointInput, port Is LuxLevelAlarmInhibitInput,
                    port Is LuxLevelOutput, port Is LuxLevelFaultOutput, port Is LuxLevelReliabilityOutput, port Is LuxLevelOutOfServiceOutput, port Is LuxLevelInAlarmOutput
                    Return moduleResource.GetInputResource(SmartSenseInputType.LuxLevel, False)

                Case Else
                    Return Nothing
            End Select
        End Function

        Public Overridable Function IsAlarmInputPort(ByVal port As Port) As Boolean
            ' Contains checks the port against the five alarm inputs, each resolved by name on
            ' this call; motion contributes its MotionAlarmValue input. Overridable, unlike the
            ' other classifiers below.
            Return {SpaceTempAlarmSetpointInput, HumidityAlarmSetpointInput, CO2AlarmSetpointInput, MotionAlarmValueInput, LuxLevelAlarmSetpointInput}.Contains(port)
        End Function

        Public Function IsAlarmInhibitInputPort(ByVal port As Port) As Boolean
            Return {SpaceTempAlarmInhibitInput, HumidityAlarmInhibitInput, CO2AlarmInhibitInput, MotionAlarmInhibitInput, LuxLevelAlarmInhibitInput}.Contains(port)
        End Function

        Public Function IsOutputPort(ByVal port As Port) As Boolean
            ' Only the five measurement value outputs count; their status and alarm companions are
            ' classified by the methods that follow.
            Return {SpaceTempOutput, HumidityOutput, CO2Output, MotionOutput, LuxLevelOutput}.Contains(port)
        End Function

        Public Function IsFaultOutputPort(ByVal port As Port) As Boolean
            Return {SpaceTempFaultOutput, HumidityFaultOutput, CO2FaultOutput, MotionFaultOutput, LuxLevelFaultOutput}.Contains(port)
        End Function

        Public Function IsReliabilityOutputPort(ByVal port As Port) As Boolean
            Return {SpaceTempReliabilityOutput, HumidityReliabilityOutput, CO2ReliabilityOutput, MotionReliabilityOutput, LuxLevelReliabilityOutput}.Contains(port)
        End Function

        Public Function IsOutOfServiceOutputPort(ByVal port As Port) As Boolean
            Return {SpaceTempOutOfServiceOutput, HumidityOutOfServiceOutput, CO2OutOfServiceOutput, MotionOutOfServiceOutput, LuxLevelOutOfServiceOutput}.Contains(port)
        End Function

        Public Function IsInAlarmOutputPort(ByVal port As Port) As Boolean
            Return {SpaceTempInAlarmOutput, HumidityInAlarmOutput, CO2InAlarmOutput, MotionInAlarmOutput, LuxLevelInAlarmOutput}.Contains(port)
        End Function

        ''' <summary>
        ''' Only dynamic ports get bindings, so any static port returns False. A bound port returns
        ''' True when its binding is a value binding, whatever its port identifier.
        ''' </summary>
        Public Function IsValuePort(ByVal port As Port) As Boolean
            Dim portBindingInfo As SmartSenseModuleDynamicPortBindingInfo = Nothing
            If Not m_DynamicPortBindings.TryGetValue(port, portBindingInfo) Then
                Return False
            End If

            Return TypeOf portBindingInfo Is SmartSenseModuleDynamicValuePortBindingInfo
        End Function

        ''' <summary>
        ''' Narrows IsValuePort to one role: the binding must be a value binding and its PortId must
        ''' equal portId. IsValueInputPort, IsValueOutputPort and IsValueUpdateOutputPort call it
        ''' with Input, Output and Update.
        ''' </summary>
        Private Function IsValuePort(ByVal port As Port, ByVal portId As SmartSenseModuleValuePortIdentifier) As Boolean
            Dim portBindingInfo As SmartSenseModuleDynamicPortBindingInfo = Nothing
            If Not m_DynamicPortBindings.TryGetValue(port, portBindingInfo) Then
                Return False
            End If

            Dim smartSenseModuleDynamicValuePortBindingInfo = TryCast(portBindingInfo, SmartSenseModuleDynamicValuePortBindingInfo)
            If smartSenseModuleDynamicValuePortBindingInfo Is Nothing Then
                Return False
            End If
            Return smartSenseModuleDynamicValuePortBindingInfo.PortId = portId
        End Function
        Public Function GetValueFromPort(port As Port) As SmartSenseValue

            ' Returns Nothing, with no exception, when the port has no binding, as for every
            ' static port, or when its bound object is not a SmartSenseValue.
            Dim portBindingInfo As SmartSenseModuleDynamicPortBindingInfo = Nothing
            If Not m_DynamicPortBindings.TryGetValue(port, portBindingInfo) Then
                Return Nothing
            End If

            Return TryCast(portBindingInfo.BoundObject, SmartSenseValue)
        End Function
        Public Function IsValueInputPort(ByVal port As Port) As Boolean
            Return IsValuePort(port, SmartSenseModuleValuePortIdentifier.Input)
        End Function
        Public Function IsValueOutputPort(ByVal port As Port) As Boolean
            Return IsValuePort(port, SmartSenseModuleValuePortIdentifier.Output)
        End Function
        Public Function IsValueUpdateOutputPort(ByVal port As Port) As Boolean
            Return IsValuePort(port, SmartSenseModuleValuePortIdentifier.Update)
        End Function

#End Region

#End Region

    End Class

End Namespace
