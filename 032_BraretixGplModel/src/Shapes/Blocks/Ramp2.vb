' Builds a ramp-limiting block as a fixed network of child blocks. The outer layer turns the
' percent and time inputs into an up rate and a negated down rate. An inner composite then moves
' its output toward Input in steps of rate times scaled timer time, and falls back to Input itself
' once a step would pass it. Both constructors must call CreateBlocks, because neither the child
' network nor the field pointing at the time-base scale constant is serialized. TimeBase chooses
' that scale through AssignConstantValues, which runs at the end of CreateBlocks and again
' whenever TimeBase changes.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.[Shared].Tools
Imports Braretix.Gpl.Model.Shapes.Blocks.CompositeBlock

Namespace Shapes.Blocks

    ''' <summary>
    ''' Duplicate of Ramp3 that is used to have the image for ramp block (without 3 as it is Debug only)
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("AdvancedMath")>
    <ContextualHelp(114)>
    Public Class Ramp2

        Inherits CompositeBlock

        Implements ISelfResourceManageable
        Implements IInternalTimerUser

        ''' <summary>
        ''' Holds the inner constant that divides the timer time, so AssignConstantValues can
        ''' rewrite it after construction. It is not serialized, so it stays Nothing until
        ''' CreateBlocks runs again, and AssignConstantValues checks for that.
        ''' </summary>
        <NonSerialized()>
        Private m_InternalConstant2 As InternalConstantNumeric

        ''' <summary>
        ''' The block reports the name "Ramp" and uses the "Ramp" image below, so it appears as a
        ''' plain ramp block.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Ramp"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("Ramp")
        End Function

        ''' <summary>
        ''' Gets the category of the block.
        ''' </summary>
        ''' <value>The category.</value>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        ''' <summary>
        ''' Looks up the InternalTimerIndex entry added in CreateProperties by name, so
        ''' CreateProperties must have run before this is read or the cast will fail.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InternalTimerIndexProperty As LimitedResourceProperty
            Get
                Return DirectCast(Me.Properties("InternalTimerIndex"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes through the linked property. CreateBlocks ties the index property of
        ''' both inner timers to it, so one value here drives both.
        ''' </summary>
        <Browsable(False)>
        Public Property InternalTimerIndex As Integer Implements IInternalTimerUser.InternalTimerIndex
            Get
                Return CInt(InternalTimerIndexProperty.Value)
            End Get
            Set(value As Integer)
                InternalTimerIndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True and is not serialized, so a deserialized block starts with it True
        ''' again.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True
        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Looks up the "TimeBase" entry added in CreateProperties. It is stored as an integer and
        ''' cast to the enum by TimeBase below.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TimeBaseProperty As IntegerProperty
            Get
                Return DirectCast(Me.Properties("TimeBase"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' The integer property starts at 0, which this attribute describes as Second. Setting the
        ''' value raises OnPropertyChanged, which recomputes the scale constant.
        ''' </summary>
        <Description("Time base for the ramp up & down time")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(GetType(TimeBase), "Second")>
        Public Property TimeBase As TimeBase
            Get
                Return CType(TimeBaseProperty.Value, TimeBase)
            End Get
            Set(value As TimeBase)
                TimeBaseProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Shows the enum member's description text instead of its raw number, for example
        ''' "TimeBase: " followed by the description of Minute.
        ''' </summary>
        Public Overrides ReadOnly Property ExtraInformation As String
            Get
                Dim enumType As Type = GetType(TimeBase)
                Dim enumMemberDescription As String = EnumTools.GetEnumMemberDescription(enumType, TimeBase)

                Return "TimeBase: " & enumMemberDescription
            End Get
        End Property

        ''' <summary>
        ''' Width is set only here. The deserialization constructor relies on the restored state for
        ''' its width.
        ''' </summary>
        Public Sub New()
            CreateBlocks()
            Me.Width = 156
        End Sub

        ''' <summary>
        ''' Rebuilds the child network after the base restores its state, because the children and
        ''' m_InternalConstant2 are not serialized.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            CreateBlocks()
        End Sub

        ''' <summary>
        ''' Registers the two backing properties looked up by name in InternalTimerIndexProperty and
        ''' TimeBaseProperty. TimeBase starts at 0.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("InternalTimerIndex", GetType(Braretix.Gpl.Model.Configuration.InternalTimerResource)))
            Me.Properties.Add(New IntegerProperty("TimeBase", 0, 0))
        End Sub

        ''' <summary>
        ''' Outer rates: RampUp% divided by RampUpTm is the up rate. RampDown% divided by
        ''' RampDownTm, multiplied by the constant -1, is the down rate. For example, 10 and 2 give
        ''' 5, while 10 and 5 give -2. Both rates feed rampUnitBlock together with Input, Enable and
        ''' its own output as OutFb.
        ''' </summary>
        Public Sub CreateBlocks()
            PageSize = New Size(1100, 850)

            Dim castingBottom = New Divide()
            Dim scalingRampUp = New Divide()
            Dim rampUnitBlock = New SimpleCompositeBlock()
            Dim constantOne = New InternalConstantNumeric()
            Dim scaleDownRamp = New Multiply()

            CreateExportedInput("Input", PortType.Numeric, New Point(120, 228))
            CreateExportedInput("RampUp%", PortType.Numeric, New Point(120, 276))
            CreateExportedInput("RampUpTm", PortType.Numeric, New Point(120, 300))
            CreateExportedInput("RampDown%", PortType.Numeric, New Point(120, 360))
            CreateExportedInput("RampDownTm", PortType.Numeric, New Point(120, 384))
            CreateExportedInput("Enable", PortType.Numeric, New Point(120, 456))
            CreateExportedOutput("Output", PortType.Numeric, New Point(960, 336))

            rampUnitBlock.CreateExportedInput("Input", PortType.Numeric, New Point(24, 372))
            rampUnitBlock.CreateExportedInput("RampUp", PortType.Numeric, New Point(24, 156))
            rampUnitBlock.CreateExportedInput("RampDown", PortType.Numeric, New Point(24, 204))
            rampUnitBlock.CreateExportedInput("Enable", PortType.Numeric, New Point(24, 444))
            ' OutFb receives rampUnitBlock's own output through the link made below, so the inner
            ' logic can compare the last output with Input.
            rampUnitBlock.CreateExportedInput("OutFb", PortType.Numeric, New Point(24, 480))
            rampUnitBlock.CreateExportedOutput("Output", PortType.Numeric, New Point(984, 288))

            Block.CreateLink(castingBottom.OutputPorts("Output"), scaleDownRamp.InputPorts("Input1"))
            Block.CreateLink(scalingRampUp.OutputPorts("Output"), rampUnitBlock.InputPorts("RampUp"))
            Block.CreateLink(rampUnitBlock.OutputPorts("Output"), OutputPorts("Output"))
            ' Feeds the output back into the same composite. This loop is what lets each step
            ' build on the previous output.
            Block.CreateLink(rampUnitBlock.OutputPorts("Output"), rampUnitBlock.InputPorts("OutFb"))
            Block.CreateLink(constantOne.OutputPorts("Output"), scaleDownRamp.InputPorts("Input2"))
            Block.CreateLink(scaleDownRamp.OutputPorts("Output"), rampUnitBlock.InputPorts("RampDown"))
            Block.CreateLink(InputPorts("Input"), rampUnitBlock.InputPorts("Input"))
            Block.CreateLink(InputPorts("RampUp%"), scalingRampUp.InputPorts("Input1"))
            Block.CreateLink(InputPorts("RampUpTm"), scalingRampUp.InputPorts("Input2"))
            Block.CreateLink(InputPorts("RampDown%"), castingBottom.InputPorts("Input1"))
            Block.CreateLink(InputPorts("RampDownTm"), castingBottom.InputPorts("Input2"))
            Block.CreateLink(InputPorts("Enable"), rampUnitBlock.InputPorts("Enable"))

            castingBottom.Bounds = New Rectangle(276, 348, 96, 60)
            scalingRampUp.Bounds = New Rectangle(324, 264, 96, 60)
            rampUnitBlock.PageSize = New Size(1100, 850)
            rampUnitBlock.Bounds = New Rectangle(636, 312, 156, 96)
            ' The -1 turns the positive down rate into a negative step size, so adding it to the
            ' held value lowers the output.
            constantOne.SingleValue = -1.0F
            constantOne.Bounds = New Rectangle(276, 420, 96, 12)
            scaleDownRamp.Bounds = New Rectangle(408, 348, 96, 60)

            Shapes.Add(castingBottom)
            Shapes.Add(scalingRampUp)
            Shapes.Add(rampUnitBlock)
            Shapes.Add(constantOne)
            Shapes.Add(scaleDownRamp)

            'composite inside of composite (1)
            Dim rampUp = New Switch()
            Dim rampDown = New Switch()
            Dim detectionDownToUps = New GreaterThan()
            Dim timerDuration = New InternalTimer()
            ' The inner timer does not manage its own index. It takes the index from the outer
            ' InternalTimerIndex through the linked property on the next line.
            DirectCast(timerDuration, ISelfResourceManageable).ResourceManagementEnabled = False
            InternalTimerIndexProperty.AddLinkedProperty(timerDuration.IndexProperty)
            Dim timeRemaining = New Subtract()
            Dim durationValue = New InternalConstantNumeric()
            Dim conditionalEnableCycle = New SimpleConditionalBlock()
            Dim apiRampDownWait = New Multiply()
            Dim rampDownTimeToWait = New Add()
            Dim notEnable = New [Not]()
            Dim resetRampDowns = New [Or]()
            Dim rampBelowZero = New [Xor]()
            Dim mustStayDown = New [And]()
            Dim detectionValAbove0 = New GreaterThan()
            Dim equalInput As Equal = New Equal()
            Dim risingFallingEdgeTimerDone = New RisingFallingEdge()
            Dim timerRemainSwitch = New Switch()
            Dim getScale = New InternalConstantNumeric()
            ' Keeps a reference to the scale constant, so a later TimeBase change can update it
            ' without searching the shapes.
            m_InternalConstant2 = getScale
            Dim computeTimeWait = New Divide()

            conditionalEnableCycle.CreateExportedInput("Input", PortType.Numeric, New Point(60, 288))
            conditionalEnableCycle.CreateExportedOutput("MemIn", PortType.Numeric, New Point(936, 288))

            Block.CreateLink(rampUp.OutputPorts("Output"), apiRampDownWait.InputPorts("Input2"))
            Block.CreateLink(rampDown.OutputPorts("Output"), rampUnitBlock.OutputPorts("Output"))
            Block.CreateLink(detectionDownToUps.OutputPorts("Output"), rampUp.InputPorts("Select"))
            ' Input greater than OutFb means the block is ramping up. This feeds the rate
            ' selection, one side of the overshoot test and the edge detector.
            Block.CreateLink(detectionDownToUps.OutputPorts("Output"), rampBelowZero.InputPorts("Input2"))
            Block.CreateLink(detectionDownToUps.OutputPorts("Output"), risingFallingEdgeTimerDone.InputPorts("Input"))

            Block.CreateLink(timerDuration.OutputPorts("Output"), timeRemaining.InputPorts("Input2"))
            Block.CreateLink(timeRemaining.OutputPorts("Output"), computeTimeWait.InputPorts("Input1"))
            Block.CreateLink(durationValue.OutputPorts("Output"), timeRemaining.InputPorts("Input1"))
            Block.CreateLink(conditionalEnableCycle.OutputPorts("MemIn"), rampDownTimeToWait.InputPorts("Input2"))
            ' When the reset condition holds, timerRemainSwitch passes the held value unchanged.
            ' Otherwise it passes held value plus rate times scaled time.
            Block.CreateLink(conditionalEnableCycle.OutputPorts("MemIn"), timerRemainSwitch.InputPorts("On"))
            Block.CreateLink(apiRampDownWait.OutputPorts("Output"), rampDownTimeToWait.InputPorts("Input1"))
            Block.CreateLink(rampDownTimeToWait.OutputPorts("Output"), timerRemainSwitch.InputPorts("Off"))

            ' Resets happen when Enable is off, when the output already equals Input, or on an
            ' edge of the up/down direction signal. Any one of the three is enough.
            Block.CreateLink(notEnable.OutputPorts("Output"), resetRampDowns.InputPorts("Input3"))
            Block.CreateLink(resetRampDowns.OutputPorts("Output"), conditionalEnableCycle.InputPorts("Enabled"))
            Block.CreateLink(resetRampDowns.OutputPorts("Output"), timerRemainSwitch.InputPorts("Select"))
            ' The Xor is true while the candidate is still on the near side of Input. For example,
            ' when ramping up the candidate must not exceed Input, and when ramping down it must
            ' still exceed Input. That result is then combined with Enable.
            Block.CreateLink(rampBelowZero.OutputPorts("Output"), mustStayDown.InputPorts("Input1"))
            Block.CreateLink(mustStayDown.OutputPorts("Output"), rampDown.InputPorts("Select"))
            Block.CreateLink(detectionValAbove0.OutputPorts("Output"), rampBelowZero.InputPorts("Input1"))
            Block.CreateLink(equalInput.OutputPorts("Output"), resetRampDowns.InputPorts("Input2"))
            Block.CreateLink(risingFallingEdgeTimerDone.OutputPorts("Output"), resetRampDowns.InputPorts("Input1"))
            Block.CreateLink(timerRemainSwitch.OutputPorts("Output"), rampDown.InputPorts("On"))
            Block.CreateLink(timerRemainSwitch.OutputPorts("Output"), detectionValAbove0.InputPorts("Input1"))
            Block.CreateLink(getScale.OutputPorts("Output"), computeTimeWait.InputPorts("Input2"))
            Block.CreateLink(computeTimeWait.OutputPorts("Output"), apiRampDownWait.InputPorts("Input1"))

            'blocks that belong to the main composite
            Block.CreateLink(rampUnitBlock.InputPorts("Input"), rampDown.InputPorts("Off")) 'don't set to default when previous value is bigger than last input set(orignal value)
            Block.CreateLink(rampUnitBlock.InputPorts("Input"), detectionDownToUps.InputPorts("Input1")) 'update rampDown switch
            Block.CreateLink(rampUnitBlock.InputPorts("Input"), detectionValAbove0.InputPorts("Input2"))
            Block.CreateLink(rampUnitBlock.InputPorts("Input"), equalInput.InputPorts("Input1"))
            Block.CreateLink(rampUnitBlock.InputPorts("RampUp"), rampUp.InputPorts("On"))
            Block.CreateLink(rampUnitBlock.InputPorts("RampDown"), rampUp.InputPorts("Off"))
            Block.CreateLink(rampUnitBlock.InputPorts("Enable"), notEnable.InputPorts("Input")) 'reset rampDownVal
            Block.CreateLink(rampUnitBlock.InputPorts("Enable"), mustStayDown.InputPorts("Input2")) 'latch rampDownVal when reach 0
            Block.CreateLink(rampUnitBlock.InputPorts("OutFb"), detectionDownToUps.InputPorts("Input2")) 'update rampDown switch
            Block.CreateLink(rampUnitBlock.InputPorts("OutFb"), equalInput.InputPorts("Input2")) 'check when we reach target
            Block.CreateLink(rampUnitBlock.InputPorts("OutFb"), conditionalEnableCycle.InputPorts("Input")) 'to reset when crossing by 0 rampDownTmVal

            rampUp.Bounds = New Rectangle(348, 132, 84, 72)
            rampDown.Bounds = New Rectangle(876, 264, 84, 72)
            detectionDownToUps.Bounds = New Rectangle(180, 516, 120, 60)
            timerDuration.Bounds = New Rectangle(60, 72, 108, 48)
            timerDuration.Name = "Ramp"
            timeRemaining.Bounds = New Rectangle(204, 24, 96, 60)
            ' The same fixed value is used for both durationValue and constantValueToLatch. The
            ' timer output is subtracted from it before scaling.
            durationValue.SingleValue = 8388608.0F
            durationValue.Bounds = New Rectangle(72, 48, 96, 12)
            conditionalEnableCycle.PageSize = New Size(1100, 850)
            conditionalEnableCycle.Bounds = New Rectangle(348, 228, 156, 60)
            apiRampDownWait.Bounds = New Rectangle(468, 120, 96, 60)
            rampDownTimeToWait.Bounds = New Rectangle(600, 120, 96, 60)
            notEnable.Bounds = New Rectangle(180, 684, 96, 48)
            resetRampDowns.Bounds = New Rectangle(492, 588, 96, 72)
            rampBelowZero.Bounds = New Rectangle(540, 372, 96, 60)
            mustStayDown.Bounds = New Rectangle(708, 408, 96, 60)
            detectionValAbove0.Bounds = New Rectangle(384, 336, 120, 60)
            equalInput.Bounds = New Rectangle(180, 600, 120, 60)
            risingFallingEdgeTimerDone.PageSize = New Size(1100, 850)
            risingFallingEdgeTimerDone.Bounds = New Rectangle(336, 516, 96, 48)
            timerRemainSwitch.Bounds = New Rectangle(732, 144, 96, 72)
            ' The value starts at 1 for Second and is overwritten by AssignConstantValues at the
            ' end of CreateBlocks. The Description text lists the same 1/60/3600 choice in the
            ' model's property-spec form.
            getScale.SingleValue = 1.0F
            getScale.Bounds = New Rectangle(252, 96, 48, 12)
            getScale.Description = String.Concat("Prop:Name=TimeBase;", Environment.NewLine, "DefaultValue=Second;", Environment.NewLine, "Description=Time base for the ramp up & down time;", Environment.NewLine, "Browsable=True;", Environment.NewLine, "DataType=Enum:TimeBase(Second:0, Minute:1, Hour:2);", Environment.NewLine, "LinkType=Conditional;", Environment.NewLine, "Condition=", Environment.NewLine, "If Me.TimeBase = TimeBase.Second Then", Environment.NewLine, "<varName>.Value = 1", Environment.NewLine, "ElseIf Me.TimeBase = TimeBase.Minute Then", Environment.NewLine, "<varName>.Value = 60", Environment.NewLine, "ElseIf Me.TimeBase = TimeBase.Hour Then", Environment.NewLine, "<varName>.Value = 3600", Environment.NewLine, "End If", Environment.NewLine)
            computeTimeWait.Bounds = New Rectangle(336, 24, 96, 60)

            rampUnitBlock.Shapes.Add(rampUp)
            rampUnitBlock.Shapes.Add(rampDown)
            rampUnitBlock.Shapes.Add(detectionDownToUps)
            rampUnitBlock.Shapes.Add(timerDuration)
            rampUnitBlock.Shapes.Add(timeRemaining)
            rampUnitBlock.Shapes.Add(durationValue)
            rampUnitBlock.Shapes.Add(conditionalEnableCycle)
            rampUnitBlock.Shapes.Add(apiRampDownWait)
            rampUnitBlock.Shapes.Add(rampDownTimeToWait)
            rampUnitBlock.Shapes.Add(notEnable)
            rampUnitBlock.Shapes.Add(resetRampDowns)
            rampUnitBlock.Shapes.Add(rampBelowZero)
            rampUnitBlock.Shapes.Add(mustStayDown)
            rampUnitBlock.Shapes.Add(detectionValAbove0)
            rampUnitBlock.Shapes.Add(equalInput)
            rampUnitBlock.Shapes.Add(risingFallingEdgeTimerDone)
            rampUnitBlock.Shapes.Add(timerRemainSwitch)
            rampUnitBlock.Shapes.Add(getScale)
            rampUnitBlock.Shapes.Add(computeTimeWait)

            ' A second timer sits inside conditionalEnableCycle, fed by its own constant. Like the
            ' first, it defers its index to the outer property and is named "Ramp".
            Dim timerRisingBlock = New InternalTimer()
            DirectCast(timerRisingBlock, ISelfResourceManageable).ResourceManagementEnabled = False
            InternalTimerIndexProperty.AddLinkedProperty(timerRisingBlock.IndexProperty)
            Dim constantValueToLatch = New InternalConstantNumeric()

            'connect blocks
            Block.CreateLink(constantValueToLatch.OutputPorts("Output"), timerRisingBlock.InputPorts("Input"))
            ' Wires the composite's Input straight through to MemIn, so MemIn carries the fed-back
            ' output into the step sum and into the switch's On input.
            Block.CreateLink(conditionalEnableCycle.InputPorts("Input"), conditionalEnableCycle.OutputPorts("MemIn"))

            'change properties
            timerRisingBlock.Bounds = New Rectangle(504, 228, 108, 48)
            timerRisingBlock.Name = "Ramp"
            constantValueToLatch.SingleValue = 8388608.0F
            constantValueToLatch.Bounds = New Rectangle(336, 252, 96, 12)

            'create group
            conditionalEnableCycle.Shapes.Add(timerRisingBlock)
            conditionalEnableCycle.Shapes.Add(constantValueToLatch)

            ' Must run after getScale has been stored in m_InternalConstant2, or the scale would
            ' keep its initial 1.
            AssignConstantValues()
        End Sub

        ''' <summary>
        ''' The copy builds its own child network in its constructor. Only the shape properties are
        ''' copied onto it, not the child blocks.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim copie As New Ramp2
            CopyShapeProperties(copie)
            Return copie
        End Function

        ''' <summary>
        ''' Recomputes the scale before the base handling runs, so anything reacting to the change
        ''' already sees the new value.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
            If prop Is TimeBaseProperty Then
                AssignConstantValues()
            End If
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

        ''' <summary>
        ''' Maps TimeBase to seconds per unit: Second gives 1, Minute gives 60 and Hour gives 3600.
        ''' So a rate given per minute with a time in seconds is divided by 60. Any other enum value
        ''' leaves the constant unchanged, and nothing happens before CreateBlocks has set the
        ''' field.
        ''' </summary>
        Private Sub AssignConstantValues()
            If m_InternalConstant2 IsNot Nothing Then
                If TimeBase = TimeBase.Second Then
                    m_InternalConstant2.SingleValue = 1.0F
                ElseIf TimeBase = TimeBase.Minute Then
                    m_InternalConstant2.SingleValue = 60.0F
                ElseIf TimeBase = TimeBase.Hour Then
                    m_InternalConstant2.SingleValue = 3600.0F
                End If
            End If
        End Sub

    End Class

End Namespace
