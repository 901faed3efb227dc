' Builds a composite block whose inner diagram turns a demand signal and two flow limits into a
' flow setpoint, and exposes flow and pressure readings. Two limited resource properties,
' FlowIndex and PressureIndex, are created first. CreateBlocks then creates the inner blocks,
' links their Index properties to those two, exports seven ports, wires them and adds every inner
' block to Shapes. Both constructors run CreateBlocks, so the inner diagram is rebuilt in code on
' creation and on deserialization. Clone relies on this by starting from a new instance.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info.Help

Namespace Shapes.Blocks

    <System.Serializable()> <SinglePlatformRequirement("Lon")> <SinglePlatformRequirement("VAV")> <ContextualHelp(697)> Public Class FlowSensor
        Inherits CompositeBlock

        Implements ISelfResourceManageable

#Region " Private members "

        ''' <summary>
        ''' Not saved with the block, so it starts True on every constructed instance.
        ''' </summary>
        <NonSerialized()> Dim m_ResourceManagementEnabled As Boolean = True ' Auto manage properties by default

#End Region

#Region " Public members "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Flow Sensor"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image

            Return GetBlockImage("PressureSensor")

        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

#Region " Flow Properties "

        ''' <summary>
        ''' Private, so callers switch it through an ISelfResourceManageable reference, the same way
        ''' CreateBlocks switches it off on the inner blocks.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Stored in FlowIndexProperty, which CreateBlocks links to the inner FlowSensorInternal's
        ''' IndexProperty.
        ''' </summary>
        <Browsable(False)> <DCDescription("FlowSensor_FlowIndex_DescriptionAttribute")> <DCCategory("General_CategoryAttribute_Design")> <DefaultValue(0)> Public Property FlowIndex() As Integer
            Get
                Return CType(FlowIndexProperty.Value, Integer)
            End Get
            Set(ByVal value As Integer)
                FlowIndexProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property FlowIndexProperty() As LimitedResourceProperty
            Get
                Return DirectCast(Properties("FlowIndex"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FlowResourceType As System.Type
            Get
                ' Must name the same type that CreateProperties gives FlowIndex; the two are
                ' written separately and nothing here checks that they match.
                Return GetType(Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipVavFlowSensorResource)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FlowIsVisible As Boolean
            Get
                ' Reads the visibility of the exported Flow output, so it reflects any change made
                ' to that port after CreateBlocks created it.
                Return OutputPorts("Flow").Visible
            End Get
        End Property

#End Region

#Region " Pressure Properties "

        ''' <summary>
        ''' Stored in PressureIndexProperty, which CreateBlocks links to the Index of both inner
        ''' PressureSensor blocks.
        ''' </summary>
        <Browsable(False)> <DCDescription("FlowSensor_PressureIndex_DescriptionAttribute")> <DCCategory("General_CategoryAttribute_Design")> <DefaultValue(0)> Public Property PressureIndex() As Integer
            Get
                Return CType(PressureIndexProperty.Value, Integer)
            End Get
            Set(ByVal value As Integer)
                PressureIndexProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property PressureIndexProperty() As LimitedResourceProperty
            Get
                Return DirectCast(Properties("PressureIndex"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PressureResourceType As System.Type
            Get
                ' Same type as the PressureIndex entry in CreateProperties and as
                ' PressureSensor.ResourceType; keep all three in step.
                Return GetType(Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipVavPressureModuleResource)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PressureIsVisible As Boolean
            Get
                Return OutputPorts("Pressure").Visible
            End Get
        End Property

#End Region

#Region " Ports "

        <Browsable(False)>
        Public ReadOnly Property PressureOutput() As IOutputPort
            Get
                Return DirectCast(OutputPorts("Pressure"), IOutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FlowOutput() As IOutputPort
            Get
                Return DirectCast(OutputPorts("Flow"), IOutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FlowSetpointOutput() As IOutputPort
            Get
                ' FlowSetpoint is driven by the inner Linear block's Output, not by a sensor.
                Return DirectCast(OutputPorts("FlowSetpoint"), IOutputPort)
            End Get
        End Property

#End Region

#End Region

#Region " Constructor "

        Public Sub New()

            ' CreateBlocks reads FlowIndexProperty and PressureIndexProperty, so both entries must
            ' already be in Properties when the constructor body runs.
            CreateBlocks()

            Me.Width = 120

        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            ' Inner blocks, exported ports and links are rebuilt after the base constructor
            ' restores the shape's state.
            CreateBlocks()

        End Sub

#End Region

#Region " Private methods "

        Protected Overrides Sub CreateProperties()

            ' These two types must match FlowResourceType and PressureResourceType.
            Properties.Add(New LimitedResourceProperty("FlowIndex", GetType(Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipVavFlowSensorResource)))
            Properties.Add(New LimitedResourceProperty("PressureIndex", GetType(Braretix.Gpl.Model.Configuration.NeuronChip.NeuronChipVavPressureModuleResource)))

            ' The accessors look the entries up by name, so these flags can only be set after both
            ' Add calls.
            FlowIndexProperty.AllowCustomBlockCopy = True
            PressureIndexProperty.AllowCustomBlockCopy = True

        End Sub

        Public Sub CreateBlocks()

            'Puis les intchips correspondantes
            Dim flowInternal As FlowSensorInternal = New FlowSensorInternal()
            ' Both PressureSensor blocks follow PressureIndex. One takes the exported ZeroCalib
            ' input; the other feeds the exported Pressure output.
            Dim zeroCalibSensor As PressureSensor = New PressureSensor()
            Dim pressureOffsetSensor As PressureSensor = New PressureSensor()

            ' Each inner block gets its own resource management turned off, and its IndexProperty
            ' linked to the composite's matching property. This ties the inner indexes to
            ' FlowIndex and PressureIndex.
            DirectCast(flowInternal, ISelfResourceManageable).ResourceManagementEnabled = False
            FlowIndexProperty.AddLinkedProperty(flowInternal.IndexProperty)
            DirectCast(zeroCalibSensor, ISelfResourceManageable).ResourceManagementEnabled = False
            PressureIndexProperty.AddLinkedProperty(zeroCalibSensor.IndexProperty)
            DirectCast(pressureOffsetSensor, ISelfResourceManageable).ResourceManagementEnabled = False
            PressureIndexProperty.AddLinkedProperty(pressureOffsetSensor.IndexProperty)

            Dim linearBlock As Blocks.Linear = New Blocks.Linear()

            ' The constants constX1 and constLowLimit keep the constructor default of 0; constX2
            ' and constHighLimit are set to 100 further down.
            Dim constX1 As InternalConstantNumeric = New InternalConstantNumeric()
            Dim constX2 As InternalConstantNumeric = New InternalConstantNumeric()
            Dim limitBlock As Limit = New Limit()
            Dim constLowLimit As InternalConstantNumeric = New InternalConstantNumeric()
            Dim constHighLimit As InternalConstantNumeric = New InternalConstantNumeric()

            ' Export a bunch of property of interest
            CreateExportedInput("MinFlow", PortType.Numeric, New Point(156, 480))
            ' The Points place the exported ports on the inner diagram. These names are the keys
            ' used by the links below and by this class's port accessors.
            CreateExportedInput("MaxFlow", PortType.Numeric, New Point(156, 504))
            CreateExportedInput("Demand", PortType.Numeric, New Point(156, 396))
            CreateExportedInput("ZeroCalib", PortType.Numeric, New Point(156, 192))
            CreateExportedOutput("Pressure", PortType.Numeric, New Point(804, 192))
            CreateExportedOutput("Flow", PortType.Numeric, New Point(804, 252))
            CreateExportedOutput("FlowSetpoint", PortType.Numeric, New Point(816, 456))

            ' Each link goes from a source port to a destination port. Demand feeds Limit.Input,
            ' whose Low is wired to 0 and High to 100. Limit.Output feeds Linear.Input. Linear
            ' gets X1 = 0, X2 = 100, Y1 = MinFlow and Y2 = MaxFlow, and its Output drives
            ' FlowSetpoint.
            Block.CreateLink(flowInternal.OutputPorts("Flow"), OutputPorts("Flow"))
            Block.CreateLink(linearBlock.OutputPorts("Output"), OutputPorts("FlowSetpoint"))
            Block.CreateLink(constX1.OutputPorts("Output"), linearBlock.InputPorts("X1"))
            Block.CreateLink(constX2.OutputPorts("Output"), linearBlock.InputPorts("X2"))
            Block.CreateLink(limitBlock.OutputPorts("Output"), linearBlock.InputPorts("Input"))
            Block.CreateLink(constLowLimit.OutputPorts("Output"), limitBlock.InputPorts("Low"))
            Block.CreateLink(constHighLimit.OutputPorts("Output"), limitBlock.InputPorts("High"))
            Block.CreateLink(InputPorts("MinFlow"), linearBlock.InputPorts("Y1"))
            Block.CreateLink(InputPorts("MaxFlow"), linearBlock.InputPorts("Y2"))
            Block.CreateLink(InputPorts("Demand"), limitBlock.InputPorts("Input"))
            ' Only zeroCalibSensor receives ZeroCalib, and only pressureOffsetSensor's Pressure
            ' output reaches the exported Pressure port.
            Block.CreateLink(InputPorts("ZeroCalib"), zeroCalibSensor.InputPorts("ZeroCalib"))
            Block.CreateLink(pressureOffsetSensor.OutputPorts("Pressure"), OutputPorts("Pressure"))

            ' Bounds lay out the inner diagram only; the wiring above doesn't depend on them.
            flowInternal.Bounds = New Rectangle(564, 228, 132, 48)
            zeroCalibSensor.Bounds = New Rectangle(276, 168, 132, 48)
            pressureOffsetSensor.Bounds = New Rectangle(564, 168, 132, 48)
            linearBlock.Bounds = New Rectangle(636, 432, 96, 96)
            constX1.Bounds = New Rectangle(336, 468, 48, 12)
            ' This goes through InternalConstantNumeric's setter, which validates the value
            ' against the device platform only when the block has a project with a platform.
            constX2.SingleValue = 100
            constX2.Bounds = New Rectangle(336, 492, 48, 12)
            limitBlock.Bounds = New Rectangle(360, 372, 96, 72)
            constLowLimit.Bounds = New Rectangle(276, 420, 48, 12)
            constHighLimit.SingleValue = 100
            constHighLimit.Bounds = New Rectangle(276, 408, 48, 12)

            ' Inner blocks are added after they are wired and placed; all nine blocks created
            ' above are added.
            Shapes.Add(flowInternal)
            Shapes.Add(zeroCalibSensor)
            Shapes.Add(pressureOffsetSensor)
            Shapes.Add(linearBlock)
            Shapes.Add(constX1)
            Shapes.Add(constX2)
            Shapes.Add(limitBlock)
            Shapes.Add(constLowLimit)
            Shapes.Add(constHighLimit)

            ' Hidden after export, so ZeroCalib exists and stays linked to zeroCalibSensor but
            ' isn't shown on the block.
            InputPorts("ZeroCalib").Visible = False

        End Sub

#End Region

#Region " Public methods "

        Public Overrides Function Clone() As Shape

            ' A fresh FlowSensor already holds its own inner diagram from the constructor, so only
            ' the shared shape state is copied over.
            Dim copy As New FlowSensor()

            CopyShapeProperties(copy)
            'The block has no other specific properties

            Return copy

        End Function

#End Region

    End Class

End Namespace
