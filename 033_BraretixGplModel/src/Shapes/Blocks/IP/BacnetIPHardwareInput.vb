' Defines two diagram blocks, each tied to a limited hardware resource through an "Index"
' property: a BACnet IP hardware input with many ports, and an LCD screen with a single
' Reliability output. Both constructors of each block call CreatePorts, because the base
' deserialization constructor restores properties but not ports. ProgrammaticName and
' ExtraInformation read the assigned resource and fall back to generic text when none is assigned.
' For the hardware input, UpdateContent receives the resource and switches individual ports
' between program-only and available, based on its signal interpretation, broadcast mode,
' trend-log and override settings, and object type. Clone builds a fresh block through the
' parameterless constructor and copies the shape properties onto it.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Interfaces
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks.IP
    ''' <summary>
    ''' Block for one hardware input resource. Because it implements IResourceDrivenContent, the
    ''' configured resource decides which of its ports a user can work with.
    ''' </summary>
    <Serializable(), ContextualHelp(963), SinglePlatformRequirement("IP.Bacnet"), SinglePlatformRequirement("Template:BacnetHardwareInput")>
    Public Class BacnetIPHardwareInput
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IBacnetIPObject

#Region "ProgrammaticName"
        ''' <summary>
        ''' Uses the resource type's generic display name while the block is outside a document or
        ''' has no resource assigned. Otherwise it uses the assigned resource's own default name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                If Document Is Nothing OrElse IndexProperty.Resource Is Nothing Then
                    Return ResourceManager.GetResourceDisplayName(GetType(BacnetIPHardwareInputResource))
                End If

                Return DirectCast(IndexProperty.Resource, BacnetIPHardwareInputResource).GetDefaultNameToDisplay
            End Get
        End Property
#End Region


#Region " Constructors"
        ''' <summary>
        ''' CreatePorts must run before the format assignments, because the port accessors look
        ''' ports up by name and would fail if the ports did not exist yet.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            CreatePorts()

            Width = 144

            ' Flag-like outputs get boolean formats, Reliability uses the shared enumeration
            ' format registered under its key, and ElapsedActiveTime is shown in seconds. Output
            ' and Number keep whatever format they already have.
            OverrideOutput.Format = New BooleanFormat
            OutOfServiceOutput.Format = New BooleanFormat
            FaultOutput.Format = New BooleanFormat
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            InAlarmOutput.Format = New BooleanFormat
            ElapsedActiveTimeOutput.Format = New EngineeringUnitsFormat(Network.Data.Units.UnitsManager.GetUnit(EngineeringUnits.Seconds))
        End Sub

        ''' <summary>
        ''' Used when a block is deserialized. Ports are rebuilt here after the base restores
        ''' properties. Width and port formats are not assigned in this constructor.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            CreatePorts()

            ' NOTE: Deserialization of properties is done in MyBase.New(...)
        End Sub
#End Region

#Region " Overrides"
#Region " Properties"
        ''' <summary>
        ''' The Index property is typed by ResourceType, which is overridable, so a derived block
        ''' can bind to another resource type. AutoAssign is turned off here, while IPLcdScreen
        ''' leaves it at its default.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()

            Properties.Add(New LimitedResourceProperty("Index", ResourceType))

            IndexProperty.AutoAssign = False
        End Sub
#End Region

#Region " Ports "
        ''' <summary>
        ''' The names given here are the keys used by every port accessor below, so a name must
        ''' change in both places together. Alarm inputs are added through an overridable hook
        ''' placed between ClrPulse and the broadcast trigger.
        ''' </summary>
        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "ClrPulse", PortType.InitOnly))

            CreateAlarmInputPorts()
            InputPorts.Add(New InputPort(Me, "TriggerBroadcast", PortType.InitOnly))
            InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.InitOnly))
            InputPorts.Add(New InputPort(Me, "ResetElapsedActiveTime", PortType.InitOnly))
            InputPorts.Add(New InputPort(Me, "ResetChangeOfStateCount", PortType.InitOnly))
            InputPorts.Add(New InputPort(Me, "AlarmInhibit", PortType.InitOnly))

            OutputPorts.Add(New OutputPort(Me, "Output", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "Override", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "InAlarm", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "ElapsedActiveTime", PortType.InitOnly))
            OutputPorts.Add(New OutputPort(Me, "ChangeOfStateCount", PortType.InitOnly))

            ' Hide some ports
            ClrPulseInput.Visible = False
            ' Every port starts hidden except Output. Several also start as program-only until
            ' UpdateContent adjusts them for the actual resource. ClrPulse and AlarmInhibit are
            ' hidden but not marked program-only.
            TriggerBroadcastInput.Visible = False
            TriggerBroadcastInput.SetProgramOnly(True)
            TriggerTrendLogInput.Visible = False
            TriggerTrendLogInput.SetProgramOnly(True)
            ResetElapsedActiveTimeInput.Visible = False
            ResetElapsedActiveTimeInput.SetProgramOnly(True)
            ResetChangeOfStateCountInput.Visible = False
            ResetChangeOfStateCountInput.SetProgramOnly(True)
            AlarmInhibitInput.Visible = False
            ' Output is the only port marked as primary.
            OutOutput.SetIsPrimary(True)
            NumberOutput.Visible = False
            OverrideOutput.Visible = False
            OutOfServiceOutput.Visible = False
            FaultOutput.Visible = False
            ReliabilityOutput.Visible = False
            InAlarmOutput.Visible = False
            ElapsedActiveTimeOutput.Visible = False
            ElapsedActiveTimeOutput.SetProgramOnly(True)
            ChangeOfStateCountOutput.Visible = False
            ChangeOfStateCountOutput.SetProgramOnly(True)
        End Sub

        ''' <summary>
        ''' Overridable together with UpdateAlarmInputPortsAvailability. A derived block that
        ''' replaces these ports must also override that method, because it uses the names
        ''' AlarmValue and AlarmSetpoint.
        ''' </summary>
        Protected Overridable Sub CreateAlarmInputPorts()
            InputPorts.Add(New InputPort(Me, "AlarmValue", PortType.InitOnly))
            InputPorts.Add(New InputPort(Me, "AlarmSetpoint", PortType.InitOnly))
            ' Hide some ports
            AlarmValueInput.Visible = False
            AlarmSetpointInput.Visible = False
            AlarmValueInput.SetProgramOnly(True)
            AlarmSetpointInput.SetProgramOnly(True)
        End Sub

#End Region

#Region " Image"
        ''' <summary>
        ''' Uses the shared "HardwareInput" block image.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("HardwareInput")
        End Function
#End Region

#Region " Clone "
        ''' <summary>
        ''' The new instance comes from the parameterless constructor, so its ports, formats and
        ''' width already exist before the shape properties are copied onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim result As New BacnetIPHardwareInput

            CopyShapeProperties(result)

            Return result
        End Function
