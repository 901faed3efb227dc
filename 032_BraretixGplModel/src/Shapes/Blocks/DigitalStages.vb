' Builds a composite block that turns one numeric input, gated by an Enable input, into two to
' four boolean stage outputs. The NumberOfStages property, limited to 2 to 4, decides which
' internal network CreateBlocks wires up. For two stages that network is two independent
' hysteresis blocks. For three and four stages it is a stage counter kept inside a
' SimpleConditionalBlock, which steps up or down when the input crosses thresholds chosen by the
' current count. Both constructors build the network, and OnPropertyChanged tears it down and
' rebuilds it when the stage count changes, saving and restoring block state around the rebuild.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports RALNEZO.Shared.v1

Namespace Shapes.Blocks

    <Serializable()>
    <ContextualHelp(121)>
    Public Class DigitalStages
        Inherits CompositeBlock

#Region "CTors"
        ''' <summary>
        ''' Builds the network for the default stage count and then marks every exported output as
        ''' boolean. Each output is produced by a hysteresis block or a greater-or-equal comparison,
        ''' but it is created with PortType.Numeric.
        ''' </summary>
        Public Sub New()
            CreateBlocks()

            'Change the type of the output port to boolean as the content.
            For Each port As IOutputPort In Me.OutputPorts
                port.Format = New BooleanFormat()
            Next
        End Sub

        ''' <summary>
        ''' Constructor for deserialization.
        ''' </summary>
        ''' <param name="info">Information on what was serialized.</param>
        ''' <param name="context">The streaming context.</param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' The internal network is not serialized as such; it is rebuilt here from whatever
            ' NumberOfStages value the base constructor has put in place, so this call must come
            ' after MyBase.New.
            CreateBlocks()
        End Sub
#End Region

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Digital Stages"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("MultiStagesDigital")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

#Region "Properties"
        Protected Overrides Sub CreateProperties()
            ' Registers the only property this block adds; NumberOfStagesProperty looks it up by
            ' the same name string, so the two must stay identical.
            Properties.Add(New IntegerProperty("NumberOfStages", 2, 2))
        End Sub

        <Browsable(False)>
        Private ReadOnly Property NumberOfStagesProperty() As IntegerProperty
            Get
                ' The cast assumes the entry registered in CreateProperties is still an
                ' IntegerProperty under this name.
                Return CType(Properties("NumberOfStages"), IntegerProperty)
            End Get
        End Property

        <DCDescription("General_NumberOfStages_DescriptionAttribute")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue(2)>
        Public Property NumberOfStages() As Integer
            Get
                Return NumberOfStagesProperty.Value
            End Get
            Set(ByVal value As Integer)
                ' Only 2, 3 and 4 pass, matching the three cases CreateBlocks can build; a value
                ' such as 5 throws before the stored value is touched, so the current network is
                ' left as it is.
                If value < 2 Or value > 4 Then Throw New System.ArgumentException(My.Resources.Model_Strings.DigitalStages_NumberOfStages_NumberAccepted)
                NumberOfStagesProperty.Value = value
            End Set
        End Property
