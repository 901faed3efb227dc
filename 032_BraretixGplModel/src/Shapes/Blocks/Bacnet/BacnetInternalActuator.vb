' Defines a VAV diagram block for the internal damper actuator. It takes five numeric inputs
' (Priority, DamperCmd, Speed, Direction, Initialize) and has five numeric outputs (DamperCmd,
' DamperFeedback, Opening, Closing, Priority), all looked up by name through typed properties. The
' block also implements ILimitedResource, so resource handling reads its "Index" property, which
' is bound to BacnetVavActuatorResource. CreatePorts runs in both constructors, while output
' formats and the width are set only by the parameterless constructor that Clone uses. Speed,
' Initialize and both Priority ports are created hidden.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Units


Namespace Shapes.Blocks.Bacnet
    <Serializable(), SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("Template:VavActuator"), ContextualHelp(698)> Public Class BacnetInternalActuator
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Internal Actuator"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("DamperControl")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        ''' <summary>
        ''' Not serialized, but the field initializer runs in both constructors, so every instance,
        ''' whether new or deserialized, begins with management enabled.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes go straight through IndexProperty, so the integer is stored in the
        ''' "Index" LimitedResourceProperty entry rather than in a field of its own, and it is
        ''' serialized and copied along with the other properties.
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CType(IndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' This is a name lookup in Properties, so it only works once CreateProperties has added
        ''' the "Index" entry. Renaming either string breaks the cast here.
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid. It names the same resource type that CreateProperties
        ''' passes to the Index property.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(BacnetVavActuatorResource)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DamperCmdInput() As InputPort
            Get
                Return CType(Me.InputPorts("DamperCmd"), InputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SpeedInput() As InputPort
            Get
                Return CType(Me.InputPorts("Speed"), InputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DirectionInput() As InputPort
            Get
                Return CType(Me.InputPorts("Direction"), InputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PriorityInput() As InputPort
            Get
                Return CType(Me.InputPorts("Priority"), InputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InitializeInput() As InputPort
            Get
                Return CType(Me.InputPorts("Initialize"), InputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DamperFeedbackOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("DamperFeedback"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DamperCmdOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("DamperCmd"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OpeningOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Opening"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ClosingOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Closing"), OutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property PriorityOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Priority"), OutputPort)
            End Get
        End Property
        ''' <summary>
        ''' The CreatePorts call must come first, because each format assignment below uses a typed
        ''' accessor that looks up a port by name. Both percent outputs share the engineering-unit
        ''' format, while Opening and Closing display as booleans.
        ''' </summary>
        Public Sub New()
            Me.CreatePorts()
            Me.Width = 168
            DamperFeedbackOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
            DamperCmdOutput.Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)

            OpeningOutput.Format = New BooleanFormat()
            ClosingOutput.Format = New BooleanFormat()

            ' The Priority output's format comes from the shared enumeration manager under the key
            ' "Bacnet.Standard.Priority" instead of being a fixed format.
            PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
        End Sub

        ''' <summary>
        ''' Only the ports are recreated here. The width and output formats from the other
        ''' constructor are not reassigned on this path.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub

        Private Sub CreatePorts()


            ' Inputs and outputs sit in separate collections, so the input and output named
            ' "DamperCmd" and the pair named "Priority" can share names without colliding. Each
            ' input receives a distinct trailing argument from 1 to 5, in the same order as the
            ' Add calls.
            Me.InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 1))
            Me.InputPorts.Add(New InputPort(Me, "DamperCmd", PortType.Numeric, False, 2))
            Me.InputPorts.Add(New InputPort(Me, "Speed", PortType.Numeric, False, 3))
            Me.InputPorts.Add(New InputPort(Me, "Direction", PortType.Numeric, False, 4))
            Me.InputPorts.Add(New InputPort(Me, "Initialize", PortType.Numeric, False, 5))

            Me.OutputPorts.Add(New OutputPort(Me, "DamperCmd", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "DamperFeedback", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Opening", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Closing", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric, False))

            ' This must follow the Add calls, since DamperFeedbackOutput looks up the port that
            ' was just added.
            DamperFeedbackOutput.SetIsPrimary(True)

            ' The Priority input is given the default 14.0, and the DamperCmd input is then
            ' registered in that default's ConditionalLinkedPorts list. DamperCmdInput only
            ' resolves because the "DamperCmd" input was added above.
            PriorityInput.DefaultValue = New DefaultValueInfo(14.0)

            PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(DamperCmdInput)
            ' These ports still exist and stay addressable by name; only their visibility is
            ' turned off, and the same applies to both Priority ports below.
            SpeedInput.Visible = False
            InitializeInput.Visible = False

            PriorityInput.Visible = False
            PriorityOutput.Visible = False
        End Sub

        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetVavActuatorResource)))
        End Sub

        ''' <summary>
        ''' The parameterless constructor supplies the width and output formats, then
        ''' CopyShapeProperties copies this block's shape properties, including Index, onto the new
        ''' instance.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim newBacnetActuator As New BacnetInternalActuator()
            Me.CopyShapeProperties(newBacnetActuator)
            Return newBacnetActuator
        End Function
    End Class
End Namespace