#End Region
#End Region

#Region " Properties"

        ''' <summary>
        ''' Returns the property registered as "Index" in CreateProperties, which is the link
        ''' between the block and its resource.
        ''' </summary>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return Properties("Index")
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the resource number stored in the Index property. The getter converts
        ''' the stored value with CInt.
        ''' </summary>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetIPHardwareInputResource)
            End Get
        End Property
#End Region

#Region " Resource Management "
        ''' <summary>
        ''' NonSerialized, so the flag is not stored with the block and starts as True on each new
        ''' instance.
        ''' </summary>
        <[NonSerialized]>
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Private, so it can only be reached through the ISelfResourceManageable interface.
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Reports that this block does not use dynamic port creation. Its ports are the fixed set
        ''' built in CreatePorts.
        ''' </summary>
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Does nothing on detach, so the port flags set by the last UpdateContent call stay
        ''' unchanged.
        ''' </summary>
        Public Sub DeattachFromResource(resource As ConfigurableResource) _
            Implements IResourceDrivenContent.DeattachFromResource

        End Sub

        ''' <summary>
        ''' A resource of another type makes DirectCast throw an InvalidCastException. Nothing
        ''' passes through the cast and leads to an early return without changing any port.
        ''' </summary>
        Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            Dim res = DirectCast(resource, BacnetIPHardwareInputResource)
            If res Is Nothing Then
                Return
            End If

            ' The snapshot is taken before any port changes and restored after them, so whatever
            ' BlockState records is put back once the flags have been updated.
            Dim state As New BlockState(Me)

            UpdateAlarmInputPortsAvailability(res)

            ' Override is available only when the resource has UseOverride enabled.
            OverrideOutput.SetProgramOnly(Not res.UseOverride.Value)
            ' ClrPulse is available only for the Pulse signal interpretation. Any other
            ' interpretation makes it program-only.
            ClrPulseInput.SetProgramOnly(Not res.SignalInterpretation.Value = [BacnetIPInputSignalInterpretation].Pulse)
            ' The broadcast trigger is program-only when the interpretation is Linear or the
            ' broadcast mode is None. For example, a resource with Pulse and a non-None mode gets
            ' an available trigger.
            TriggerBroadcastInput.SetProgramOnly(
                res.SignalInterpretation.Value = [BacnetIPInputSignalInterpretation].Linear OrElse
                res.BroadcastMode.Value = BacnetIPNetworkValueBroadcastMode.None)
            TriggerTrendLogInput.SetProgramOnly(Not res.GenerateTrendLogProperty.Value)
            ' The two reset inputs and the elapsed-time and count outputs are available only for a
            ' BinaryInput object type. An AnalogInput, for example, makes all four program-only.
            ResetElapsedActiveTimeInput.SetProgramOnly(Not res.ObjectType = ObjectType.BinaryInput)
            ResetChangeOfStateCountInput.SetProgramOnly(Not res.ObjectType = ObjectType.BinaryInput)
            ElapsedActiveTimeOutput.SetProgramOnly(Not res.ObjectType = ObjectType.BinaryInput)
            ChangeOfStateCountOutput.SetProgramOnly(Not res.ObjectType = ObjectType.BinaryInput)

            state.Restore(Me)
        End Sub

        ''' <summary>
        ''' For BinaryInput, AlarmValue is available and AlarmSetpoint is program-only. For
        ''' AnalogInput it is the reverse. For any other object type, both are program-only.
        ''' </summary>
        Protected Overridable Sub UpdateAlarmInputPortsAvailability(res As BacnetIPHardwareInputResource)
            AlarmValueInput.SetProgramOnly(Not res.ObjectType = ObjectType.BinaryInput)
            AlarmSetpointInput.SetProgramOnly(res.ObjectType <> ObjectType.AnalogInput)
        End Sub