#End Region

        Public Overrides ReadOnly Property Version() As String
            Get
                Return "2"
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the whole internal network for the current stage count. The exported Input and
        ''' Enable ports are created only when no Input port exists yet, so a rebuild keeps them.
        ''' Every internal shape and every output port is discarded and recreated by the matching
        ''' CreateBlocksForNStages method.
        ''' </summary>
        Private Sub CreateBlocks()

            ' If the NumberOfStages property is not properly set return.
            ' This situation can happen when mathematical blocks are converted to
            ' composite blocks.
            If NumberOfStages < 2 Then
                ' Falls back to the minimum of two stages but builds nothing on this pass, so the
                ' block has no internal shapes until CreateBlocks runs again.
                NumberOfStagesProperty.Value = 2
                Return
            End If

            If InputPorts("Input") Is Nothing Then
                Me.CreateExportedInput("Input", PortType.Numeric, New Point(60, 90))
                Me.CreateExportedInput("Enable", PortType.Numeric, New Point(30, 130))
            End If

            ' Remove all blocks.
            Shapes.Clear()
            ' Output ports are cleared together with the shapes because each stage count exposes a
            ' different set of outputs, Output1 and Output2 for two stages up to Output1 to
            ' Output4 for four.
            OutputPorts.Clear()

            ' Recreate the block network depending on the number of stages.
            Select Case NumberOfStages
                Case 2
                    ' Each builder creates its own output ports first, so they exist before it
                    ' links anything to them.
                    CreateBlocksFor2Stages()

                Case 3
                    CreateBlocksFor3Stages()

                Case 4
                    CreateBlocksFor4Stages()
            End Select

        End Sub


        ''' <summary>
        ''' Wires two independent hysteresis blocks fed by the same gated value. The Enable port
        ''' drives switch2's Select and picks between the external Input (On) and the constant c2_0
        ''' (Off). Output1 comes from the hysteresis whose SwitchOn and SwitchOff inputs are fed 40
        ''' and 10, Output2 from the one fed 90 and 60. Unlike the three- and four-stage networks,
        ''' there is no shared counter here.
        ''' </summary>
        Private Sub CreateBlocksFor2Stages()
            ' ***********************
            ' Stage 1
            ' ***********************
            ' Create the different blocks used by stage 1.
            Dim hysteresis2_1 As New Hysteresis()
            Dim c2_40 As New InternalConstantNumeric()
            Dim c2_10 As New InternalConstantNumeric()
            ' *************************
            ' Stage 2
            ' *************************
            ' Create the different blocks used when having a stage 2 (hysteresis2).
            Dim hysteresis2_2 As New Hysteresis()
            Dim c2_90 As New InternalConstantNumeric()
            Dim c2_60 As New InternalConstantNumeric()
            Dim switch2 As New [Switch]()
            Dim c2_0 As New InternalConstantNumeric()

            ' Create the exposed output ports.
            CreateExportedOutput("Output1", PortType.Numeric, New Point(650, 170))
            ' Both exported outputs must exist before the links below, which look them up by name
            ' in Me.OutputPorts.
            CreateExportedOutput("Output2", PortType.Numeric, New Point(690, 340))

            ' ******************************
            ' Link the different blocks
            ' ******************************
            Block.CreateLink(hysteresis2_1.OutputPorts("Output"), Me.OutputPorts("Output1"))
            Block.CreateLink(c2_40.OutputPorts("Output"), hysteresis2_1.InputPorts("SwitchOn"))
            Block.CreateLink(c2_10.OutputPorts("Output"), hysteresis2_1.InputPorts("SwitchOff"))
            Block.CreateLink(hysteresis2_2.OutputPorts("Output"), Me.OutputPorts("Output2"))
            Block.CreateLink(c2_90.OutputPorts("Output"), hysteresis2_2.InputPorts("SwitchOn"))
            Block.CreateLink(c2_60.OutputPorts("Output"), hysteresis2_2.InputPorts("SwitchOff"))
            ' The switched signal fans out to both hysteresis inputs, so both stages evaluate the
            ' same value against their own pair of constants.
            Block.CreateLink(switch2.OutputPorts("Output"), hysteresis2_1.InputPorts("Input"))
            Block.CreateLink(switch2.OutputPorts("Output"), hysteresis2_2.InputPorts("Input"))
            Block.CreateLink(c2_0.OutputPorts("Output"), switch2.InputPorts("Off"))
            Block.CreateLink(Me.InputPorts("Input"), switch2.InputPorts("On"))
            Block.CreateLink(Me.InputPorts("Enable"), switch2.InputPorts("Select"))
            ' *****************************
            ' Set the base size of the different block.
            ' *****************************
            hysteresis2_1.Bounds = New Rectangle(390, 140, 132, 84)
            c2_40.Bounds = New Rectangle(50, 170, 30, 18)
            c2_40.SingleValue = 40
            c2_10.Bounds = New Rectangle(40, 200, 30, 18)
            c2_10.SingleValue = 10
            hysteresis2_2.Bounds = New Rectangle(390, 320, 134, 84)
            c2_90.Bounds = New Rectangle(70, 370, 30, 18)
            c2_90.SingleValue = 90
            c2_60.Bounds = New Rectangle(70, 450, 30, 18)
            c2_60.SingleValue = 60
            switch2.Bounds = New Rectangle(190, 60, 100, 84)
            ' c2_0 keeps its default SingleValue; it is the value both hysteresis blocks receive
            ' whenever Enable selects the Off input.
            c2_0.Bounds = New Rectangle(50, 100, 30, 18)
            ' ****************************
            ' Add these objects to the area.
            ' ****************************
            Me.Shapes.Add(hysteresis2_1)
            Me.Shapes.Add(c2_40)
            Me.Shapes.Add(c2_10)
            Me.Shapes.Add(hysteresis2_2)
            Me.Shapes.Add(c2_90)
            Me.Shapes.Add(c2_60)
            Me.Shapes.Add(switch2)
            Me.Shapes.Add(c2_0)
        End Sub

        ''' <summary>
        ''' Builds a stage counter instead of separate hysteresis blocks. The gated input passes
        ''' through inputLimit (High fed 100) and is compared against two thresholds picked from
        ''' multiplexers by the current count: select_stage2 supplies the step-up threshold and
        ''' select_stage3 the step-down threshold. When either comparison holds, the Or enables
        ''' doActsOnStage2, whose inner network adds +1 or -1 to the count and bounds it with a High
        ''' of 3. Each OutputN is then the result of count &gt;= N.
        ''' </summary>
        Private Sub CreateBlocksFor3Stages()
            ' Stage 1
            Dim c3_26_66 As New InternalConstantNumeric()
            Dim c3_60 As New InternalConstantNumeric()
            Dim c3_40 As New InternalConstantNumeric()
            Dim gEnableStage2 As New GreaterOrEqual()
            Dim lessENable_3_2 As New LessOrEqual()
            Dim c3_6_66 As New InternalConstantNumeric()
            Dim oRStage_2_3 As New [Or]()
            Dim doActsOnStage2 As New SimpleConditionalBlock()
            Dim gGreater_Stage2 As New GreaterOrEqual()
            Dim c3_1 As New InternalConstantNumeric()
            Dim g3_3more As New GreaterOrEqual()
            Dim c3_2 As New InternalConstantNumeric()
            Dim select_stage2 As New Multiplexer()
            Dim select_stage3 As New Multiplexer()
            Dim c3_93_33 As New InternalConstantNumeric()
            Dim c3_neg10 As New InternalConstantNumeric()
            Dim inputLimit As New Limit()
            Dim c3_100 As New InternalConstantNumeric()
            Dim c3_0 As New InternalConstantNumeric()
            Dim c3_73 As New InternalConstantNumeric()
            Dim c3_200 As New InternalConstantNumeric()
            Dim c3_3 As New InternalConstantNumeric()
            Dim g3_3as As New GreaterOrEqual()
            Dim enableSwitch As New [Switch]()
            Dim c0_3 As New InternalConstantNumeric()

            ' Create the exposed output ports.
            CreateExportedOutput("Output1", PortType.Numeric, New Point(820, 730))
            CreateExportedOutput("Output2", PortType.Numeric, New Point(830, 830))
            CreateExportedOutput("Output3", PortType.Numeric, New Point(820, 910))
            ' The conditional block gets its own exported DoOn input and Output here, so outer
            ' blocks can link to them and its inner network, built at the end of this method, can
            ' use them.
            doActsOnStage2.CreateExportedInput("DoOn", PortType.Numeric, New Point(40, 300))
            doActsOnStage2.CreateExportedOutput("Output", PortType.Numeric, New Point(880, 150))


            '****************************
            ' LInk the different blocks
            '****************************
            Block.CreateLink(c3_26_66.OutputPorts("Output"), select_stage2.InputPorts("Input0"))
            Block.CreateLink(c3_60.OutputPorts("Output"), select_stage2.InputPorts("Input1"))
            ' select_stage3 gives the step-down threshold: Input0 to Input3 are -10, 6.66, 40 and
            ' 73.33 (from c3_neg10, c3_6_66, c3_40 and c3_73) for counts 0 to 3.
            Block.CreateLink(c3_40.OutputPorts("Output"), select_stage3.InputPorts("Input2"))
            Block.CreateLink(gEnableStage2.OutputPorts("Output"), oRStage_2_3.InputPorts("Input1"))
            ' gEnableStage2 feeds both the Or and DoOn, so DoOn is true only for a step up. When
            ' only lessENable_3_2 fires, Enabled is true but DoOn stays false, and the inner
            ' multiplexer picks -1.
            Block.CreateLink(gEnableStage2.OutputPorts("Output"), doActsOnStage2.InputPorts("DoOn"))
            Block.CreateLink(lessENable_3_2.OutputPorts("Output"), oRStage_2_3.InputPorts("Input2"))
            Block.CreateLink(c3_6_66.OutputPorts("Output"), select_stage3.InputPorts("Input1"))
            ' Enabled is the Or of the two comparisons, so an input lying strictly between the two
            ' current thresholds enables nothing.
            Block.CreateLink(oRStage_2_3.OutputPorts("Output"), doActsOnStage2.InputPorts("Enabled"))

            ' The count fans out to the stage comparisons and to both threshold multiplexers,
            ' closing the loop so that each change of count moves the thresholds. Example: count 0
            ' and input 30 gives 30 >= 26.66, so DoOn is true and the count becomes 1. The
            ' thresholds then become 60 up and 6.66 down, and an input held at 30 meets neither,
            ' so Enabled goes false.
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), gGreater_Stage2.InputPorts("Input1"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), g3_3more.InputPorts("Input1"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), select_stage2.InputPorts("Select"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), select_stage3.InputPorts("Select"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), g3_3as.InputPorts("Input1"))

            ' Output1 is count >= 1, Output2 is count >= 2 and Output3 is count >= 3; for count 2,
            ' Output1 and Output2 are true and Output3 is false.
            Block.CreateLink(gGreater_Stage2.OutputPorts("Output"), Me.OutputPorts("Output1"))
            Block.CreateLink(c3_1.OutputPorts("Output"), gGreater_Stage2.InputPorts("Input2"))
            Block.CreateLink(g3_3more.OutputPorts("Output"), Me.OutputPorts("Output2"))
            Block.CreateLink(c3_2.OutputPorts("Output"), g3_3more.InputPorts("Input2"))
            Block.CreateLink(select_stage2.OutputPorts("Output"), gEnableStage2.InputPorts("Input2"))
            Block.CreateLink(select_stage3.OutputPorts("Output"), lessENable_3_2.InputPorts("Input2"))
            Block.CreateLink(c3_93_33.OutputPorts("Output"), select_stage2.InputPorts("Input2"))
            Block.CreateLink(c3_neg10.OutputPorts("Output"), select_stage3.InputPorts("Input0"))
            Block.CreateLink(inputLimit.OutputPorts("Output"), gEnableStage2.InputPorts("Input1"))
            Block.CreateLink(inputLimit.OutputPorts("Output"), lessENable_3_2.InputPorts("Input1"))
            Block.CreateLink(c3_100.OutputPorts("Output"), inputLimit.InputPorts("High"))
            Block.CreateLink(c3_0.OutputPorts("Output"), inputLimit.InputPorts("Low"))
            Block.CreateLink(c3_73.OutputPorts("Output"), select_stage3.InputPorts("Input3"))
            Block.CreateLink(c3_200.OutputPorts("Output"), select_stage2.InputPorts("Input3"))
            Block.CreateLink(c3_3.OutputPorts("Output"), g3_3as.InputPorts("Input2"))
            Block.CreateLink(g3_3as.OutputPorts("Output"), Me.OutputPorts("Output3"))
            ' The external input reaches the comparisons only through enableSwitch and then
            ' inputLimit. When Enable selects Off, the constant c0_3 replaces the external input.
            Block.CreateLink(enableSwitch.OutputPorts("Output"), inputLimit.InputPorts("Input"))
            Block.CreateLink(c0_3.OutputPorts("Output"), enableSwitch.InputPorts("Off"))
            Block.CreateLink(Me.InputPorts("Input"), enableSwitch.InputPorts("On"))
            Block.CreateLink(Me.InputPorts("Enable"), enableSwitch.InputPorts("Select"))


            '********************** SET BOUNDS *****************************
            c3_26_66.Bounds = New Rectangle(30, 370, 30, 18)
            c3_26_66.SingleValue = 26.66
            c3_60.Bounds = New Rectangle(30, 390, 30, 18)
            c3_60.SingleValue = 60
            c3_40.Bounds = New Rectangle(70, 770, 30, 18)
            c3_40.SingleValue = 40
            gEnableStage2.Bounds = New Rectangle(410, 130, 100, 67)
            lessENable_3_2.Bounds = New Rectangle(320, 700, 100, 67)
            c3_6_66.Bounds = New Rectangle(70, 750, 30, 18)
            c3_6_66.SingleValue = 6.66
            oRStage_2_3.Bounds = New Rectangle(610, 260, 100, 67)
            doActsOnStage2.Bounds = New Rectangle(790, 350, 144, 67)
            gGreater_Stage2.Bounds = New Rectangle(670, 710, 100, 67)
            c3_1.Bounds = New Rectangle(560, 750, 30, 18)
            c3_1.SingleValue = 1
            g3_3more.Bounds = New Rectangle(670, 800, 100, 67)
            c3_2.Bounds = New Rectangle(570, 840, 30, 18)
            c3_2.SingleValue = 2
            select_stage2.Bounds = New Rectangle(140, 350, 100, 220)
            select_stage3.Bounds = New Rectangle(130, 710, 100, 220)
            c3_93_33.Bounds = New Rectangle(30, 410, 30, 18)
            c3_93_33.SingleValue = 93.33
            c3_neg10.Bounds = New Rectangle(70, 730, 30, 18)
            c3_neg10.SingleValue = -10
            inputLimit.Bounds = New Rectangle(140, 210, 100, 84)
            c3_100.Bounds = New Rectangle(60, 260, 30, 18)
            c3_100.SingleValue = 100
            ' c3_0 feeds inputLimit's Low and, like c0_3 below, keeps its default SingleValue.
            c3_0.Bounds = New Rectangle(60, 290, 30, 18)
            c3_73.Bounds = New Rectangle(70, 790, 30, 18)
            ' The variable is named c3_73 but holds 73.33, the step-down threshold used at count
            ' 3.
            c3_73.SingleValue = 73.33
            c3_200.Bounds = New Rectangle(30, 430, 30, 18)
            c3_200.SingleValue = 200
            c3_3.Bounds = New Rectangle(570, 940, 30, 18)
            c3_3.SingleValue = 3
            g3_3as.Bounds = New Rectangle(670, 890, 100, 67)
            enableSwitch.Bounds = New Rectangle(170, 80, 100, 84)
            c0_3.Bounds = New Rectangle(50, 110, 30, 18)


            Me.Shapes.Add(c3_26_66)
            Me.Shapes.Add(c3_60)
            Me.Shapes.Add(c3_40)
            Me.Shapes.Add(gEnableStage2)
            Me.Shapes.Add(lessENable_3_2)
            Me.Shapes.Add(c3_6_66)
            Me.Shapes.Add(oRStage_2_3)
            Me.Shapes.Add(doActsOnStage2)
            Me.Shapes.Add(gGreater_Stage2)
            Me.Shapes.Add(c3_1)
            Me.Shapes.Add(g3_3more)
            Me.Shapes.Add(c3_2)
            Me.Shapes.Add(select_stage2)
            Me.Shapes.Add(select_stage3)
            Me.Shapes.Add(c3_93_33)
            Me.Shapes.Add(c3_neg10)
            Me.Shapes.Add(inputLimit)
            Me.Shapes.Add(c3_100)
            Me.Shapes.Add(c3_0)
            Me.Shapes.Add(c3_73)
            Me.Shapes.Add(c3_200)
            Me.Shapes.Add(c3_3)
            Me.Shapes.Add(g3_3as)
            Me.Shapes.Add(enableSwitch)
            Me.Shapes.Add(c0_3)

            ' Decision Third or Second Stage - INSIDE OF SIMPLE CONDITIONAL 2ND STAGE
            Dim cadd As New InternalConstantNumeric()
            Dim addoutput As New Add()
            Dim csimplecond As New InternalConstantNumeric()
            Dim lowlimit As New Limit()
            Dim cMULTI2 As New InternalConstantNumeric()
            Dim select2_3 As New Multiplexer()
            Dim cMULTI3 As New InternalConstantNumeric()

            Block.CreateLink(cadd.OutputPorts("Output"), select2_3.InputPorts("Input1"))
            Block.CreateLink(addoutput.OutputPorts("Output"), lowlimit.InputPorts("Input"))
            Block.CreateLink(csimplecond.OutputPorts("Output"), select2_3.InputPorts("Input0"))
            ' The bounded count leaves the conditional block through its exported Output and also
            ' feeds back into addoutput's Input2, which is what lets the value accumulate across
            ' evaluations.
            Block.CreateLink(lowlimit.OutputPorts("Output"), doActsOnStage2.OutputPorts("Output"))
            Block.CreateLink(lowlimit.OutputPorts("Output"), addoutput.InputPorts("Input2"))
            Block.CreateLink(cMULTI2.OutputPorts("Output"), lowlimit.InputPorts("Low"))
            Block.CreateLink(select2_3.OutputPorts("Output"), addoutput.InputPorts("Input1"))
            Block.CreateLink(cMULTI3.OutputPorts("Output"), lowlimit.InputPorts("High"))
            ' The exported DoOn input drives select2_3: Input1 (cadd, +1) is the step up and
            ' Input0 (csimplecond, -1) the step down. Example: count 2 with DoOn true gives 2 + 1
            ' = 3, which reaches cMULTI3's High of 3.
            Block.CreateLink(doActsOnStage2.InputPorts("DoOn"), select2_3.InputPorts("Select"))

            cadd.Bounds = New Rectangle(40, 100, 30, 18)
            cadd.SingleValue = 1
            addoutput.Bounds = New Rectangle(240, 70, 100, 67)
            csimplecond.Bounds = New Rectangle(40, 50, 30, 18)
            csimplecond.SingleValue = -1 '-1 to the addoutput
            lowlimit.Bounds = New Rectangle(480, 70, 100, 84)
            ' cMULTI2 keeps its default SingleValue and serves as the counter's lower bound on
            ' lowlimit's Low input.
            cMULTI2.Bounds = New Rectangle(370, 130, 30, 18)
            select2_3.Bounds = New Rectangle(110, 60, 100, 220)
            cMULTI3.Bounds = New Rectangle(370, 110, 30, 18)
            cMULTI3.SingleValue = 3

            ' These shapes go into doActsOnStage2's own Shapes rather than Me.Shapes, so they form
            ' the conditional block's inner network.
            doActsOnStage2.Shapes.Add(cadd)
            doActsOnStage2.Shapes.Add(addoutput)
            doActsOnStage2.Shapes.Add(csimplecond)
            doActsOnStage2.Shapes.Add(lowlimit)
            doActsOnStage2.Shapes.Add(cMULTI2)
            doActsOnStage2.Shapes.Add(select2_3)
            doActsOnStage2.Shapes.Add(cMULTI3)

        End Sub

        ''' <summary>
        ''' Uses the same counter design as the three-stage network, extended to a fourth output.
        ''' Both threshold multiplexers take five entries, one per count from 0 to 4, and the inner
        ''' High rises to 4. Only the threshold values, the extra g4_4as comparison and the Output4
        ''' port differ.
        ''' </summary>
        Private Sub CreateBlocksFor4Stages()
            ' Stage 1
            Dim c4_20 As New InternalConstantNumeric()
            Dim c4_45 As New InternalConstantNumeric()
            Dim c4_30 As New InternalConstantNumeric()
            Dim gEnableStage2 As New GreaterOrEqual()
            Dim lessENable_4_2 As New LessOrEqual()
            Dim c4_5 As New InternalConstantNumeric()
            Dim oRStage_2_3 As New [Or]()
            Dim doActsOnStage2 As New SimpleConditionalBlock()
            Dim gGreater_Stage2 As New GreaterOrEqual()
            Dim c4_1 As New InternalConstantNumeric()
            Dim g4_3more As New GreaterOrEqual()
            Dim c4_2 As New InternalConstantNumeric()
            Dim select_stage2 As New Multiplexer()
            Dim select_stage3 As New Multiplexer()
            Dim c4_70 As New InternalConstantNumeric()
            Dim c4_neg10 As New InternalConstantNumeric()
            Dim inputLimit As New Limit()
            Dim c4_100 As New InternalConstantNumeric()
            Dim c4_0 As New InternalConstantNumeric()
            Dim c4_55 As New InternalConstantNumeric()
            Dim c4_80 As New InternalConstantNumeric()
            Dim c4_95 As New InternalConstantNumeric()
            Dim c4_200 As New InternalConstantNumeric()
            Dim c4_3 As New InternalConstantNumeric()
            Dim g4_3as As New GreaterOrEqual()
            Dim g4_4as As New GreaterOrEqual()
            Dim c4_4 As New InternalConstantNumeric()
            Dim enableSwitch As New [Switch]()
            Dim c0_4 As New InternalConstantNumeric()

            ' Create the exposed output ports.
            CreateExportedOutput("Output1", PortType.Numeric, New Point(820, 730))
            CreateExportedOutput("Output2", PortType.Numeric, New Point(830, 830))
            CreateExportedOutput("Output3", PortType.Numeric, New Point(820, 910))
            CreateExportedOutput("Output4", PortType.Numeric, New Point(820, 1000))
            doActsOnStage2.CreateExportedInput("DoOn", PortType.Numeric, New Point(40, 300))
            doActsOnStage2.CreateExportedOutput("Output", PortType.Numeric, New Point(880, 150))


            ' Make the different link
            Block.CreateLink(c4_20.OutputPorts("Output"), select_stage2.InputPorts("Input0"))
            Block.CreateLink(c4_45.OutputPorts("Output"), select_stage2.InputPorts("Input1"))
            Block.CreateLink(c4_30.OutputPorts("Output"), select_stage3.InputPorts("Input2"))
            Block.CreateLink(gEnableStage2.OutputPorts("Output"), oRStage_2_3.InputPorts("Input1"))
            ' As with three stages, DoOn follows only the step-up comparison, so a step-down-only
            ' trigger subtracts one.
            Block.CreateLink(gEnableStage2.OutputPorts("Output"), doActsOnStage2.InputPorts("DoOn"))
            Block.CreateLink(lessENable_4_2.OutputPorts("Output"), oRStage_2_3.InputPorts("Input2"))
            Block.CreateLink(c4_5.OutputPorts("Output"), select_stage3.InputPorts("Input1"))
            Block.CreateLink(oRStage_2_3.OutputPorts("Output"), doActsOnStage2.InputPorts("Enabled"))

            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), gGreater_Stage2.InputPorts("Input1"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), g4_3more.InputPorts("Input1"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), select_stage2.InputPorts("Select"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), select_stage3.InputPorts("Select"))
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), g4_3as.InputPorts("Input1"))
            ' The fourth comparison also reads the count, so Output4 becomes true only once the
            ' count reaches 4.
            Block.CreateLink(doActsOnStage2.OutputPorts("Output"), g4_4as.InputPorts("Input1"))

            Block.CreateLink(gGreater_Stage2.OutputPorts("Output"), Me.OutputPorts("Output1"))
            Block.CreateLink(c4_1.OutputPorts("Output"), gGreater_Stage2.InputPorts("Input2"))
            Block.CreateLink(g4_3more.OutputPorts("Output"), Me.OutputPorts("Output2"))
            Block.CreateLink(c4_2.OutputPorts("Output"), g4_3more.InputPorts("Input2"))
            Block.CreateLink(select_stage2.OutputPorts("Output"), gEnableStage2.InputPorts("Input2"))
            Block.CreateLink(select_stage3.OutputPorts("Output"), lessENable_4_2.InputPorts("Input2"))
            Block.CreateLink(c4_70.OutputPorts("Output"), select_stage2.InputPorts("Input2"))
            Block.CreateLink(c4_neg10.OutputPorts("Output"), select_stage3.InputPorts("Input0"))
            Block.CreateLink(inputLimit.OutputPorts("Output"), gEnableStage2.InputPorts("Input1"))
            Block.CreateLink(inputLimit.OutputPorts("Output"), lessENable_4_2.InputPorts("Input1"))
            Block.CreateLink(c4_100.OutputPorts("Output"), inputLimit.InputPorts("High"))
            Block.CreateLink(c4_0.OutputPorts("Output"), inputLimit.InputPorts("Low"))
            Block.CreateLink(c4_55.OutputPorts("Output"), select_stage3.InputPorts("Input3"))
            ' The extra Input4 entries give count 4 its step-down threshold (80) and step-up
            ' threshold (200). The step-up value lies above the 100 fed to inputLimit's High.
            Block.CreateLink(c4_80.OutputPorts("Output"), select_stage3.InputPorts("Input4"))
            Block.CreateLink(c4_95.OutputPorts("Output"), select_stage2.InputPorts("Input3"))
            Block.CreateLink(c4_200.OutputPorts("Output"), select_stage2.InputPorts("Input4"))
            Block.CreateLink(c4_3.OutputPorts("Output"), g4_3as.InputPorts("Input2"))
            Block.CreateLink(g4_3as.OutputPorts("Output"), Me.OutputPorts("Output3"))
            ' Output4 is count >= 4, taken from g4_4as against c4_4.
            Block.CreateLink(g4_4as.OutputPorts("Output"), Me.OutputPorts("Output4"))
            Block.CreateLink(c4_4.OutputPorts("Output"), g4_4as.InputPorts("Input2"))
            Block.CreateLink(enableSwitch.OutputPorts("Output"), inputLimit.InputPorts("Input"))
            Block.CreateLink(c0_4.OutputPorts("Output"), enableSwitch.InputPorts("Off"))
            Block.CreateLink(Me.InputPorts("Input"), enableSwitch.InputPorts("On"))
            ' Enable selects between the external Input and c0_4, which keeps its default
            ' SingleValue, exactly as in the three-stage network.
            Block.CreateLink(Me.InputPorts("Enable"), enableSwitch.InputPorts("Select"))

            ' Set the bounds.
            c4_20.Bounds = New Rectangle(40, 300, 30, 18)
            c4_20.SingleValue = 20
            c4_45.Bounds = New Rectangle(40, 320, 30, 18)
            c4_45.SingleValue = 45
            c4_30.Bounds = New Rectangle(70, 770, 30, 18)
            c4_30.SingleValue = 30
            gEnableStage2.Bounds = New Rectangle(410, 210, 100, 67)
            lessENable_4_2.Bounds = New Rectangle(320, 700, 100, 67)
            c4_5.Bounds = New Rectangle(70, 750, 30, 18)
            c4_5.SingleValue = 5
            oRStage_2_3.Bounds = New Rectangle(610, 260, 100, 67)
            doActsOnStage2.Bounds = New Rectangle(790, 350, 144, 67)
            gGreater_Stage2.Bounds = New Rectangle(670, 710, 100, 67)
            c4_1.Bounds = New Rectangle(560, 750, 30, 18)
            c4_1.SingleValue = 1
            g4_3more.Bounds = New Rectangle(670, 800, 100, 67)
            c4_2.Bounds = New Rectangle(570, 840, 30, 18)
            c4_2.SingleValue = 2
            select_stage2.Bounds = New Rectangle(150, 280, 100, 220)
            select_stage3.Bounds = New Rectangle(130, 710, 100, 220)
            c4_70.Bounds = New Rectangle(40, 340, 30, 18)
            c4_70.SingleValue = 70
            c4_neg10.Bounds = New Rectangle(70, 730, 30, 18)
            c4_neg10.SingleValue = -10
            inputLimit.Bounds = New Rectangle(280, 140, 100, 84)
            c4_100.Bounds = New Rectangle(60, 190, 30, 18)
            c4_100.SingleValue = 100
            c4_0.Bounds = New Rectangle(60, 220, 30, 18)
            c4_55.Bounds = New Rectangle(70, 790, 30, 18)
            c4_55.SingleValue = 55
            c4_80.Bounds = New Rectangle(70, 810, 30, 18)
            c4_80.SingleValue = 80
            c4_95.Bounds = New Rectangle(40, 360, 30, 18)
            c4_95.SingleValue = 95
            c4_200.Bounds = New Rectangle(40, 380, 30, 18)
            c4_200.SingleValue = 200
            c4_3.Bounds = New Rectangle(570, 940, 30, 18)
            c4_3.SingleValue = 3
            g4_3as.Bounds = New Rectangle(670, 890, 100, 67)
            g4_4as.Bounds = New Rectangle(670, 980, 100, 67)
            c4_4.Bounds = New Rectangle(570, 1020, 30, 18)
            c4_4.SingleValue = 4
            enableSwitch.Bounds = New Rectangle(150, 60, 100, 84)
            c0_4.Bounds = New Rectangle(60, 100, 30, 18)


            Me.Shapes.Add(c4_20)
            Me.Shapes.Add(c4_45)
            Me.Shapes.Add(c4_30)
            Me.Shapes.Add(gEnableStage2)
            Me.Shapes.Add(lessENable_4_2)
            Me.Shapes.Add(c4_5)
            Me.Shapes.Add(oRStage_2_3)
            Me.Shapes.Add(doActsOnStage2)
            Me.Shapes.Add(gGreater_Stage2)
            Me.Shapes.Add(c4_1)
            Me.Shapes.Add(g4_3more)
            Me.Shapes.Add(c4_2)
            Me.Shapes.Add(select_stage2)
            Me.Shapes.Add(select_stage3)
            Me.Shapes.Add(c4_70)
            Me.Shapes.Add(c4_neg10)
            Me.Shapes.Add(inputLimit)
            Me.Shapes.Add(c4_100)
            Me.Shapes.Add(c4_0)
            Me.Shapes.Add(c4_55)
            Me.Shapes.Add(c4_80)
            Me.Shapes.Add(c4_95)
            Me.Shapes.Add(c4_200)
            Me.Shapes.Add(c4_3)
            Me.Shapes.Add(g4_3as)
            Me.Shapes.Add(g4_4as)
            Me.Shapes.Add(c4_4)
            Me.Shapes.Add(enableSwitch)
            Me.Shapes.Add(c0_4)

            ' Decision Forth or Third Stage - INSIDE OF SIMPLE CONDITIONAL 2ND STAGE
            Dim cadd As New InternalConstantNumeric()
            Dim addoutput As New Add()
            Dim csimplecond As New InternalConstantNumeric()
            Dim lowlimit As New Limit()
            Dim cMULTI2 As New InternalConstantNumeric()
            Dim select2_3 As New Multiplexer()
            Dim cMULTI3 As New InternalConstantNumeric()


            Block.CreateLink(cadd.OutputPorts("Output"), select2_3.InputPorts("Input1"))
            Block.CreateLink(addoutput.OutputPorts("Output"), lowlimit.InputPorts("Input"))
            Block.CreateLink(csimplecond.OutputPorts("Output"), select2_3.InputPorts("Input0"))
            ' Feedback into addoutput again keeps the running count, and the conditional block's
            ' Output publishes it to the outer comparisons and multiplexers.
            Block.CreateLink(lowlimit.OutputPorts("Output"), doActsOnStage2.OutputPorts("Output"))
            Block.CreateLink(lowlimit.OutputPorts("Output"), addoutput.InputPorts("Input2"))
            Block.CreateLink(cMULTI2.OutputPorts("Output"), lowlimit.InputPorts("Low"))
            Block.CreateLink(select2_3.OutputPorts("Output"), addoutput.InputPorts("Input1"))
            Block.CreateLink(cMULTI3.OutputPorts("Output"), lowlimit.InputPorts("High"))

            Block.CreateLink(doActsOnStage2.InputPorts("DoOn"), select2_3.InputPorts("Select"))

            cadd.Bounds = New Rectangle(40, 100, 30, 18)
            cadd.SingleValue = 1
            addoutput.Bounds = New Rectangle(240, 70, 100, 67)
            csimplecond.Bounds = New Rectangle(40, 50, 30, 18)
            csimplecond.SingleValue = -1 '-1 to the addoutput
            lowlimit.Bounds = New Rectangle(480, 70, 100, 84)
            cMULTI2.Bounds = New Rectangle(370, 130, 30, 18)
            select2_3.Bounds = New Rectangle(110, 60, 100, 220)
            cMULTI3.Bounds = New Rectangle(370, 110, 30, 18)
            ' A High of 4 lets the count reach the fourth stage. Example: count 3 and input 96
            ' gives 96 >= 95, so the count becomes 4, Output4 turns true, and the step-down
            ' threshold becomes 80.
            cMULTI3.SingleValue = 4

            ' As with three stages, the counter shapes belong to doActsOnStage2, not to this
            ' block.
            doActsOnStage2.Shapes.Add(cadd)
            doActsOnStage2.Shapes.Add(addoutput)
            doActsOnStage2.Shapes.Add(csimplecond)
            doActsOnStage2.Shapes.Add(lowlimit)
            doActsOnStage2.Shapes.Add(cMULTI2)
            doActsOnStage2.Shapes.Add(select2_3)
            doActsOnStage2.Shapes.Add(cMULTI3)


        End Sub

#Region "Clone"
        ''' <summary>
        ''' The copy starts from the network its own constructor builds for the default stage count,
        ''' and CopyShapeProperties then carries this block's property values over to it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim newDigitalStages As New DigitalStages

            CopyShapeProperties(newDigitalStages)
            Return newDigitalStages
        End Function
