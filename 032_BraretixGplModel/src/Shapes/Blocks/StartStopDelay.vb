' Builds a start/stop delay as a composite block of primitive blocks. When Input changes, a shared
' internal timer is loaded with StartDelay or StopDelay. Output holds its previous value while the
' timer runs and otherwise follows the comparison of Input. RemTime shows the timer value divided
' by a time-base factor. TimeBase drives one constant that multiplies the delay going into the
' timer and, through a linked property, the divisor that scales the remaining time coming out.
' CreateBlocks runs from both constructors. AssignConstantValues and AssignTimePortFormats then
' keep the factor and the RemTime unit in step with TimeBase.
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Tools

Namespace Shapes.Blocks

#Region "Public Class StartStopDelay"

    <Serializable()> _
    <ContextualHelp(174)> _
    Public Class StartStopDelay
        Inherits CompositeBlock
        Implements ISelfResourceManageable
        Implements IInternalTimerUser

#Region "Private Fields"

        ''' <summary>
        ''' Holds the time-base multiplier constant created inside the conditional block, so
        ''' AssignConstantValues can reach it. It is Nothing until CreateBlocks has run.
        ''' </summary>
        <NonSerialized()>
        Private m_InternalConstant4 As InternalConstantNumeric

        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region "Constructors"

        Public Sub New()
            Me.CreateBlocks()
            Me.Width = 120
            ' OutputPorts(0) is "Output" because CreateBlocks creates it before "RemTime". The
            ' RemTime format matches the default Second time base.
            Me.OutputPorts(0).Format = New BooleanFormat()
            Me.OutputPorts("RemTime").Format = New EngineeringUnitsFormat(EngineeringUnits.Second)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' The sub-blocks are rebuilt after the base restores the properties, so the rebuilt
            ' constants pick up the restored TimeBase.
            MyBase.New(info, context)
            Me.CreateBlocks()
        End Sub

#End Region

#Region "Overridden Methods"
        Protected Overrides Sub CreateProperties()
            ' Both internal timers link their index to this property, so the block owns one timer
            ' resource. TimeBase starts as Second.
            Me.Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(InternalTimerResource)))
            Me.Properties.Add(New IntegerProperty("TimeBase",
                            CInt(TimeBase.Second), CInt(TimeBase.Second)))
        End Sub

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Start Stop Delay"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("StartStopDelay")
        End Function
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Time
            End Get
        End Property

#End Region

