' Builds a composite time block whose Output is Input OR an internal timer's output, and whose
' RemTime output is that timer value divided by a time-base factor. CreateBlocks wires the
' top-level network and a nested conditional block holding a second timer fed by MinOn times the
' factor. Both constructors call it, so the network is rebuilt after deserialization too. The
' TimeBase property drives AssignConstantValues, which writes 1, 60 or 3600 into the factor
' constant, and a linked property copies it to the RemTime divisor. Both internal timers are
' linked to this block's InternalTimerIndex property.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks

    ''' <summary>
    ''' Implements ISelfResourceManageable and IInternalTimerUser so the timer index lives on the
    ''' composite; CreateBlocks switches off resource management on the internal timers.
    ''' </summary>
    <Serializable(), _
        ContextualHelp(170)> _
    Public Class MinOnTime
        Inherits CompositeBlock
        Implements ISelfResourceManageable
        Implements IInternalTimerUser

#Region " Fields "

        ''' <summary>
        ''' Factor constant inside the conditional block that multiplies MinOn. It is not
        ''' serialized, so CreateBlocks reassigns it on each construction, and AssignConstantValues
        ''' skips its work while it is Nothing.
        ''' </summary>
        <NonSerialized()> _
        Private m_InternalConstant3 As InternalConstantNumeric

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Min On Time"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("MinimumOn")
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
        ''' Not serialized; the deserialization constructor runs the field initializer, so a loaded
        ''' instance starts with True.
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

        <DCDescription("MinOnTime_TimeBase_DescriptionAttribute"), _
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
                ' Appends the enum member's description text for the current TimeBase rather than
                ' its integer.
                Return "TimeBase: " + EnumTools.GetEnumMemberDescription(GetType(TimeBase), Me.TimeBase)
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
            ' CreateBlocks has to run first: it creates the exported Output and RemTime ports
            ' indexed on the next lines.
            Me.CreateBlocks()
            Width = 120
            ' Index 0 is Output, the first exported output created in CreateBlocks, carrying a
            ' boolean result.
            Me.OutputPorts(0).Format = New BooleanFormat
            ' Seconds matches the Second default declared on TimeBase, so a new block starts with
            ' RemTime in seconds.
            Me.OutputPorts("RemTime").Format = New EngineeringUnitsFormat(EngineeringUnits.Seconds)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The base constructor takes the serialized data first; CreateBlocks then rebuilds the
            ' network and reassigns m_InternalConstant3, which is not serialized.
            MyBase.New(info, context)
            Me.CreateBlocks()
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub CreateProperties()
            ' Typed to InternalTimerResource; CreateBlocks links the IndexProperty of both
            ' internal timers to it.
            MyBase.Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(InternalTimerResource)))
            ' Created with value 0; AssignConstantValues and AssignTimePortFormats read it back
            ' through the TimeBase enum.
            MyBase.Properties.Add(New IntegerProperty("TimeBase", 0, 0))
        End Sub

        ''' <summary>
        ''' Order matters: InternalTimerIndexProperty must already exist, ports are created before
        ''' links use them, and m_InternalConstant3 is set before AssignConstantValues runs at the
        ''' end.
        ''' </summary>
        Public Sub CreateBlocks()

            ' Create internal shape
            Me.PageSize = New Size(1100, 850)
            Dim InternalTimer0 As New InternalTimer
            ' Turned off so this timer does not handle its own index; the link below drives its
            ' IndexProperty from this block's InternalTimerIndex.
            CType(InternalTimer0, ISelfResourceManageable).ResourceManagementEnabled = False
            Me.InternalTimerIndexProperty.AddLinkedProperty(InternalTimer0.IndexProperty) ' InternalTimerIndexProperty is a LimitedResourceProperty which is linked to the one in InternalTimer 

            Dim RisingEdge1 As New RisingEdge
            Dim Or5 As New [Or]
            Dim ConfirmedBeginning1 As New SimpleConditionalBlock
            Dim not11 As New [Not]
            Dim Or7 As New [Or]
            Dim sw8 As New Switch
            Dim OnOffSingle9 As New InternalConstantNumeric
            Dim Or8 As New [Or]
            Dim Divide1 As New Divide
            Dim Constant6 As New InternalConstantNumeric
            Dim sw9 As New Switch
            Dim OnOffSingle11 As New InternalConstantNumeric

            '----- EXPORTED PORTS -------------
            Dim inputPortInput As ExportedInputPort
            Dim inputPortMinOn As ExportedInputPort
            inputPortInput = Me.CreateExportedInput("Input", PortType.Numeric, New Point(24, 480))
            inputPortMinOn = Me.CreateExportedInput("MinOn", PortType.Numeric, New Point(24, 156))
            ' Enable is not kept in a local; later links reach it through Me.InputPorts("Enable").
            Me.CreateExportedInput("Enable", PortType.Numeric, New Point(24, 264))
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(924, 468))
            Me.CreateExportedOutput("RemTime", PortType.Numeric, New Point(996, 324))

            ' Confirmed beginning
            ConfirmedBeginning1.CreateExportedInput("MinOn", PortType.Numeric, New Point(108, 168))
            ' The timer output goes two ways: into Or5 to hold Output, and into sw9 as the value
            ' RemTime is computed from.
            Block.CreateLink(InternalTimer0.OutputPorts("Output"), Or5.InputPorts("Input1"))
            Block.CreateLink(InternalTimer0.OutputPorts("Output"), sw9.InputPorts("On"))
            Block.CreateLink(RisingEdge1.OutputPorts("Output"), Or7.InputPorts("Input2"))
            ' Output is Or5 = timer output OR Input, so Output stays on while the timer output is
            ' on even after Input drops.
            Block.CreateLink(Or5.OutputPorts("Output"), Me.OutputPorts("Output"))
            ' not11 is NOT (Enable OR Input); it selects sw8 and is one of the two conditions
            ' enabling the conditional block.
            Block.CreateLink(not11.OutputPorts("Output"), sw8.InputPorts("Select"))
            Block.CreateLink(not11.OutputPorts("Output"), Or7.InputPorts("Input1"))
            ' The conditional block is enabled by Or7, that is on a rising edge of Input or while
            ' both Enable and Input are off.
            Block.CreateLink(Or7.OutputPorts("Output"), ConfirmedBeginning1.InputPorts("Enabled"))
            ' sw8, selected by not11, passes either MinOn or OnOffSingle9 into the conditional
            ' block's MinOn port.
            Block.CreateLink(sw8.OutputPorts("Output"), ConfirmedBeginning1.InputPorts("MinOn"))
            Block.CreateLink(OnOffSingle9.OutputPorts("Output"), sw8.InputPorts("On"))
            Block.CreateLink(Or8.OutputPorts("Output"), not11.InputPorts("Input"))
            ' RemTime = sw9 / Constant6, where sw9 passes the timer output or OnOffSingle11
            ' depending on Enable.
            Block.CreateLink(Divide1.OutputPorts("Output"), Me.OutputPorts("RemTime"))
            Block.CreateLink(Constant6.OutputPorts("Output"), Divide1.InputPorts("Input2"))
            Block.CreateLink(sw9.OutputPorts("Output"), Divide1.InputPorts("Input1"))
            Block.CreateLink(OnOffSingle11.OutputPorts("Output"), sw9.InputPorts("Off"))

            Block.CreateLink(inputPortInput, Or5.InputPorts("Input2"))
            Block.CreateLink(inputPortInput, Or8.InputPorts("Input2"))
            Block.CreateLink(inputPortInput, RisingEdge1.InputPorts("Input"))
            Block.CreateLink(inputPortMinOn, sw8.InputPorts("Off"))
            ' Enable reaches Or8 and, through it, not11; it also drives sw9's Select.
            Block.CreateLink(Me.InputPorts("Enable"), Or8.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("Enable"), sw9.InputPorts("Select"))

            InternalTimer0.Bounds = New Rectangle(528, 420, 108, 48)
            InternalTimer0.Name = "Internal Timer"
            RisingEdge1.PageSize = New Size(1100, 850)
            RisingEdge1.Bounds = New Rectangle(132, 348, 96, 48)
            Or5.Bounds = New Rectangle(768, 444, 96, 60)
            ConfirmedBeginning1.PageSize = New Size(1100, 850)
            ConfirmedBeginning1.Bounds = New Rectangle(600, 120, 144, 60)
            not11.Bounds = New Rectangle(288, 240, 96, 48)
            Or7.Bounds = New Rectangle(444, 336, 96, 60)
            sw8.Bounds = New Rectangle(444, 120, 96, 72)
            OnOffSingle9.Bounds = New Rectangle(360, 144, 48, 12)
            Or8.Bounds = New Rectangle(132, 240, 96, 60)
            Divide1.Bounds = New Rectangle(864, 300, 96, 60)
            ' The 1 set here is replaced through the factor link below; with Hour, factor 3600, a
            ' timer value of 7200 gives RemTime 7200 / 3600 = 2.
            Constant6.SingleValue = 1
            Constant6.Bounds = New Rectangle(792, 336, 48, 12)
            sw9.Bounds = New Rectangle(684, 300, 96, 72)
            OnOffSingle11.Bounds = New Rectangle(600, 336, 48, 12)

            Me.Shapes.Add(InternalTimer0)
            Me.Shapes.Add(RisingEdge1)
            Me.Shapes.Add(Or5)
            Me.Shapes.Add(ConfirmedBeginning1)
            Me.Shapes.Add(not11)
            Me.Shapes.Add(Or7)
            Me.Shapes.Add(sw8)
            Me.Shapes.Add(OnOffSingle9)
            Me.Shapes.Add(Or8)
            Me.Shapes.Add(Divide1)
            Me.Shapes.Add(Constant6)
            Me.Shapes.Add(sw9)
            Me.Shapes.Add(OnOffSingle11)

            ' Create TimeBase settings network
            Dim InternalTimer4 As New InternalTimer
            CType(InternalTimer4, ISelfResourceManageable).ResourceManagementEnabled = False
            ' Second link on the same property, so both timers are tied to the single index held
            ' by this block.
            Me.InternalTimerIndexProperty.AddLinkedProperty(InternalTimer4.IndexProperty) ' InternalTimerIndexProperty is a LimitedResourceProperty which is linked to the one in InternalTimer 

            Dim Constant1 As New InternalConstantNumeric
            Me.m_InternalConstant3 = Constant1
            ' Ties the RemTime divisor to the factor, so the conversion into the timer and back
            ' out of it use the same number.
            Me.m_InternalConstant3.ValueProperty.AddLinkedProperty(Constant6.ValueProperty)
            Dim m As New Multiply
            Block.CreateLink(Constant1.OutputPorts("Output"), m.InputPorts("Input2"))
            Block.CreateLink(m.OutputPorts("Output"), InternalTimer4.InputPorts("Input"))
            ' Reads the conditional block's exported MinOn input, so m = MinOn × factor; MinOn 2
            ' with Hour gives 2 × 3600 = 7200 at the timer input.
            Block.CreateLink(ConfirmedBeginning1.InputPorts("MinOn"), m.InputPorts("Input1")) ' cross link

            InternalTimer4.Bounds = New Rectangle(516, 144, 108, 48)
            InternalTimer4.Name = "Internal Timer"
            ' Placeholder until AssignConstantValues runs at the end of CreateBlocks.
            Constant1.SingleValue = 1
            Constant1.Bounds = New Rectangle(228, 180, 48, 12)
            ' Metadata text describing a TimeBase enum (Second 0, Minute 1, Hour 2) and a
            ' conditional rule setting the value to 1, 60 or 3600, matching the factors
            ' AssignConstantValues writes.
            Constant1.Description = "Prop:Name=TimeBase;" & Environment.NewLine & _
                                    "DefaultValue=Second;" & Environment.NewLine & _
                                    "Description=Time base for the minimum on time input;" & Environment.NewLine & _
                                    "Browsable=True;" & Environment.NewLine & _
                                    "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine & _
                                    "LinkType=Conditional;" & Environment.NewLine & _
                                    "Condition=" & Environment.NewLine & _
                                    "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine & _
                                    "    <varName>.Value = 1" & Environment.NewLine & _
                                    "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine & _
                                    "    <varName>.Value = 60" & Environment.NewLine & _
                                    "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine & _
                                    "    <varName>.Value = 3600" & Environment.NewLine & _
                                    "End If" & Environment.NewLine
            m.Bounds = New Rectangle(324, 144, 96, 60)

            ' These three shapes belong to the conditional block's own shape list, not to this
            ' block's.
            ConfirmedBeginning1.Shapes.Add(InternalTimer4)
            ConfirmedBeginning1.Shapes.Add(Constant1)
            ConfirmedBeginning1.Shapes.Add(m)

            ' Sets the factor from the current TimeBase value.
            Me.AssignConstantValues()
            ' True only fills a missing RemTime format and keeps one already present.
            Me.AssignTimePortFormats(True)
        End Sub

        Public Overloads Overrides Function Clone() As Shape
            ' The new instance builds its own internal network in its constructor; only shape
            ' properties are then copied onto it.
            Dim o As New MinOnTime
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
        ''' Does nothing until CreateBlocks has assigned the constant. Minute gives 60 and Hour 60 *
        ''' 60 = 3600; a TimeBase outside the three members keeps the previous factor.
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