#End Region



        ''' <summary>
        ''' Recreates the block if necessary.
        ''' </summary>
        ''' <param name="prop">The shape property.</param>
        ''' <param name="oldValue">The old Value.</param>
        ''' <param name="newValue">The new value.</param>
        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, oldValue As Object, newValue As Object)
            ' Captures the block's state before any rebuild, so it can be put back onto the
            ' rebuilt network once the change has been applied.
            Dim Bstate As New BlockState(Me)

            ' Only a stage-count change rebuilds the network; any other property change keeps the
            ' existing shapes and ports.
            If prop Is NumberOfStagesProperty Then
                ' CreateBlocks runs between DeassignResources and AssignResources, so resources
                ' are released while the old shapes still exist and assigned again once the new
                ' ones are in place.
                DeassignResources()
                CreateBlocks()
                AssignResources()
            End If

            ' Change the type of the output port to boolean as the content.
            For Each port As IOutputPort In Me.OutputPorts
                ' Outputs are reformatted on every property change because a rebuild replaces them
                ' with new ports created as PortType.Numeric.
                port.Format = New BooleanFormat()
            Next

            ' The state is restored before the base handler runs, so MyBase.OnPropertyChanged sees
            ' the rebuilt block with its state already reapplied.
            Bstate.Restore(Me)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)

        End Sub

    End Class
End Namespace
