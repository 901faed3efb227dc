' Builds a composite time block whose Output is Input AND NOT an internal timer's output, and
' whose RemTime output is that timer value divided by a time-base factor. CreateBlocks wires the
' top-level network and a nested conditional block holding a second timer fed by MinOff times the
' factor. Both constructors call it, so the network exists after normal creation and after
' deserialization. The TimeBase property drives AssignConstantValues, which writes 1, 60 or 3600
' into the factor constant, and a linked property carries that value to the RemTime divisor. Both
' internal timers are linked to this block's InternalTimerIndex property.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks

    ''' <summary>
    ''' Implements ISelfResourceManageable and IInternalTimerUser so the timer index is exposed on
    ''' the composite, while its internal timers have their own resource management switched off in
    ''' CreateBlocks.
    ''' </summary>
    <Serializable(), _
        ContextualHelp(168)> _
    Public Class MinOffTime
        Inherits CompositeBlock
        Implements ISelfResourceManageable
        Implements IInternalTimerUser

#Region " Fields "

        ''' <summary>
        ''' Factor constant inside the conditional block that multiplies MinOff. It is not
        ''' serialized, so CreateBlocks reassigns it on every construction, and AssignConstantValues
        ''' skips its work while it is Nothing.
        ''' </summary>
        <NonSerialized()> _
        Private m_InternalConstant3 As InternalConstantNumeric

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Min Off Time"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("MinimumOff")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property InternalTimerIndexProperty() As LimitedResourceProperty
            Get
                ' The key must match the name registered in CreateProperties.
                Return CType(Me.Properties("InternalTimerIndex"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)> _
        Public Property InternalTimerIndex() As Integer Implements IInternalTimerUser.InternalTimerIndex
            Get
                Return CType(Me.InternalTimerIndexProperty.Value, Integer)
            End Get
            Set(ByVal Value As Integer)
                Me.InternalTimerIndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Not serialized; because the deserialization constructor runs the field initializer, a
        ''' loaded instance starts with True again.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_ResourceManagementEnabled = Value
            End Set
        End Property


        <Browsable(False)> _
        Public ReadOnly Property TimeBaseProperty() As IntegerProperty
            Get
                ' Same key as the IntegerProperty created in CreateProperties.
                Return CType(Me.Properties("TimeBase"), IntegerProperty)
            End Get
        End Property

        <DCDescription("MinOffTime_TimeBase_DescriptionAttribute"), _
        DCCategory("General_CategoryAttribute_Design"), _
        DefaultValue(GetType(TimeBase), "Second")> _
        Public Property [TimeBase]() As TimeBase
            Get
                Return CType(Me.TimeBaseProperty.Value, TimeBase)
            End Get
            Set(ByVal Value As TimeBase)
                Me.TimeBaseProperty.Value = Value
            End Set
        End Property


        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                ' Appends the enum member's description text for the current TimeBase, not its raw
                ' integer.
                Return "TimeBase: " + EnumTools.GetEnumMemberDescription(GetType(TimeBase), Me.TimeBase)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
            ' CreateBlocks must run before the two port lines below, because it creates the
            ' exported Output and RemTime ports they index.
            Me.CreateBlocks()
            Width = 120
            ' Index 0 is Output, the first exported output created in CreateBlocks, which carries
            ' a boolean result.
            Me.OutputPorts(0).Format = New BooleanFormat()
            ' Seconds matches the Second default declared on TimeBase, so a new block starts with
            ' RemTime labelled in seconds.
            Me.OutputPorts("RemTime").Format = New EngineeringUnitsFormat(EngineeringUnits.Seconds)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The base constructor takes the serialized data first; CreateBlocks then rebuilds the
            ' internal network and reassigns m_InternalConstant3, which is not serialized.
            MyBase.New(info, context)
            Me.CreateBlocks()
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub CreateProperties()
            ' Typed to InternalTimerResource; CreateBlocks links the IndexProperty of both
            ' internal timers to this property.
            MyBase.Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(InternalTimerResource)))
            ' Created with value 0; AssignConstantValues and AssignTimePortFormats read it back
            ' through the TimeBase enum.
            MyBase.Properties.Add(New IntegerProperty("TimeBase", 0, 0))
        End Sub

        ''' <summary>
        ''' Order matters: InternalTimerIndexProperty must already exist, ports are created before
        ''' links use them, and the factor constant is stored in m_InternalConstant3 before
        ''' AssignConstantValues runs at the end.
        ''' </summary>
        Public Sub CreateBlocks()

            ' Create internal shape
            Me.PageSize = New Size(1100, 850)
            Dim internalTimer3 As New InternalTimer
            ' Turned off so this timer does not handle its own index; its IndexProperty is driven
            ' by this block's InternalTimerIndex through the link below.
            CType(internalTimer3, ISelfResourceManageable).ResourceManagementEnabled = False
            Me.InternalTimerIndexProperty.AddLinkedProperty(internalTimer3.IndexProperty) ' InternalTimerIndexProperty is a LimitedResourceProperty which is linked to the one in InternalTimer 
            Dim confirmedBeginning3 As New SimpleConditionalBlock
            Dim notOp3 As New [Not]
            Dim o As New [Or]
            Dim switch4 As New Switch
            Dim internalConstant4 As New InternalConstantNumeric
            Dim and8 As New [And]
            Dim oFallingEdge As New FallingEdge
            Dim not5 As New [Not]
            Dim and9 As New [And]
            Dim sw5 As New Switch
            Dim oConstantSingle5 As New InternalConstantNumeric
            Dim d As New Divide
            Dim oInternalConstantNumeric5 As New InternalConstantNumeric

            '----- EXPORTED PORTS -------------

            Dim inputPortInput As ExportedInputPort
            Dim inputPortMinOff As ExportedInputPort
            inputPortInput = Me.CreateExportedInput("Input", PortType.Numeric, New Point(24, 564))
            inputPortMinOff = Me.CreateExportedInput("MinOff", PortType.Numeric, New Point(24, 288))
            ' Enable is not kept in a local; later links reach it through Me.InputPorts("Enable").
            Me.CreateExportedInput("Enable", PortType.Numeric, New Point(24, 348))
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(924, 552))
            Me.CreateExportedOutput("RemTime", PortType.Numeric, New Point(984, 372))

            ' Confirmed beginning
            confirmedBeginning3.CreateExportedInput("MinOff", PortType.Numeric, New Point(108, 216))
            ' The timer output goes two ways: inverted by not5 to gate Output, and into sw5 as the
            ' value RemTime is computed from.
            Block.CreateLink(internalTimer3.OutputPorts("Output"), not5.InputPorts("Input"))
            Block.CreateLink(internalTimer3.OutputPorts("Output"), sw5.InputPorts("On"))
            Block.CreateLink(notOp3.OutputPorts("Output"), and9.InputPorts("Input1"))
            ' The conditional block is enabled by o, that is when Input has a falling edge or when
            ' and9 (Input AND NOT Enable) is true.
            Block.CreateLink(o.OutputPorts("Output"), confirmedBeginning3.InputPorts("Enabled"))
            ' switch4, selected by and9, passes either MinOff or internalConstant4 into the
            ' conditional block's MinOff port.
            Block.CreateLink(switch4.OutputPorts("Output"), confirmedBeginning3.InputPorts("MinOff"))
            Block.CreateLink(internalConstant4.OutputPorts("Output"), switch4.InputPorts("On"))
            ' Output is and8 = (NOT timer output) AND Input, so Input only passes while the timer
            ' output is off.
            Block.CreateLink(and8.OutputPorts("Output"), Me.OutputPorts("Output"))
            Block.CreateLink(oFallingEdge.OutputPorts("Output"), o.InputPorts("Input2"))
            Block.CreateLink(not5.OutputPorts("Output"), and8.InputPorts("Input1"))
            Block.CreateLink(and9.OutputPorts("Output"), o.InputPorts("Input1"))
            Block.CreateLink(and9.OutputPorts("Output"), switch4.InputPorts("Select"))
            ' RemTime = sw5 / oInternalConstantNumeric5, where sw5 passes the timer output or
            ' oConstantSingle5 depending on Enable.
            Block.CreateLink(sw5.OutputPorts("Output"), d.InputPorts("Input1"))
            Block.CreateLink(oConstantSingle5.OutputPorts("Output"), sw5.InputPorts("Off"))
            Block.CreateLink(d.OutputPorts("Output"), Me.OutputPorts("RemTime"))
            Block.CreateLink(oInternalConstantNumeric5.OutputPorts("Output"), d.InputPorts("Input2"))

            Block.CreateLink(inputPortInput, and8.InputPorts("Input2"))
            Block.CreateLink(inputPortInput, oFallingEdge.InputPorts("Input"))
            Block.CreateLink(inputPortInput, and9.InputPorts("Input2"))
            Block.CreateLink(inputPortMinOff, switch4.InputPorts("Off"))

            ' Through notOp3, and9 becomes Input AND NOT Enable; Enable also drives sw5's Select.
            Block.CreateLink(Me.InputPorts("Enable"), notOp3.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("Enable"), sw5.InputPorts("Select"))

            internalTimer3.Bounds = New Rectangle(444, 480, 108, 48)
            internalTimer3.Name = "Internal Timer"

            confirmedBeginning3.PageSize = New Size(1100, 850)
            confirmedBeginning3.Bounds = New Rectangle(600, 252, 144, 60)
            notOp3.Bounds = New Rectangle(132, 324, 96, 48)
            o.Bounds = New Rectangle(444, 372, 96, 60)
            switch4.Bounds = New Rectangle(444, 252, 96, 72)
            internalConstant4.Bounds = New Rectangle(360, 276, 48, 12)
            and8.Bounds = New Rectangle(768, 528, 96, 60)
            oFallingEdge.PageSize = New Size(1100, 850)
            oFallingEdge.Bounds = New Rectangle(288, 480, 96, 48)
            not5.Bounds = New Rectangle(612, 480, 96, 48)
            and9.Bounds = New Rectangle(288, 372, 96, 60)
            sw5.Bounds = New Rectangle(672, 348, 96, 72)
            oConstantSingle5.Bounds = New Rectangle(600, 384, 48, 12)
            d.Bounds = New Rectangle(852, 348, 96, 60)
            ' The 1 set here is replaced once the factor link below takes effect; with Minute,
            ' factor 60, a timer value of 300 gives RemTime 300 / 60 = 5.
            oInternalConstantNumeric5.SingleValue = 1
            oInternalConstantNumeric5.Bounds = New Rectangle(780, 384, 48, 12)

            Me.Shapes.Add(internalTimer3)
            Me.Shapes.Add(confirmedBeginning3)
            Me.Shapes.Add(notOp3)
            Me.Shapes.Add(o)
            Me.Shapes.Add(switch4)
            Me.Shapes.Add(internalConstant4)
            Me.Shapes.Add(and8)
            Me.Shapes.Add(oFallingEdge)
            Me.Shapes.Add(not5)
            Me.Shapes.Add(and9)
            Me.Shapes.Add(sw5)
            Me.Shapes.Add(oConstantSingle5)
            Me.Shapes.Add(d)
            Me.Shapes.Add(oInternalConstantNumeric5)

            ' Create TimeBase settings network
            Dim scopeTimerMinOff As New InternalTimer
            CType(scopeTimerMinOff, ISelfResourceManageable).ResourceManagementEnabled = False
            ' Second link on the same property, so both timers are tied to the single index held
            ' by this block.
            Me.InternalTimerIndexProperty.AddLinkedProperty(scopeTimerMinOff.IndexProperty) ' InternalTimerIndexProperty is a LimitedResourceProperty which is linked to the one in InternalTimer 

            Dim Constant1 As New InternalConstantNumeric
            Me.m_InternalConstant3 = Constant1
            ' Ties the RemTime divisor to the factor, so multiplication on the way in and division
            ' on the way out use the same number.
            Me.m_InternalConstant3.ValueProperty.AddLinkedProperty(oInternalConstantNumeric5.ValueProperty)
            Dim m As New Multiply
            Block.CreateLink(Constant1.OutputPorts("Output"), m.InputPorts("Input2"))
            Block.CreateLink(m.OutputPorts("Output"), scopeTimerMinOff.InputPorts("Input"))
            ' Reads the conditional block's exported MinOff input, so m = MinOff × factor; MinOff
            ' 5 with Minute gives 5 × 60 = 300 at the timer input.
            Block.CreateLink(confirmedBeginning3.InputPorts("MinOff"), m.InputPorts("Input1")) ' cross link

            scopeTimerMinOff.Bounds = New Rectangle(480, 192, 108, 48)
            scopeTimerMinOff.Name = "Internal Timer"
            ' Placeholder until AssignConstantValues runs at the end of CreateBlocks.
            Constant1.SingleValue = 1
            Constant1.Bounds = New Rectangle(228, 228, 48, 12)
            ' Metadata text describing a TimeBase enum (Second 0, Minute 1, Hour 2) and a
            ' conditional rule setting the value to 1, 60 or 3600, the same factors
            ' AssignConstantValues writes in code.
            Constant1.Description = "Prop:Name=TimeBase;" & Environment.NewLine & "DefaultValue=Second;" & Environment.NewLine & "Description=Time base for the minimum off time input;" & Environment.NewLine & "Browsable=True;" & Environment.NewLine & "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine & _
                                    "LinkType=Conditional;" & Environment.NewLine & _
                                    "Condition=" & Environment.NewLine & _
                                    "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine & _
                                    "    <varName>.Value = 1" & Environment.NewLine & _
                                    "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine & _
                                    "    <varName>.Value = 60" & Environment.NewLine & _
                                    "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine & _
                                    "    <varName>.Value = 3600" & Environment.NewLine & _
                                    "End If"
            m.Bounds = New Rectangle(312, 192, 96, 60)

            ' These three shapes belong to the conditional block's own shape list, not to this
            ' block's.
            confirmedBeginning3.Shapes.Add(scopeTimerMinOff)
            confirmedBeginning3.Shapes.Add(Constant1)
            confirmedBeginning3.Shapes.Add(m)

            ' Sets the factor from the current TimeBase value.
            Me.AssignConstantValues()
            ' True only fills a missing RemTime format and keeps one already present.
            Me.AssignTimePortFormats(True)
        End Sub

        Public Overloads Overrides Function Clone() As Shape
            ' A new instance builds its own internal network in its constructor; only shape
            ' properties are then copied onto it.
            Dim o As New MinOffTime
            CopyShapeProperties(o)
            Return o
        End Function

        ''' <summary>
        ''' onlyIfNotSet True fills only an empty format, False always replaces it. A TimeBase
        ''' outside the three cases leaves the format unchanged, and a RemTime lookup of Nothing is
        ''' skipped.
        ''' </summary>
        Private Sub AssignTimePortFormats(ByVal onlyIfNotSet As Boolean)
            Dim oPort As ExportedOutputPort = CType(Me.OutputPorts("RemTime"), ExportedOutputPort)
            If Not oPort Is Nothing Then
                If Not onlyIfNotSet OrElse oPort.Format Is Nothing Then
                    Select Case Me.TimeBase
                        Case Blocks.TimeBase.Second
                            oPort.Format = New EngineeringUnitsFormat(EngineeringUnits.Seconds)
                        Case Blocks.TimeBase.Minute
                            oPort.Format = New EngineeringUnitsFormat(EngineeringUnits.Minutes)
                        Case Blocks.TimeBase.Hour
                            oPort.Format = New EngineeringUnitsFormat(EngineeringUnits.Hours)
                    End Select
                End If
            End If
        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            ' Only TimeBase changes get extra handling; every change still reaches the base
            ' handler afterwards.
            If prop Is Me.TimeBaseProperty Then
                Me.AssignConstantValues()
                ' While deserializing, the RemTime format is not replaced; otherwise a TimeBase
                ' change relabels RemTime in the new unit.
                If Not Me.Deserializing Then
                    Me.AssignTimePortFormats(False)
                End If
            End If
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

        ''' <summary>
        ''' Does nothing until CreateBlocks has assigned the constant. Hour gives 60 * 60 = 3600; a
        ''' TimeBase outside the three members keeps the previous factor.
        ''' </summary>
        Private Sub AssignConstantValues()
            If Not Me.m_InternalConstant3 Is Nothing Then
                If Me.TimeBase = Blocks.TimeBase.Second Then
                    Me.m_InternalConstant3.SingleValue = 1
                ElseIf Me.TimeBase = Blocks.TimeBase.Minute Then
                    Me.m_InternalConstant3.SingleValue = 60
                ElseIf Me.TimeBase = Blocks.TimeBase.Hour Then
                    Me.m_InternalConstant3.SingleValue = 60 * 60
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
