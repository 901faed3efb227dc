' Defines a composite block that compares an Input signal with a Status signal and raises a
' delayed fault for each kind of mismatch. CreateBlocks wires Not and And blocks so that Status on
' with Input off starts one StartDelay, and Input on with Status off starts the other. Each timer
' waits ActivationDelay and feeds a Switch selected by the Enabled input, giving RunFault and
' StopFault. Composite properties are linked to inner block properties, so CreateProperties must
' have registered them before CreateBlocks reads them.
Namespace Shapes.Blocks

    <Serializable(), ContextualHelp(105)> _
    Public Class DigitalAlarm
        Inherits CompositeBlock
        Implements ISelfResourceManageable

        ''' <summary>
        ''' Not serialized. The field initializer runs in both constructors, so a deserialized
        ''' instance also starts at True.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Digital Fault"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Drawing.Image
            Return Shape.GetBlockImage("DigitalFault")
        End Function

        ''' <summary>
        ''' Timer resource for the run-side StartDelay; CreateBlocks links it to that block's
        ''' InternalTimerIndexProperty. The key must match the name used in CreateProperties.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property StartDelay1Property() As LimitedResourceProperty
            Get
                Return CType(Properties("StartDelay1"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Same as StartDelay1Property, but linked to the stop-side StartDelay.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property StartDelay2Property() As LimitedResourceProperty
            Get
                Return CType(Properties("StartDelay2"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Linked in CreateBlocks to the constant feeding the Delay input of both StartDelay
        ''' blocks, so one value times both faults.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property ActivationDelayProperty() As IntegerProperty
            Get
                Return CType(Properties("ActivationDelay"), IntegerProperty)
            End Get
        End Property

        <DCDescription("DigitalAlarm_ActivationDelay_DescriptionAttribute"), _
        DCCategory("General_CategoryAttribute_Design"), _
        ComponentModel.DefaultValue(60)> _
        Public Property ActivationDelay() As Integer
            Get
                Return CInt(ActivationDelayProperty.Value)
            End Get
            Set(ByVal value As Integer)
                ' Zero is accepted and only negative values throw. The throw comes before the
                ' assignment, so a rejected value leaves the property unchanged.
                If value < 0 Then
                    Throw New ArgumentException(My.Resources.Model_Strings.DigitalAlarm_ActivationDelay_MinDelay)
                End If
                ActivationDelayProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Private explicit implementation, reachable only through an ISelfResourceManageable cast,
        ''' which is how CreateBlocks disables it on the inner timers.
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
        ''' Builds the inner network, then gives BooleanFormat to output indexes 0 and 1, the
        ''' RunFault and StopFault ports created in CreateBlocks.
        ''' </summary>
        Public Sub New()
            CreateBlocks()
            Me.OutputPorts(0).Format = New BooleanFormat
            Me.OutputPorts(1).Format = New BooleanFormat
        End Sub

        ''' <summary>
        ''' The base restores serialized state, then CreateBlocks rebuilds the inner blocks, ports
        ''' and links; output formats are not set in this constructor.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Registers only timer and delay properties; this block has no Hysteresis property.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("StartDelay1", GetType(Configuration.InternalTimerResource)))
            Properties.Add(New LimitedResourceProperty("StartDelay2", GetType(Configuration.InternalTimerResource)))
            Properties.Add(New IntegerProperty("ActivationDelay", 60, 60))
        End Sub

        ''' <summary>
        ''' Unlike the numeric alarm, this method does not set PageSize. Exported ports must exist
        ''' before the links that refer to them by name.
        ''' </summary>
        Public Sub CreateBlocks()
            ' Blocks
            Dim Switch_Run1 As New Switch
            Dim InternalConstantNumeric8 As New InternalConstantNumeric
            Dim Switch_Stop1 As New Switch
            Dim StartDelay_Run1 As New StartDelay
            ' The inner StartDelay leaves resource handling to the composite, whose StartDelay1
            ' property is linked to its timer index on the next line.
            CType(StartDelay_Run1, ISelfResourceManageable).ResourceManagementEnabled = False
            StartDelay1Property.AddLinkedProperty(StartDelay_Run1.InternalTimerIndexProperty)
            Dim InternalConstantNumeric9 As New InternalConstantNumeric
            Dim StartDelay_Stop1 As New StartDelay
            CType(StartDelay_Stop1, ISelfResourceManageable).ResourceManagementEnabled = False
            StartDelay2Property.AddLinkedProperty(StartDelay_Stop1.InternalTimerIndexProperty)
            Dim InternalConstantNumeric6 As New InternalConstantNumeric
            Dim InternalConstantNumeric12 As New InternalConstantNumeric
            Dim InternalConstantNumeric7 As New InternalConstantNumeric
            ' ActivationDelay set on the composite flows into this constant.
            ActivationDelayProperty.AddLinkedProperty(InternalConstantNumeric7.ValueProperty)
            Dim Not_Status As New [Not]
            Dim And_Stop1 As New [And]
            Dim And_Run1 As New [And]
            Dim Not_Input As New [Not]

            ' Exported input
            CreateExportedInput("Input", PortType.Numeric, New System.Drawing.Point(24, 276))
            CreateExportedInput("Status", PortType.Numeric, New System.Drawing.Point(24, 372))
            ' Enabled only selects the output Switch blocks; the timers keep running either way.
            CreateExportedInput("Enabled", PortType.Numeric, New System.Drawing.Point(660, 420))

            ' Exported output
            CreateExportedOutput("RunFault", PortType.Numeric, New System.Drawing.Point(912, 240))
            CreateExportedOutput("StopFault", PortType.Numeric, New System.Drawing.Point(912, 600))

            ' Links
            Block.CreateLink(Switch_Run1.OutputPorts("Output"), OutputPorts("RunFault"))
            ' When Enabled selects Off, RunFault takes this constant's output instead of the
            ' timer's.
            Block.CreateLink(InternalConstantNumeric8.OutputPorts("Output"), Switch_Run1.InputPorts("Off"))
            Block.CreateLink(Switch_Stop1.OutputPorts("Output"), OutputPorts("StopFault"))
            Block.CreateLink(StartDelay_Run1.OutputPorts("Output"), Switch_Run1.InputPorts("On"))
            ' Both Enable inputs get constants set to 1 in the position section, so each timer is
            ' driven only by its And block.
            Block.CreateLink(InternalConstantNumeric9.OutputPorts("Output"), StartDelay_Run1.InputPorts("Enable"))
            Block.CreateLink(StartDelay_Stop1.OutputPorts("Output"), Switch_Stop1.InputPorts("On"))
            Block.CreateLink(InternalConstantNumeric6.OutputPorts("Output"), Switch_Stop1.InputPorts("Off"))
            Block.CreateLink(InternalConstantNumeric12.OutputPorts("Output"), StartDelay_Stop1.InputPorts("Enable"))
            ' One shared constant gives the run and stop timers the same delay.
            Block.CreateLink(InternalConstantNumeric7.OutputPorts("Output"), StartDelay_Run1.InputPorts("Delay"))
            Block.CreateLink(InternalConstantNumeric7.OutputPorts("Output"), StartDelay_Stop1.InputPorts("Delay"))
            Block.CreateLink(Not_Status.OutputPorts("Output"), And_Stop1.InputPorts("Input2"))
            ' Stop path: And_Stop1 is Input AND NOT Status. For example, Input 1 with Status 0
            ' starts StartDelay_Stop1, and StopFault follows after ActivationDelay if Enabled
            ' selects On.
            Block.CreateLink(And_Stop1.OutputPorts("Output"), StartDelay_Stop1.InputPorts("Input"))
            ' Run path: And_Run1 is NOT Input AND Status, so Status 1 with Input 0 starts
            ' StartDelay_Run1 toward RunFault. When the two inputs agree, neither And block is
            ' true.
            Block.CreateLink(And_Run1.OutputPorts("Output"), StartDelay_Run1.InputPorts("Input"))
            Block.CreateLink(Not_Input.OutputPorts("Output"), And_Run1.InputPorts("Input1"))
            Block.CreateLink(InputPorts("Input"), Not_Input.InputPorts("Input"))
            Block.CreateLink(InputPorts("Input"), And_Stop1.InputPorts("Input1"))
            Block.CreateLink(InputPorts("Status"), And_Run1.InputPorts("Input2"))
            Block.CreateLink(InputPorts("Status"), Not_Status.InputPorts("Input"))
            ' Both Switch blocks share the Enabled selector, so it switches both fault outputs
            ' together.
            Block.CreateLink(InputPorts("Enabled"), Switch_Run1.InputPorts("Select"))
            Block.CreateLink(InputPorts("Enabled"), Switch_Stop1.InputPorts("Select"))

            ' Blocks position
            CType(Switch_Run1, Block).Bounds = New Drawing.Rectangle(768, 216, 96, 73)
            CType(InternalConstantNumeric8, Block).Bounds = New Drawing.Rectangle(684, 252, 48, 12)
            CType(Switch_Stop1, Block).Bounds = New Drawing.Rectangle(768, 576, 96, 73)
            CType(StartDelay_Run1, Block).Bounds = New Drawing.Rectangle(648, 132, 96, 73)
            CType(InternalConstantNumeric9, Block).Bounds = New Drawing.Rectangle(564, 228, 48, 12)
            InternalConstantNumeric9.SingleValue = 1
            CType(StartDelay_Stop1, Block).Bounds = New Drawing.Rectangle(600, 552, 96, 73)
            CType(InternalConstantNumeric6, Block).Bounds = New Drawing.Rectangle(672, 684, 48, 12)
            CType(InternalConstantNumeric12, Block).Bounds = New Drawing.Rectangle(528, 624, 48, 12)
            InternalConstantNumeric12.SingleValue = 1
            CType(InternalConstantNumeric7, Block).Bounds = New Drawing.Rectangle(504, 420, 48, 12)
            InternalConstantNumeric7.Name = "ActivationDelay"
            CType(Not_Status, Block).Bounds = New Drawing.Rectangle(192, 588, 96, 49)
            CType(And_Stop1, Block).Bounds = New Drawing.Rectangle(348, 528, 96, 61)
            CType(And_Run1, Block).Bounds = New Drawing.Rectangle(396, 132, 96, 61)
            CType(Not_Input, Block).Bounds = New Drawing.Rectangle(192, 108, 96, 49)

            ' Add bocks to the shape collection
            Shapes.Add(Switch_Run1)
            Shapes.Add(InternalConstantNumeric8)
            Shapes.Add(Switch_Stop1)
            Shapes.Add(StartDelay_Run1)
            Shapes.Add(InternalConstantNumeric9)
            Shapes.Add(StartDelay_Stop1)
            Shapes.Add(InternalConstantNumeric6)
            Shapes.Add(InternalConstantNumeric12)
            Shapes.Add(InternalConstantNumeric7)
            Shapes.Add(Not_Status)
            Shapes.Add(And_Stop1)
            Shapes.Add(And_Run1)
            Shapes.Add(Not_Input)
        End Sub

        ''' <summary>
        ''' The public constructor builds a fresh inner network. CopyShapeProperties then carries
        ''' over this shape's properties; the inner blocks are not copied.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim NewAlarm As New DigitalAlarm
            CopyShapeProperties(NewAlarm)
            Return NewAlarm
        End Function
    End Class
End Namespace