#Region "InternalTimerProprties"
        <Browsable(False)>
        Public ReadOnly Property InternalTimerIndexProperty() As LimitedResourceProperty
            Get
                Return CType(Me.Properties("InternalTimerIndex"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public Property InternalTimerIndex() As Integer Implements IInternalTimerUser.InternalTimerIndex

            Get
                ' The stored property value is an object, so it is converted to Integer here.
                ' Writes go straight to the linked property.
                Return CInt(InternalTimerIndexProperty.Value)
            End Get
            Set(ByVal value As Integer)
                InternalTimerIndexProperty.Value = value
            End Set
        End Property

        'Disable automatic resource management
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled

            Get
                Return Me.m_ResourceManagementEnabled
            End Get

            Set(ByVal value As Boolean)
                Me.m_ResourceManagementEnabled = value
            End Set
        End Property
#End Region

#Region "Public Methods"
        'Create the internal blocks
        Public Sub CreateBlocks()
            'Set the page size
            Me.PageSize = New Size(1100, 850)

            ' Resource management is off on the internal timer and its index follows
            ' InternalTimerIndex. This timer only reads the timer output; the second internal
            ' timer inside the conditional block loads it.
            Dim internalTimer As New InternalTimer
            CType(internalTimer, ISelfResourceManageable).ResourceManagementEnabled = False
            Me.InternalTimerIndexProperty.AddLinkedProperty(internalTimer.IndexProperty)

            Dim condition As New SimpleConditionalBlock
            Dim notBlock As New [Not]
            Dim orBlock As New [Or]
            Dim switchDelay As New [Switch]
            Dim inputConstant1 As New InternalConstantNumeric
            Dim andBlock As New [And]
            ' Change detector: inside it, an Xor compares Input with the value fed back through
            ' Next, so its Output is true only when Input differs from the previous value.
            Dim lastStatus As New SimpleCompositeBlock
            Dim switchLastIn As New [Switch]
            Dim switchLastOut As New [Switch]
            Dim comparison As New NotEqual
            Dim inputConstant2 As New InternalConstantNumeric
            Dim inputConstant3 As New InternalConstantNumeric
            Dim switchTimer As New [Switch]
            Dim inputConstant4 As New InternalConstantNumeric
            Dim remainingTime As New Divide


            ' Exported ports of the outer block. The positions are page coordinates of the
            ' internal diagram.
            Me.CreateExportedInput("Input", PortType.Numeric, New Point(24, 552))
            Me.CreateExportedInput("StartDelay", PortType.Numeric, New Point(24, 132))
            Me.CreateExportedInput("StopDelay", PortType.Numeric, New Point(24, 168))
            Me.CreateExportedInput("Enable", PortType.Numeric, New Point(24, 264))
            Me.CreateExportedOutput("Output", PortType.Numeric, New Point(924, 540))
            Me.CreateExportedOutput("RemTime", PortType.Numeric, New Point(924, 732))

            ' These sub-blocks get their exported ports here, because their contents are built
            ' further down in this method.
            condition.CreateExportedInput("Delay", PortType.Numeric, New Point(108, 216))
            lastStatus.CreateExportedInput("Input", PortType.Numeric, New Point(144, 216))
            lastStatus.CreateExportedInput("LastIn", PortType.Numeric, New Point(144, 228))
            lastStatus.CreateExportedOutput("Output", PortType.Numeric, New Point(396, 180))
            lastStatus.CreateExportedOutput("Next", PortType.Numeric, New Point(252, 264))

            ' Timer output selects switchLastOut, so while it is non-zero the Output is held by
            ' feeding switchLastOut back into its own On input.
            Block.CreateLink(internalTimer.OutputPorts("Output"), switchLastOut.InputPorts("Select"))
            Block.CreateLink(internalTimer.OutputPorts("Output"), switchTimer.InputPorts("On"))
            ' Not Enable makes switchDelay pass the constant on On instead of the chosen delay. It
            ' also forces the condition on through orBlock.
            Block.CreateLink(notBlock.OutputPorts("Output"), switchDelay.InputPorts("Select"))
            Block.CreateLink(notBlock.OutputPorts("Output"), orBlock.InputPorts("Input1"))
            ' The condition is enabled when Enable is off, or when Enable is on and lastStatus
            ' reports a change of Input.
            Block.CreateLink(orBlock.OutputPorts("Output"), condition.InputPorts("Enabled"))
            Block.CreateLink(switchDelay.OutputPorts("Output"), condition.InputPorts("Delay"))
            Block.CreateLink(inputConstant1.OutputPorts("Output"), switchDelay.InputPorts("On"))
            Block.CreateLink(andBlock.OutputPorts("Output"), orBlock.InputPorts("Input2"))
            ' Feeding Next back into LastIn gives lastStatus the previous Input value for its Xor.
            Block.CreateLink(lastStatus.OutputPorts("Next"), lastStatus.InputPorts("LastIn"))
            Block.CreateLink(lastStatus.OutputPorts("Output"), andBlock.InputPorts("Input2"))
            Block.CreateLink(switchLastIn.OutputPorts("Output"), switchDelay.InputPorts("Off"))
            Block.CreateLink(switchLastOut.OutputPorts("Output"), switchLastOut.InputPorts("On"))
            Block.CreateLink(switchLastOut.OutputPorts("Output"), Me.OutputPorts("Output"))
            ' When the timer output is zero, Output takes the result of comparing Input with
            ' inputConstant2, which this code never sets.
            Block.CreateLink(comparison.OutputPorts("Output"), switchLastOut.InputPorts("Off"))
            Block.CreateLink(inputConstant2.OutputPorts("Output"), comparison.InputPorts("Input2"))
            Block.CreateLink(inputConstant3.OutputPorts("Output"), switchTimer.InputPorts("Off"))
            ' RemTime is the timer output while Enable is on, otherwise inputConstant3, divided by
            ' inputConstant4.
            Block.CreateLink(switchTimer.OutputPorts("Output"), remainingTime.InputPorts("Input1"))
            Block.CreateLink(inputConstant4.OutputPorts("Output"), remainingTime.InputPorts("Input2"))
            Block.CreateLink(remainingTime.OutputPorts("Output"), Me.OutputPorts("RemTime"))

            Block.CreateLink(Me.InputPorts("Input"), lastStatus.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("Input"), switchLastIn.InputPorts("Select"))
            Block.CreateLink(Me.InputPorts("Input"), comparison.InputPorts("Input1"))
            ' switchLastIn passes StartDelay while Input is true and StopDelay while it is false.
            Block.CreateLink(Me.InputPorts("StartDelay"), switchLastIn.InputPorts("On"))
            Block.CreateLink(Me.InputPorts("StopDelay"), switchLastIn.InputPorts("Off"))
            Block.CreateLink(Me.InputPorts("Enable"), notBlock.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("Enable"), andBlock.InputPorts("Input1"))
            Block.CreateLink(Me.InputPorts("Enable"), switchTimer.InputPorts("Select"))

            'Set layout
            internalTimer.Bounds = New Rectangle(360, 636, 108, 48)
            internalTimer.Name = "Internal Timer"

            condition.PageSize = New Size(1100, 850)
            condition.Bounds = New Rectangle(648, 120, 144, 60)
            notBlock.Bounds = New Rectangle(336, 240, 96, 48)
            orBlock.Bounds = New Rectangle(492, 336, 96, 60)
            switchDelay.Bounds = New Rectangle(492, 120, 96, 72)
            inputConstant1.Bounds = New Rectangle(408, 144, 48, 12)
            andBlock.Bounds = New Rectangle(336, 348, 96, 60)

            lastStatus.PageSize = New Size(1100, 850)
            lastStatus.Bounds = New Rectangle(132, 444, 144, 60)
            switchLastIn.Bounds = New Rectangle(132, 132, 96, 72)
            switchLastOut.Bounds = New Rectangle(768, 516, 96, 72)
            comparison.Bounds = New Rectangle(612, 528, 96, 60)
            inputConstant2.Bounds = New Rectangle(540, 564, 48, 12)
            inputConstant3.Bounds = New Rectangle(540, 744, 48, 12)
            switchTimer.Bounds = New Rectangle(612, 708, 96, 72)
            ' Starts at 1 and then follows the time-base constant through the property link made
            ' below.
            inputConstant4.SingleValue = CSng(1)
            inputConstant4.Bounds = New Rectangle(696, 744, 48, 12)
            remainingTime.Bounds = New Rectangle(768, 708, 96, 60)

            Me.Shapes.Add(internalTimer)
            Me.Shapes.Add(condition)
            Me.Shapes.Add(notBlock)
            Me.Shapes.Add(orBlock)
            Me.Shapes.Add(switchDelay)
            Me.Shapes.Add(inputConstant1)
            Me.Shapes.Add(andBlock)
            Me.Shapes.Add(lastStatus)
            Me.Shapes.Add(switchLastIn)
            Me.Shapes.Add(switchLastOut)
            Me.Shapes.Add(comparison)
            Me.Shapes.Add(inputConstant2)
            Me.Shapes.Add(inputConstant3)
            Me.Shapes.Add(switchTimer)
            Me.Shapes.Add(inputConstant4)
            Me.Shapes.Add(remainingTime)

            Dim internalTimerDelay As New InternalTimer
            CType(internalTimerDelay, ISelfResourceManageable).ResourceManagementEnabled = False
            ' This timer is linked to the same index as the first one, so it loads the resource
            ' that the outer timer reads.
            Me.InternalTimerIndexProperty.AddLinkedProperty(internalTimerDelay.IndexProperty)
            Dim inputConstant5 As New InternalConstantNumeric
            ' The value link makes inputConstant4 take every value of this constant. The divisor
            ' for RemTime therefore always equals the multiplier applied to the delay.
            Me.m_InternalConstant4 = inputConstant5
            Me.m_InternalConstant4.ValueProperty.AddLinkedProperty(inputConstant4.ValueProperty)
            Dim convertDelay As New Multiply

            ' The Delay times the time-base factor is loaded into the timer. With TimeBase Minute
            ' and StartDelay 2 the timer gets 120, and a later timer value of 90 shows as RemTime
            ' 90 / 60 = 1.5.
            Block.CreateLink(inputConstant5.OutputPorts("Output"), convertDelay.InputPorts("Input2"))
            Block.CreateLink(convertDelay.OutputPorts("Output"), internalTimerDelay.InputPorts("Input"))
            ' The source is the conditional block's exported Delay input, so the multiply runs on
            ' whatever switchDelay supplies.
            Block.CreateLink(condition.InputPorts("Delay"), convertDelay.InputPorts("Input1"))

            internalTimerDelay.Bounds = New Rectangle(444, 192, 108, 48)
            internalTimerDelay.Name = "Internal Timer"
            inputConstant5.SingleValue = CSng(1)
            inputConstant5.Bounds = New Rectangle(204, 228, 48, 12)

            ' Property-definition text for this constant. It declares TimeBase and gives the same
            ' 1, 60 and 3600 mapping that AssignConstantValues applies in code.
            inputConstant5.Description = "Prop:Name=TimeBase;" & Environment.NewLine &
                                        "DefaultValue=Second;" & Environment.NewLine &
                                        "Description=Time base for the delay inputs;" & Environment.NewLine &
                                        "Browsable=True;" & Environment.NewLine &
                                        "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);" & Environment.NewLine &
                                        "LinkType=Conditional;" & Environment.NewLine &
                                        "Condition=" & Environment.NewLine &
                                        "If Me.TimeBase = TimeBase.Second Then" & Environment.NewLine &
                                        "    <varName>.Value = 1" & Environment.NewLine &
                                        "ElseIf Me.TimeBase = TimeBase.Minute Then" & Environment.NewLine &
                                        "    <varName>.Value = 60" & Environment.NewLine &
                                        "ElseIf Me.TimeBase = TimeBase.Hour Then" & Environment.NewLine &
                                        "    <varName>.Value = 3600" & Environment.NewLine &
                                        "End If" & Environment.NewLine
            convertDelay.Bounds = New Rectangle(288, 192, 96, 60)

            ' The timer loader sits inside the conditional block, whose Enabled input comes from
            ' orBlock.
            condition.Shapes.Add(internalTimerDelay)
            condition.Shapes.Add(inputConstant5)
            condition.Shapes.Add(convertDelay)

            Dim xor1 As New [Xor]

            ' Inside lastStatus, the Xor output becomes the exported Output, and Input is passed
            ' straight through to Next.
            Block.CreateLink(xor1.OutputPorts("Output"), lastStatus.OutputPorts("Output"))
            Block.CreateLink(lastStatus.InputPorts("Input"), xor1.InputPorts("Input1"))
            Block.CreateLink(lastStatus.InputPorts("Input"), lastStatus.OutputPorts("Next"))
            Block.CreateLink(lastStatus.InputPorts("LastIn"), xor1.InputPorts("Input2"))
            xor1.Bounds = New Rectangle(252, 192, 96, 60)

            lastStatus.Shapes.Add(xor1)

            ' Constants are set from the current TimeBase. The RemTime format is applied only if
            ' the port has none yet.
            Me.AssignConstantValues()
            Me.AssignTimePortFormats(True)
        End Sub

        Public Overrides Function Clone() As Shape
            ' The new instance builds its own sub-blocks through the public constructor before
            ' properties are copied onto it.
            Dim cloned As New StartStopDelay()
            CopyShapeProperties(cloned)
            Return cloned
        End Function

        ''' <summary>
        ''' Assigns port formats based on the time base.
        ''' </summary>
        ''' <param name="onlyIfNotSet">Default port formats will not be applied if port has one already.</param>
        Private Sub AssignTimePortFormats(ByVal onlyIfNotSet As Boolean)
            ' Output
            Dim remTimePort As ExportedOutputPort = CType(Me.OutputPorts("RemTime"), ExportedOutputPort)
            ' If onlyIfNotSet is True, a format already on the port is kept. If it is False, the
            ' format is replaced. A TimeBase outside the three cases leaves the format as it is.
            If Not remTimePort Is Nothing AndAlso (Not onlyIfNotSet OrElse remTimePort.Format Is Nothing) Then
                Select Case Me.TimeBase
                    Case TimeBase.Second
                        remTimePort.Format = New EngineeringUnitsFormat(EngineeringUnits.Second)
                    Case TimeBase.Minute
                        remTimePort.Format = New EngineeringUnitsFormat(EngineeringUnits.Minute)
                    Case TimeBase.Hour
                        remTimePort.Format = New EngineeringUnitsFormat(EngineeringUnits.Hour)
                    Case Else
                End Select
            End If
        End Sub

        ''' <summary>
        ''' When the time base changes, port formatting & constant values are updated accordingly.
        ''' </summary>
        ''' <param name="prop">The shape property instance.</param>
        ''' <param name="oldValue">The property's old value.</param>
        ''' <param name="newValue">The property's new value.</param>
        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
            ' The constants follow every TimeBase change. The port format is forced only outside
            ' deserialization, so a format restored with the block is not overwritten.
            If prop Is Me.TimeBaseProperty Then
                Me.AssignConstantValues()
                If Not Me.Deserializing Then
                    Me.AssignTimePortFormats(False)
                End If
            End If
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

        Private Sub AssignConstantValues()
            ' Guards calls that arrive before CreateBlocks has set the field, as can happen while
            ' the base restores properties. A TimeBase outside the three cases keeps the previous
            ' factor.
            If Me.m_InternalConstant4 IsNot Nothing Then
                If Me.TimeBase = TimeBase.Second Then
                    Me.m_InternalConstant4.SingleValue = 1
                ElseIf Me.TimeBase = TimeBase.Minute Then
                    Me.m_InternalConstant4.SingleValue = 60
                ElseIf Me.TimeBase = TimeBase.Hour Then
                    Me.m_InternalConstant4.SingleValue = 3600
                End If
            End If
        End Sub
#End Region

#Region "TimeBase"
        <Browsable(False)>
        Public ReadOnly Property TimeBaseProperty() As IntegerProperty
            Get
                Return CType(Me.Properties("TimeBase"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' The time base for the delay input.
        ''' </summary>
        ''' <value></value>
        ''' <returns>The time base for the delay input.</returns>
        ''' <remarks></remarks>
        <DCDescription("StartStopDelay_TimeBase_DescriptionAttribute")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(GetType(TimeBase), "Second")>
        Public Property TimeBase() As TimeBase
            Get
                ' The stored integer is cast to the enum. Writing through the setter raises
                ' OnPropertyChanged, which updates the factor and the RemTime format.
                Return CType(Me.TimeBaseProperty.Value, TimeBase)
            End Get

            Set(ByVal value As TimeBase)
                Me.TimeBaseProperty.Value = value
            End Set
        End Property

#End Region

#Region "Overridden Members"

        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                ' The enum member's description text is shown rather than its raw name or number.
                Return "TimeBase: " & EnumTools.GetEnumMemberDescription(GetType(TimeBase), Me.TimeBase)
            End Get
        End Property
#End Region

    End Class

#End Region

End Namespace
