' A diagram block for an internal VAV damper actuator on the IP platform. It builds a fixed set of
' named input and output ports and claims one slot of a limited resource through an "Index"
' property. Both constructors call CreatePorts, and every port accessor looks its port up by the
' name given there, so a port's name must stay the same in both places. Index reads and writes a
' LimitedResourceProperty that CreateProperties registers for the type returned by ResourceType.
' Clone builds a new instance with the parameterless constructor and then copies the shape's
' properties onto it.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Enums
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks.IP
    ''' <summary>
    ''' Damper actuator range control for VAV internal actuator.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirementAttribute("IP")>
    <SinglePlatformRequirementAttribute("Template:VavActuatorCommand")>
    <ContextualHelpAttribute(698)>
    Public Class BacnetIPVavInternalActuator
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource
        Implements IBacnetIPObject

        ''' <summary>
        ''' Not written when the shape is serialized. The initializer runs in both constructors, so
        ''' every instance starts with resource management enabled.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Internal Actuator"
            End Get
        End Property
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("DamperControl")
        End Function
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Vav
            End Get
        End Property

        ''' <summary>
        ''' Private, so this is reachable only through the ISelfResourceManageable interface, not as
        ''' a public member of the block.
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
        ''' Stores nothing of its own; reads and writes go straight to the value held by
        ''' IndexProperty.
        ''' </summary>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return IndexProperty.Value
            End Get
            Set(Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Looked up by the key "Index", which must match the name used in
                ' CreateProperties, or the property will not be found.
                Return Properties("Index")
            End Get
        End Property

        ''' <summary>
        ''' Overridable, and CreateProperties passes this type to the Index property. A subclass
        ''' that overrides it therefore draws its index from a different resource type.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetIPVavActuatorCommandResource)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DamperCmdInput As InputPort
            Get
                ' Input and output ports live in separate collections. This is why "DamperCmd" and
                ' "Priority" can name both an input and an output without clashing.
                Return CType(InputPorts("DamperCmd"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SpeedInput As InputPort
            Get
                Return CType(InputPorts("Speed"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DirectionInput As InputPort
            Get
                Return CType(InputPorts("Direction"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PriorityInput As InputPort
            Get
                Return CType(InputPorts("Priority"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property InitializeInput As InputPort
            Get
                Return CType(InputPorts("Initialize"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmInhibitCommandInput As InputPort
            Get
                Return CType(InputPorts("AlarmInhibitCommand"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AlarmInhibitPositionInput As InputPort
            Get
                Return CType(InputPorts("AlarmInhibitPosition"), InputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DamperFeedbackOutput As OutputPort
            Get
                Return CType(OutputPorts("DamperFeedback"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DamperCmdOutput As OutputPort
            Get
                Return CType(OutputPorts("DamperCmd"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OpeningOutput As OutputPort
            Get
                Return CType(OutputPorts("Opening"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ClosingOutput As OutputPort
            Get
                Return CType(OutputPorts("Closing"), OutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PriorityOutput As OutputPort
            Get
                Return CType(OutputPorts("Priority"), OutputPort)
            End Get
        End Property

        Public Sub New()
            ' Must run before the lines below, because the output accessors find their ports by
            ' name in the collections that CreatePorts fills.
            CreatePorts()

            Width = 156
            ' Feedback and command outputs are shown as percentages, while Opening and Closing are
            ' shown as booleans.
            DamperFeedbackOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
            DamperCmdOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
            OpeningOutput.Format = New BooleanFormat()
            ClosingOutput.Format = New BooleanFormat()
            ' The priority output uses the shared enumeration format registered under the key
            ' "Bacnet.Standard.Priority".
            PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")

        End Sub

        ''' <summary>
        ''' Only the ports are rebuilt on this path. The Width and output formats set by the
        ''' parameterless constructor are not reapplied here.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            CreatePorts()

        End Sub

        ''' <summary>
        ''' Create the ports for a damper control shape
        ''' </summary>
        Private Sub CreatePorts()
            ' inputs
            InputPorts.Add(New InputPort(Me, "Priority", PortType.Logic, False, 1))
            InputPorts.Add(New InputPort(Me, "DamperCmd", PortType.Logic, False, 2))
            InputPorts.Add(New InputPort(Me, "Speed", PortType.Logic, False, 3))
            InputPorts.Add(New InputPort(Me, "Direction", PortType.Logic, False, 4))
            InputPorts.Add(New InputPort(Me, "Initialize", PortType.Logic, False, 5))
            InputPorts.Add(New InputPort(Me, "AlarmInhibitCommand", PortType.Logic, False, 6))
            InputPorts.Add(New InputPort(Me, "AlarmInhibitPosition", PortType.Logic, False, 7))

            ' outputs
            OutputPorts.Add(New OutputPort(Me, "DamperCmd", PortType.Logic, False))
            OutputPorts.Add(New OutputPort(Me, "DamperFeedback", PortType.Logic, False))
            OutputPorts.Add(New OutputPort(Me, "Opening", PortType.Logic, False))
            OutputPorts.Add(New OutputPort(Me, "Closing", PortType.Logic, False))
            OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Logic, False))

            'Make the Damper feedback port the primary one
            DamperFeedbackOutput.SetIsPrimary(True)

            ' A priority of 16 is the lowest of BACnet's sixteen command priorities.
            ' DamperCmdInput is added to this default's ConditionalLinkedPorts.
            PriorityInput.DefaultValue = New DefaultValueInfo(16.0)
            PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(DamperCmdInput)

            ' These ports are hidden but still created. They stay reachable by name through the
            ' accessors above.
            SpeedInput.Visible = False
            InitializeInput.Visible = False
            PriorityInput.Visible = False
            PriorityOutput.Visible = False
            AlarmInhibitCommandInput.Visible = False
            AlarmInhibitPositionInput.Visible = False
        End Sub

        Protected Overrides Sub CreateProperties()
            ' Takes ResourceType at the moment of the call, so a subclass override decides which
            ' resource pool the index belongs to.
            Properties.Add(New LimitedResourceProperty("Index", ResourceType))
        End Sub

        ''' <summary>
        ''' A fresh instance already has its own ports, width and output formats from the
        ''' constructor. CopyShapeProperties then carries the remaining shape properties across from
        ''' this block.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim shape As New BacnetIPVavInternalActuator()
            CopyShapeProperties(shape)
            Return shape
        End Function

    End Class
End Namespace