#End Region

#Region " Input Ports"

        ''' <summary>
        ''' Browsable(False) keeps the port accessors out of property grids. Each accessor looks up
        ''' its port by the name used in CreatePorts and casts it.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ClrPulseInput As InputPort
            Get
                Return DirectCast(InputPorts("ClrPulse"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmValueInput As InputPort
            Get
                Return DirectCast(InputPorts("AlarmValue"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmSetpointInput As InputPort
            Get
                Return DirectCast(InputPorts("AlarmSetpoint"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerBroadcastInput As InputPort
            Get
                Return DirectCast(InputPorts("TriggerBroadcast"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerTrendLogInput As InputPort
            Get
                Return DirectCast(InputPorts("TriggerTrendLog"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ResetElapsedActiveTimeInput As InputPort
            Get
                Return DirectCast(InputPorts("ResetElapsedActiveTime"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ResetChangeOfStateCountInput As InputPort
            Get
                Return DirectCast(InputPorts("ResetChangeOfStateCount"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmInhibitInput As InputPort
            Get
                Return DirectCast(InputPorts("AlarmInhibit"), InputPort)
            End Get
        End Property

#End Region

#Region " Output Ports"

        ''' <summary>
        ''' Note that the accessor name differs from the port name: this accessor returns the port
        ''' registered as "Output".
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Output"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Number"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OverrideOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Override"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutOfServiceOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("OutOfService"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FaultOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Fault"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Reliability"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property InAlarmOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("InAlarm"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ElapsedActiveTimeOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("ElapsedActiveTime"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ChangeOfStateCountOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("ChangeOfStateCount"), OutputPort)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Shows the description of the resource's signal-interpretation enum member. With no
        ''' resource assigned, it falls back to the base text. Unlike ProgrammaticName, this getter
        ''' does not check Document.
        ''' </summary>
        Public Overrides ReadOnly Property ExtraInformation As String
            Get
                Dim block = DirectCast(IndexProperty.Resource, BacnetIPHardwareInputResource)
                If block Is Nothing Then
                    Return MyBase.ExtraInformation
                End If

                Return EnumTools.GetEnumMemberDescription(
                    GetType([BacnetIPInputSignalInterpretation]),
                    block.SignalInterpretation.Value)
            End Get
        End Property
        ''' <summary>
        ''' Groups the block with input blocks.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Input
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Block for one LCD screen resource. It does not implement IResourceDrivenContent, so its
    ''' single Reliability port never changes with the resource.
    ''' </summary>
    <Serializable(),
     SinglePlatformRequirement("IP"),
     SinglePlatformRequirement("Template:Lcd"),
     ContextualHelp(1957)>
    Public Class IPLcdScreen
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource
#Region "ProgrammaticName"
        ''' <summary>
        ''' Same fallback as the hardware input: the generic resource-type name while outside a
        ''' document or unassigned, otherwise the assigned resource's default name.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                If Document Is Nothing OrElse IndexProperty.Resource Is Nothing Then
                    Return ResourceManager.GetResourceDisplayName(GetType(IPLcdScreenResource))
                End If

                Return DirectCast(IndexProperty.Resource, IPLcdScreenResource).GetDefaultNameToDisplay
            End Get
        End Property
