' Defines a composite block that checks a numeric Input against a low limit and a high limit, and
' raises a separate delayed fault output for each. CreateBlocks builds the internal network. On
' each side the input goes through a Hysteresis block whose thresholds come from the limit and the
' Hysteresis property, then through a StartDelay timed by ActivationDelay, then through a Switch
' that the Enabled input selects. The composite's own properties are linked to properties of the
' inner blocks, so editing them reconfigures the network. CreateBlocks reads those properties, so
' CreateProperties must have registered them before it runs.
Namespace Shapes.Blocks

    <Serializable(), ContextualHelp(112)> _
    Public Class AnalogAlarm
        Inherits CompositeBlock
        Implements ISelfResourceManageable

        ''' <summary>
        ''' Backs the explicit ISelfResourceManageable member. It is NonSerialized, so it is not
        ''' stored. The field initializer runs in both constructors, so a deserialized instance also
        ''' starts at True.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Numeric Fault"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return Shape.GetBlockImage("NumericFault")
        End Function

        ''' <summary>
        ''' Holds the timer resource for the low-side StartDelay; CreateBlocks links it to that
        ''' block's InternalTimerIndexProperty. The key string must match the name registered in
        ''' CreateProperties, or this lookup will not find it.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property StartDelay1Property() As LimitedResourceProperty
            Get
                Return CType(Properties("StartDelay1"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Same as StartDelay1Property, but linked to the high-side StartDelay.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property StartDelay2Property() As LimitedResourceProperty
            Get
                Return CType(Properties("StartDelay2"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Backing store for ActivationDelay. CreateBlocks links it to the constant feeding the
        ''' Delay input of both StartDelay blocks, so one value times both faults.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property ActivationDelayProperty() As IntegerProperty
            Get
                Return CType(Properties("ActivationDelay"), IntegerProperty)
            End Get
        End Property

        <DCDescription("AnalogAlarm_ActivationDelay_DescriptionAttribute"), _
        DCCategory("General_CategoryAttribute_Design"), _
        ComponentModel.DefaultValue(60)> _
        Public Property ActivationDelay() As Integer
            Get
                Return CInt(ActivationDelayProperty.Value)
            End Get
            Set(ByVal value As Integer)
                ' Zero is accepted and only negative delays throw. A rejected value leaves the
                ' stored property unchanged, because the throw comes before the assignment.
                If value < 0 Then
                    Throw New ArgumentException(My.Resources.Model_Strings.AnalogAlarm_ActivationDelay_MinDelay)
                End If
                ActivationDelayProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Linked to the constant that Add1 adds to LowLimit and Subtract1 subtracts from HiLimit.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property HysteresisProperty() As SingleProperty
            Get
                Return CType(Properties("Hysteresis"), SingleProperty)
            End Get
        End Property

        ''' <summary>
        ''' Width of the band on each side. With LowLimit 10, HiLimit 50 and Hysteresis 2, the low
        ''' Hysteresis block gets SwitchOn 12 and SwitchOff 10, and the high one gets SwitchOn 50
        ''' and SwitchOff 48.
        ''' </summary>
        <DCDescription("AnalogAlarm_Hysteresis_DescriptionAttribute"), _
        DCCategory("General_CategoryAttribute_Design"), _
        ComponentModel.DefaultValue(0.0)> _
        Public Property Hysteresis() As Double
            Get
                Return CDbl(HysteresisProperty.Value)
            End Get
            Set(ByVal value As Double)
                HysteresisProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Implemented as a private explicit member, so it can be reached only through an
        ''' ISelfResourceManageable cast, which is how CreateBlocks switches it off on the inner
        ''' StartDelay blocks.
        ''' </summary>
        Private Property ISelfResourceManageable_ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' Builds the inner network first, then gives BooleanFormat to output indexes 0 and 1, the
        ''' two outputs CreateBlocks creates (LowFault, then HiFault).
        ''' </summary>
        Public Sub New()
            CreateBlocks()
            Me.OutputPorts(0).Format = New BooleanFormat
            Me.OutputPorts(1).Format = New BooleanFormat
        End Sub

        ''' <summary>
        ''' The base restores the serialized state from info, then CreateBlocks rebuilds the inner
        ''' blocks, exported ports and links. The output formats are not set in this constructor.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' The name strings are the keys that the typed accessors and CreateBlocks use to look
        ''' these properties up.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("StartDelay1", GetType(Configuration.InternalTimerResource)))
            Properties.Add(New LimitedResourceProperty("StartDelay2", GetType(Configuration.InternalTimerResource)))
            Properties.Add(New IntegerProperty("ActivationDelay", 60, 60))
            Properties.Add(New SingleProperty("Hysteresis", 0, 0))
        End Sub

        ''' <summary>
        ''' Instantiates the blocks, ties composite properties to inner ones, creates exported
        ''' ports, wires links, places the blocks and adds them to Shapes. Links name exported
        ''' ports, so the ports must be created before the link section.
        ''' </summary>
        Public Sub CreateBlocks()
            ' Set page size
            Me.PageSize = New System.Drawing.Size(1575, 850)

            ' Blocks
            Dim Hysteresis_Low1 As New Hysteresis
            Dim Add1 As New Add
            Dim Hysteresis_Hi1 As New Hysteresis
            Dim Subtract1 As New Subtract
            Dim Switch2 As New Switch
            Dim InternalConstantNumeric3 As New InternalConstantNumeric
            Dim Switch4 As New Switch
            Dim Not1 As New [Not]
            Dim Equal2 As New Equal
            Dim Or2 As New [Or]
            Dim Equal3 As New Equal
            Dim And2 As New [And]
            Dim StartDelay_Low1 As New StartDelay
            ' The inner StartDelay does not manage its own timer resource; the composite's
            ' StartDelay1 property is linked to its timer index on the next line instead.
            CType(StartDelay_Low1, ISelfResourceManageable).ResourceManagementEnabled = False
            StartDelay1Property.AddLinkedProperty(StartDelay_Low1.InternalTimerIndexProperty)
            Dim InternalConstantNumeric2 As New InternalConstantNumeric
            Dim StartDelay_Hi1 As New StartDelay
            CType(StartDelay_Hi1, ISelfResourceManageable).ResourceManagementEnabled = False
            StartDelay2Property.AddLinkedProperty(StartDelay_Hi1.InternalTimerIndexProperty)
            Dim InternalConstantNumeric9 As New InternalConstantNumeric
            Dim InternalConstantNumeric7 As New InternalConstantNumeric
            Dim InternalConstantNumeric1 As New InternalConstantNumeric
            ' Values set on the composite's Hysteresis property flow into this constant, which
            ' feeds both Add1 and Subtract1.
            HysteresisProperty.AddLinkedProperty(InternalConstantNumeric1.ValueProperty)
            Dim InternalConstantNumeric8 As New InternalConstantNumeric
            ActivationDelayProperty.AddLinkedProperty(InternalConstantNumeric8.ValueProperty)

            ' Exported input
            CreateExportedInput("Input", PortType.Numeric, New System.Drawing.Point(24, 96))
            CreateExportedInput("LowLimit", PortType.Numeric, New System.Drawing.Point(24, 192))
            CreateExportedInput("HiLimit", PortType.Numeric, New System.Drawing.Point(24, 540))
            ' Enabled does not gate the timers; it drives only the Select input of the two output
            ' Switch blocks.
            CreateExportedInput("Enabled", PortType.Numeric, New System.Drawing.Point(1008, 360))

            ' Exported output
            CreateExportedOutput("LowFault", PortType.Numeric, New System.Drawing.Point(1356, 180))
            CreateExportedOutput("HiFault", PortType.Numeric, New System.Drawing.Point(1368, 540))

            ' Links
            Block.CreateLink(Hysteresis_Low1.OutputPorts("Output"), Not1.InputPorts("Input"))
            ' Add1 gives LowLimit plus Hysteresis as the low SwitchOn threshold. SwitchOff is
            ' LowLimit itself, linked further below.
            Block.CreateLink(Add1.OutputPorts("Output"), Hysteresis_Low1.InputPorts("SwitchOn"))
            Block.CreateLink(Hysteresis_Hi1.OutputPorts("Output"), StartDelay_Hi1.InputPorts("Input"))
            ' Subtract1 gives HiLimit minus Hysteresis as the high SwitchOff threshold. SwitchOn
            ' is HiLimit itself.
            Block.CreateLink(Subtract1.OutputPorts("Output"), Hysteresis_Hi1.InputPorts("SwitchOff"))
            Block.CreateLink(InternalConstantNumeric1.OutputPorts("Output"), Subtract1.InputPorts("Input2"))
            Block.CreateLink(InternalConstantNumeric1.OutputPorts("Output"), Add1.InputPorts("Input2"))
            Block.CreateLink(Switch2.OutputPorts("Output"), OutputPorts("LowFault"))
            ' When Enabled selects Off, LowFault takes this constant's output instead of the
            ' timer's.
            Block.CreateLink(InternalConstantNumeric3.OutputPorts("Output"), Switch2.InputPorts("Off"))
            Block.CreateLink(Switch4.OutputPorts("Output"), OutputPorts("HiFault"))
            Block.CreateLink(StartDelay_Low1.OutputPorts("Output"), Switch2.InputPorts("On"))
            ' Each StartDelay's Enable input is fed a constant set to 1 in the position section,
            ' so only the timer's Input decides when it runs.
            Block.CreateLink(InternalConstantNumeric2.OutputPorts("Output"), StartDelay_Low1.InputPorts("Enable"))
            Block.CreateLink(StartDelay_Hi1.OutputPorts("Output"), Switch4.InputPorts("On"))
            Block.CreateLink(InternalConstantNumeric9.OutputPorts("Output"), Switch4.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric7.OutputPorts("Output"), StartDelay_Hi1.InputPorts("Enable"))
            ' One constant drives both delays, so the low and high faults share the same
            ' activation time.
            Block.CreateLink(InternalConstantNumeric8.OutputPorts("Output"), StartDelay_Low1.InputPorts("Delay"))
            Block.CreateLink(InternalConstantNumeric8.OutputPorts("Output"), StartDelay_Hi1.InputPorts("Delay"))
            Block.CreateLink(Not1.OutputPorts("Output"), Or2.InputPorts("Input2"))
            ' Equal2 compares LowLimit with LowLimit plus Hysteresis, so it is true when
            ' Hysteresis adds nothing, as with Hysteresis 0.
            Block.CreateLink(Equal2.OutputPorts("Output"), And2.InputPorts("Input2"))
            Block.CreateLink(Or2.OutputPorts("Output"), StartDelay_Low1.InputPorts("Input"))
            Block.CreateLink(Equal3.OutputPorts("Output"), And2.InputPorts("Input1"))
            ' Or2 starts the low timer either from the inverted Hysteresis output or, through
            ' And2, when Input equals LowLimit exactly while Equal2 holds. With LowLimit 10 and
            ' Hysteresis 0, an input of exactly 10 reaches the timer by the And2 path.
            Block.CreateLink(And2.OutputPorts("Output"), Or2.InputPorts("Input1"))
            Block.CreateLink(Add1.OutputPorts("Output"), Equal2.InputPorts("Input2"))
            Block.CreateLink(InputPorts("Input"), Hysteresis_Low1.InputPorts("Input"))
            Block.CreateLink(InputPorts("Input"), Hysteresis_Hi1.InputPorts("Input"))
            Block.CreateLink(InputPorts("Input"), Equal3.InputPorts("Input1"))
            Block.CreateLink(InputPorts("LowLimit"), Add1.InputPorts("Input1"))
            Block.CreateLink(InputPorts("LowLimit"), Hysteresis_Low1.InputPorts("SwitchOff"))
            Block.CreateLink(InputPorts("LowLimit"), Equal2.InputPorts("Input1"))
            Block.CreateLink(InputPorts("LowLimit"), Equal3.InputPorts("Input2"))
            Block.CreateLink(InputPorts("HiLimit"), Subtract1.InputPorts("Input1"))
            Block.CreateLink(InputPorts("HiLimit"), Hysteresis_Hi1.InputPorts("SwitchOn"))
            ' Both Switch blocks share the Enabled selector, so it switches the two fault outputs
            ' together.
            Block.CreateLink(InputPorts("Enabled"), Switch2.InputPorts("Select"))
            Block.CreateLink(InputPorts("Enabled"), Switch4.InputPorts("Select"))

            ' Blocks position
            CType(Hysteresis_Low1, Block).Bounds = New Drawing.Rectangle(360, 144, 96, 73)
            CType(Add1, Block).Bounds = New Drawing.Rectangle(216, 228, 96, 61)
            CType(Hysteresis_Hi1, Block).Bounds = New Drawing.Rectangle(408, 504, 96, 73)
            CType(Subtract1, Block).Bounds = New Drawing.Rectangle(216, 564, 96, 61)
            CType(InternalConstantNumeric1, Block).Bounds = New Drawing.Rectangle(108, 360, 48, 12)
            InternalConstantNumeric1.Name = "Hysteresis"
            CType(Switch2, Block).Bounds = New Drawing.Rectangle(1200, 156, 96, 73)
            CType(InternalConstantNumeric3, Block).Bounds = New Drawing.Rectangle(1000, 192, 48, 12)
            CType(Switch4, Block).Bounds = New Drawing.Rectangle(1200, 516, 96, 73)
            CType(Not1, Block).Bounds = New Drawing.Rectangle(480, 84, 96, 49)
            CType(StartDelay_Low1, Block).Bounds = New Drawing.Rectangle(1000, 72, 96, 73)
            CType(InternalConstantNumeric2, Block).Bounds = New Drawing.Rectangle(900, 168, 48, 12)
            InternalConstantNumeric2.SingleValue = 1
            CType(StartDelay_Hi1, Block).Bounds = New Drawing.Rectangle(600, 492, 96, 73)
            CType(InternalConstantNumeric9, Block).Bounds = New Drawing.Rectangle(900, 624, 48, 12)
            CType(InternalConstantNumeric7, Block).Bounds = New Drawing.Rectangle(528, 564, 48, 12)
            InternalConstantNumeric7.SingleValue = 1
            CType(InternalConstantNumeric8, Block).Bounds = New Drawing.Rectangle(504, 360, 48, 12)
            InternalConstantNumeric8.Name = "ActivationDelay"
            CType(Not1, Block).Bounds = New Drawing.Rectangle(612, 216, 96, 48)
            CType(Equal2, Block).Bounds = New Drawing.Rectangle(500, 132, 120, 60)
            CType(Or2, Block).Bounds = New Drawing.Rectangle(850, 108, 96, 60)
            CType(Equal3, Block).Bounds = New Drawing.Rectangle(500, 36, 120, 60)
            CType(And2, Block).Bounds = New Drawing.Rectangle(700, 72, 96, 60)

            ' Add bocks to the shape collection
            Shapes.Add(Hysteresis_Low1)
            Shapes.Add(Add1)
            Shapes.Add(Hysteresis_Hi1)
            Shapes.Add(Subtract1)
            Shapes.Add(InternalConstantNumeric1)
            Shapes.Add(Switch2)
            Shapes.Add(InternalConstantNumeric3)
            Shapes.Add(Switch4)
            Shapes.Add(Not1)
            Shapes.Add(StartDelay_Low1)
            Shapes.Add(InternalConstantNumeric2)
            Shapes.Add(StartDelay_Hi1)
            Shapes.Add(InternalConstantNumeric9)
            Shapes.Add(InternalConstantNumeric7)
            Shapes.Add(InternalConstantNumeric8)
            Shapes.Add(Equal2)
            Shapes.Add(Or2)
            Shapes.Add(Equal3)
            Shapes.Add(And2)
        End Sub

        ''' <summary>
        ''' Builds a fresh instance through the public constructor, which creates its own inner
        ''' network. It then copies this shape's properties onto the new instance rather than
        ''' copying the inner blocks.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim NewAlarm As New AnalogAlarm
            CopyShapeProperties(NewAlarm)
            Return NewAlarm
        End Function
    End Class
End Namespace