#End Region


#Region " Constructors"
        ''' <summary>
        ''' The Reliability port must exist before its format is set, so CreatePorts runs first.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            CreatePorts()

            Width = 156
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
        End Sub

        ''' <summary>
        ''' Rebuilds the port after the base restores properties. Width and the Reliability format
        ''' are not set here.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            CreatePorts()

            ' NOTE: Deserialization of properties is done in MyBase.New(...)
        End Sub
#End Region

#Region " Overrides"
        ''' <summary>
        ''' Adds the Index link to an LCD screen resource. AutoAssign is left at its default.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()

            Properties.Add(New LimitedResourceProperty("Index", ResourceType))
        End Sub

        ''' <summary>
        ''' Reliability is the only port and stays visible.
        ''' </summary>
        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.InitOnly))
        End Sub

        ''' <summary>
        ''' Uses the shared "LcdScreen" block image.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("LcdScreen")
        End Function

        ''' <summary>
        ''' The new instance gets its port and format from the parameterless constructor before the
        ''' shape properties are copied onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim result As New IPLcdScreen

            CopyShapeProperties(result)

            Return result
        End Function

        ''' <summary>
        ''' Reports that the block does not need any connection.
        ''' </summary>
        Public Overrides ReadOnly Property RequiresAtLeastOneConnection As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property
#End Region

#Region " Resource Management "
        ''' <summary>
        ''' Not stored with the block, so it starts as True on each new instance.
        ''' </summary>
        <[NonSerialized]>
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Reachable only through the ISelfResourceManageable interface.
        ''' </summary>
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property
#End Region

#Region " Ports"

        <Browsable(False)>
        Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return DirectCast(OutputPorts("Reliability"), OutputPort)
            End Get
        End Property


#End Region

#Region "Properties"

        ''' <summary>
        ''' Casts the property registered as "Index" in CreateProperties.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return DirectCast(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the resource number stored in the Index property, converting it with
        ''' CInt.
        ''' </summary>
        <Browsable(False)>
        Public Overloads Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridable, so a derived block can bind Index to another resource type.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(IPLcdScreenResource)
            End Get
        End Property
#End Region

    End Class
End Namespace
