' Builds a composite HVAC block whose inner network of constants and Subtract, Multiply, Limit and
' Switch blocks turns one numeric input into two, three or four numeric outputs, set by
' NumberOfStages. Both constructors call CreateBlocks. CreateBlocks creates the exported Input and
' Enable ports once, clears the inner shapes and outputs, and then calls the builder for the
' current stage count. Each builder routes the Enable-controlled Switch into one chain per output
' and places the blocks on the inner diagram. A NumberOfStages change reaches OnPropertyChanged,
' which releases resources, rebuilds the network, assigns resources again and restores the
' captured block state.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization


Namespace Shapes.Blocks

  ''' <summary>
  ''' Each instance owns an inner network that is generated by code from NumberOfStages, both when
  ''' it is created new and when it is deserialized.
  ''' </summary>
  <Serializable()>
  <ContextualHelp(119)>
  Public Class AnalogStages
    Inherits CompositeBlock

    '---------------------------------------------------------------------------
    <NonSerialized()>
    Private m_Deserializing As Boolean

    '---------------------------------------------------------------------------
    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Analog Stages"
      End Get
    End Property

    '---------------------------------------------------------------------------
    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("MultiStagesNumeric")
    End Function

    '---------------------------------------------------------------------------
    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Hvac
      End Get
    End Property

    '---------------------------------------------------------------------------
    <Browsable(False)>
    Private ReadOnly Property NumberOfStagesProperty As IntegerProperty
      Get
        ' Looks up the backing property by the name registered in CreateProperties, so the two
        ' strings must match exactly.
        Return Properties("NumberOfStages")
      End Get
    End Property

    '---------------------------------------------------------------------------
    <DCDescription("General_NumberOfStages_DescriptionAttribute")>
    <DCCategory("General_CategoryAttribute_Design")>
    <DefaultValue(2)>
    Public Property NumberOfStages As Integer
      Get
        ' CreateBlocks reads the count through this getter to choose which builder runs.
        Return CInt(NumberOfStagesProperty.Value)
      End Get
      Set(ByVal value As Integer)
        ' Only 2, 3 or 4 are accepted, one for each builder in CreateBlocks; a value such as 1 or
        ' 5 throws before anything is stored.
        If value < 2 Or value > 4 Then
          Throw New ArgumentException(My.Resources.Model_Strings.AnalogStages_NumberOfStages_NumberAccepted)
        End If
        ' The value is stored on the backing property. OnPropertyChanged rebuilds the inner
        ' network when it receives a change to this property.
        NumberOfStagesProperty.Value = value
      End Set
    End Property

    '---------------------------------------------------------------------------
    Public Sub New()
      MyBase.new()

      ' Builds the inner network for the NumberOfStages value present once the base constructor
      ' has finished.
      CreateBlocks()
    End Sub

    '---------------------------------------------------------------------------
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.new(info, context)

      ' A loaded instance gets its inner network regenerated from the deserialized stage count,
      ' along the same path as a new instance.
      CreateBlocks()
    End Sub

    '---------------------------------------------------------------------------
    Protected Overrides Sub CreateProperties()
      ' Registers the property under the exact name that NumberOfStagesProperty looks up; both
      ' numeric arguments are 2, the same as the DefaultValue attribute.
      Properties.Add(New IntegerProperty("NumberOfStages", 2, 2))
    End Sub

    '---------------------------------------------------------------------------
    Private Sub CreateBlocks()
      ' A count below 2 is reset to 2 directly on the backing property, which skips the setter's
      ' range check. This call then returns without building any inner blocks.
      If NumberOfStages < 2 Then
        NumberOfStagesProperty.Value = 2
        Return
      End If

      ' The exported Input and Enable ports are created only while Input is missing. A rebuild for
      ' a new stage count therefore keeps the same input ports, which every builder links from.
      If InputPorts("Input") Is Nothing Then
        CreateExportedInput("Input", PortType.Numeric, New Point(30, 300))
        CreateExportedInput("Enable", PortType.Numeric, New Point(40, 350))
      End If

      ' Old inner blocks and exported outputs are dropped before a builder adds its own set; input
      ' ports are not cleared here.
      Me.Shapes.Clear()
      OutputPorts.Clear()

      ' A count above 4 matches no case and leaves the composite with its input ports but no inner
      ' blocks or outputs.
      Select Case NumberOfStages
        Case 2
          CreateBlocksFor2Stages()
        Case 3
          CreateBlocksFor3Stages()
        Case 4
          CreateBlocksFor4Stages()
      End Select
    End Sub

    '---------------------------------------------------------------------------
    Private Sub CreateBlocksFor2Stages()
      ' Declares the 14 inner blocks of the two-stage network; all are new instances, so a rebuild
      ' never reuses blocks from an earlier count.
      Dim analogStageDefinition As New InternalConstantNumeric
      Dim analogStageStartRange As New Subtract
      Dim analogStageWidthRange As New Multiply
      Dim analogCheckRange As New Multiply
      Dim analogStageCount As New InternalConstantNumeric
      Dim analogRangeStage1Limiter As New Limit
      Dim analogCheckRangeConstant As New InternalConstantNumeric
      Dim analogRangeStage2Limiter As New Limit
      Dim analogDegreeLowLimit As New InternalConstantNumeric
      Dim analogFanStage1Constant As New InternalConstantNumeric
      Dim analogFanStage1LowLimit As New InternalConstantNumeric
      Dim analogFanStage2Constant As New InternalConstantNumeric
      Dim analogStageSelect As New [Switch]
      Dim analogStageEnable As New InternalConstantNumeric

      ' The outputs are exported before linking because the links below look them up by name in
      ' OutputPorts.
      CreateExportedOutput("Output1", PortType.Numeric, New Point(740, 290))
      CreateExportedOutput("Output2", PortType.Numeric, New Point(740, 130))

      ' First chain: the Switch result enters Input1 of a Subtract and the constant 50 enters its
      ' Input2. The Subtract result and the constant 2 go into a Multiply. The product enters a
      ' Limit whose High is the constant 100 and whose Low is a constant given no value, and the
      ' Limit feeds Output2.
      Block.CreateLink(analogStageDefinition.OutputPorts("Output"), analogStageStartRange.InputPorts("Input2"))
      Block.CreateLink(analogStageStartRange.OutputPorts("Output"), analogStageWidthRange.InputPorts("Input2"))
      Block.CreateLink(analogStageWidthRange.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("Input"))
      ' Second chain: the Switch result and the constant 2 go straight into a Multiply with no
      ' Subtract before it. The product passes a Limit with High 100 into Output1.
      Block.CreateLink(analogCheckRange.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("Input"))
      Block.CreateLink(analogStageCount.OutputPorts("Output"), analogStageWidthRange.InputPorts("Input1"))
      Block.CreateLink(analogRangeStage1Limiter.OutputPorts("Output"), Me.OutputPorts("Output2"))
      Block.CreateLink(analogCheckRangeConstant.OutputPorts("Output"), analogCheckRange.InputPorts("Input2"))
      Block.CreateLink(analogRangeStage2Limiter.OutputPorts("Output"), Me.OutputPorts("Output1"))
      Block.CreateLink(analogDegreeLowLimit.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage1Constant.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("High"))
      Block.CreateLink(analogFanStage1LowLimit.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage2Constant.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("High"))
      ' The Switch output fans out to both chains, so both exported outputs come from the same
      ' selected value.
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogCheckRange.InputPorts("Input1"))
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogStageStartRange.InputPorts("Input1"))
      ' The Switch takes the exported Input on On and an internal constant on Off, while the
      ' exported Enable input drives Select; the Off constant gets no SingleValue below.
      Block.CreateLink(analogStageEnable.OutputPorts("Output"), analogStageSelect.InputPorts("Off"))
      Block.CreateLink(Me.InputPorts("Input"), analogStageSelect.InputPorts("On"))
      Block.CreateLink(Me.InputPorts("Enable"), analogStageSelect.InputPorts("Select"))

      ' Bounds only place blocks on the inner diagram, while the SingleValue lines set the
      ' constants the chains use: 50 for the Subtract, 2 for both Multiply blocks and 100 for both
      ' Limit highs. The value 50 equals 100 divided by the stage count of 2.
      analogStageDefinition.Bounds = New Rectangle(80, 110, 30, 18)
      analogStageDefinition.SingleValue = 50
      analogStageStartRange.Bounds = New Rectangle(210, 100, 100, 67)
      analogStageWidthRange.Bounds = New Rectangle(390, 100, 100, 67)
      analogCheckRange.Bounds = New Rectangle(370, 240, 100, 67)
      analogStageCount.Bounds = New Rectangle(320, 180, 30, 18)
      analogStageCount.SingleValue = 2
      analogRangeStage1Limiter.Bounds = New Rectangle(570, 110, 100, 84)
      analogCheckRangeConstant.Bounds = New Rectangle(260, 300, 30, 18)
      analogCheckRangeConstant.SingleValue = 2
      analogRangeStage2Limiter.Bounds = New Rectangle(560, 260, 100, 84)
      analogDegreeLowLimit.Bounds = New Rectangle(490, 190, 30, 18)
      analogFanStage1Constant.Bounds = New Rectangle(490, 160, 30, 18)
      analogFanStage1Constant.SingleValue = 100
      analogFanStage1LowLimit.Bounds = New Rectangle(490, 350, 30, 18)
      analogFanStage2Constant.Bounds = New Rectangle(480, 330, 30, 18)
      analogFanStage2Constant.SingleValue = 100
      analogStageSelect.Bounds = New Rectangle(130, 290, 100, 84)
      analogStageEnable.Bounds = New Rectangle(30, 320, 30, 18)

      ' Adds all 14 inner blocks to Shapes, which CreateBlocks clears before every rebuild.
      Shapes.Add(analogStageDefinition)
      Shapes.Add(analogStageStartRange)
      Shapes.Add(analogStageWidthRange)
      Shapes.Add(analogCheckRange)
      Shapes.Add(analogStageCount)
      Shapes.Add(analogRangeStage1Limiter)
      Shapes.Add(analogCheckRangeConstant)
      Shapes.Add(analogRangeStage2Limiter)
      Shapes.Add(analogDegreeLowLimit)
      Shapes.Add(analogFanStage1Constant)
      Shapes.Add(analogFanStage1LowLimit)
      Shapes.Add(analogFanStage2Constant)
      Shapes.Add(analogStageSelect)
      Shapes.Add(analogStageEnable)
    End Sub

    '---------------------------------------------------------------------------
    Private Sub CreateBlocksFor3Stages()
      ' Uses the same two chains as the two-stage builder plus a third chain, for 21 blocks in
      ' all.
      Dim analogStageDefinition As New InternalConstantNumeric
      Dim analogStageStartRange As New Subtract
      Dim analogStageWidthRange As New Multiply
      Dim analogCheckRangeStage2 As New Multiply
      Dim analogStageCount As New InternalConstantNumeric
      Dim analogRangeStage1Limiter As New Limit
      Dim analogCheckRangeConstant As New InternalConstantNumeric
      Dim analogRangeStage2Limiter As New Limit
      Dim analogDegreeLowLimit As New InternalConstantNumeric
      Dim analogFanStage1Constant As New InternalConstantNumeric
      Dim analogFanStage1LowLimit As New InternalConstantNumeric
      Dim analogFanStage2Constant As New InternalConstantNumeric
      Dim analogCheckRangeStage3 As New Subtract
      Dim analogStage3StartRange As New Multiply
      Dim analogFanStage3LowLimit As New InternalConstantNumeric
      Dim analogFanStage3Constant As New InternalConstantNumeric
      Dim analogRangeStage3Limiter As New Limit
      Dim analogStageCount2 As New InternalConstantNumeric
      Dim analogStageCount1 As New InternalConstantNumeric
      Dim analogStageSelect As New [Switch]
      Dim analogStageEnable As New InternalConstantNumeric

      ' All three outputs are exported before the links that look them up by name.
      CreateExportedOutput("Output1", PortType.Numeric, New Point(750, 120))
      CreateExportedOutput("Output2", PortType.Numeric, New Point(770, 290))
      CreateExportedOutput("Output3", PortType.Numeric, New Point(790, 440))

      ' The first two chains are wired as in the two-stage builder. With the constants set below,
      ' the Output2 chain uses the offset 33.33 and the multiplier 3, and the Output1 chain uses
      ' the multiplier 3 alone.
      Block.CreateLink(analogStageDefinition.OutputPorts("Output"), analogStageStartRange.InputPorts("Input2"))
      Block.CreateLink(analogStageStartRange.OutputPorts("Output"), analogStageWidthRange.InputPorts("Input2"))
      Block.CreateLink(analogStageWidthRange.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("Input"))
      Block.CreateLink(analogCheckRangeStage2.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("Input"))
      Block.CreateLink(analogStageCount.OutputPorts("Output"), analogStageWidthRange.InputPorts("Input1"))
      Block.CreateLink(analogRangeStage1Limiter.OutputPorts("Output"), Me.OutputPorts("Output2"))
      Block.CreateLink(analogCheckRangeConstant.OutputPorts("Output"), analogCheckRangeStage2.InputPorts("Input2"))
      Block.CreateLink(analogRangeStage2Limiter.OutputPorts("Output"), Me.OutputPorts("Output1"))
      Block.CreateLink(analogDegreeLowLimit.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage1Constant.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("High"))
      Block.CreateLink(analogFanStage1LowLimit.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage2Constant.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("High"))
      ' Third chain: the Switch result and the offset 66.66 from analogStageCount1 enter a
      ' Subtract. Its result and the constant 3 from analogStageCount2 enter a Multiply, and a
      ' Limit with High 100 feeds Output3.
      Block.CreateLink(analogCheckRangeStage3.OutputPorts("Output"), analogStage3StartRange.InputPorts("Input1"))
      Block.CreateLink(analogStage3StartRange.OutputPorts("Output"), analogRangeStage3Limiter.InputPorts("Input"))
      Block.CreateLink(analogFanStage3LowLimit.OutputPorts("Output"), analogRangeStage3Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage3Constant.OutputPorts("Output"), analogRangeStage3Limiter.InputPorts("High"))
      Block.CreateLink(analogRangeStage3Limiter.OutputPorts("Output"), Me.OutputPorts("Output3"))
      Block.CreateLink(analogStageCount2.OutputPorts("Output"), analogStage3StartRange.InputPorts("Input2"))
      Block.CreateLink(analogStageCount1.OutputPorts("Output"), analogCheckRangeStage3.InputPorts("Input2"))
      ' The Switch output now fans out to three chains, one for each exported output.
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogCheckRangeStage2.InputPorts("Input1"))
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogStageStartRange.InputPorts("Input1"))
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogCheckRangeStage3.InputPorts("Input1"))
      Block.CreateLink(analogStageEnable.OutputPorts("Output"), analogStageSelect.InputPorts("Off"))
      Block.CreateLink(Me.InputPorts("Input"), analogStageSelect.InputPorts("On"))
      Block.CreateLink(Me.InputPorts("Enable"), analogStageSelect.InputPorts("Select"))

      ' For three stages, the offsets 33.33 and 66.66 are one and two times 100 divided by 3, cut
      ' to two decimals. Every Multiply gets 3, all three Limit highs are 100, and the Limit lows
      ' are left unset.
      analogStageDefinition.Bounds = New Rectangle(90, 350, 30, 18)
      analogStageDefinition.SingleValue = 33.33
      analogStageStartRange.Bounds = New Rectangle(240, 260, 100, 67)
      analogStageWidthRange.Bounds = New Rectangle(420, 260, 100, 67)
      analogCheckRangeStage2.Bounds = New Rectangle(380, 70, 100, 67)
      analogStageCount.Bounds = New Rectangle(350, 340, 30, 18)
      analogStageCount.SingleValue = 3
      analogRangeStage1Limiter.Bounds = New Rectangle(600, 270, 100, 84)
      analogCheckRangeConstant.Bounds = New Rectangle(270, 130, 30, 18)
      analogCheckRangeConstant.SingleValue = 3
      analogRangeStage2Limiter.Bounds = New Rectangle(570, 90, 100, 84)
      analogDegreeLowLimit.Bounds = New Rectangle(520, 350, 30, 18)
      analogFanStage1Constant.Bounds = New Rectangle(520, 320, 30, 18)
      analogFanStage1Constant.SingleValue = 100
      analogFanStage1LowLimit.Bounds = New Rectangle(500, 180, 30, 18)
      analogFanStage2Constant.Bounds = New Rectangle(490, 160, 30, 18)
      analogFanStage2Constant.SingleValue = 100
      analogCheckRangeStage3.Bounds = New Rectangle(230, 410, 100, 67)
      analogStage3StartRange.Bounds = New Rectangle(410, 410, 100, 67)
      analogFanStage3LowLimit.Bounds = New Rectangle(510, 500, 30, 18)
      analogFanStage3Constant.Bounds = New Rectangle(510, 470, 30, 18)
      analogFanStage3Constant.SingleValue = 100
      analogRangeStage3Limiter.Bounds = New Rectangle(590, 420, 100, 84)
      analogStageCount2.Bounds = New Rectangle(340, 490, 30, 18)
      analogStageCount2.SingleValue = 3
      analogStageCount1.Bounds = New Rectangle(90, 460, 30, 18)
      analogStageCount1.SingleValue = 66.66
      analogStageSelect.Bounds = New Rectangle(140, 80, 100, 84)
      analogStageEnable.Bounds = New Rectangle(20, 140, 30, 18)

      ' Adds all 21 inner blocks to Shapes.
      Shapes.Add(analogStageDefinition)
      Shapes.Add(analogStageStartRange)
      Shapes.Add(analogStageWidthRange)
      Shapes.Add(analogCheckRangeStage2)
      Shapes.Add(analogStageCount)
      Shapes.Add(analogRangeStage1Limiter)
      Shapes.Add(analogCheckRangeConstant)
      Shapes.Add(analogRangeStage2Limiter)
      Shapes.Add(analogDegreeLowLimit)
      Shapes.Add(analogFanStage1Constant)
      Shapes.Add(analogFanStage1LowLimit)
      Shapes.Add(analogFanStage2Constant)
      Shapes.Add(analogCheckRangeStage3)
      Shapes.Add(analogStage3StartRange)
      Shapes.Add(analogFanStage3LowLimit)
      Shapes.Add(analogFanStage3Constant)
      Shapes.Add(analogRangeStage3Limiter)
      Shapes.Add(analogStageCount2)
      Shapes.Add(analogStageCount1)
      Shapes.Add(analogStageSelect)
      Shapes.Add(analogStageEnable)
    End Sub

    '---------------------------------------------------------------------------
    Private Sub CreateBlocksFor4Stages()
      ' Uses the three-stage chains plus a fourth chain, for 28 blocks in all.
      Dim analogStageDefinition As New InternalConstantNumeric
      Dim analogStageStartRange As New Subtract
      Dim analogStageWidthRange As New Multiply
      Dim analogCheckRangeStage2 As New Multiply
      Dim analogStageCount As New InternalConstantNumeric
      Dim analogRangeStage1Limiter As New Limit
      Dim analogCheckRangeConstant As New InternalConstantNumeric
      Dim analogRangeStage2Limiter As New Limit
      Dim analogDegreeLowLimit As New InternalConstantNumeric
      Dim analogFanStage1Constant As New InternalConstantNumeric
      Dim analogFanStage1LowLimit As New InternalConstantNumeric
      Dim analogFanStage2Constant As New InternalConstantNumeric
      Dim analogCheckRangeStage3 As New Subtract
      Dim analogStage3StartRange As New Multiply
      Dim analogFanStage3LowLimit As New InternalConstantNumeric
      Dim analogFanStage3Constant As New InternalConstantNumeric
      Dim analogRangeStage3Limiter As New Limit
      Dim analogStageCount2 As New InternalConstantNumeric
      Dim analogStageCount1 As New InternalConstantNumeric
      Dim analogCheckRangeStage4 As New Subtract
      Dim analogStage4StartRange As New Multiply
      Dim analogFanStage4LowLimit As New InternalConstantNumeric
      Dim analogFanStage4Constant As New InternalConstantNumeric
      Dim analogRangeStage4Limiter As New Limit
      Dim analogStageCount3 As New InternalConstantNumeric
      Dim analogStageCount4 As New InternalConstantNumeric
      Dim analogStageSelect As New [Switch]
      Dim analogStageEnable As New InternalConstantNumeric

      ' All four outputs are exported before linking.
      CreateExportedOutput("Output1", PortType.Numeric, New Point(750, 120))
      CreateExportedOutput("Output2", PortType.Numeric, New Point(770, 290))
      CreateExportedOutput("Output3", PortType.Numeric, New Point(790, 440))
      CreateExportedOutput("Output4", PortType.Numeric, New Point(790, 580))

      Block.CreateLink(analogStageDefinition.OutputPorts("Output"), analogStageStartRange.InputPorts("Input2"))
      Block.CreateLink(analogStageStartRange.OutputPorts("Output"), analogStageWidthRange.InputPorts("Input2"))
      Block.CreateLink(analogStageWidthRange.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("Input"))
      Block.CreateLink(analogCheckRangeStage2.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("Input"))
      Block.CreateLink(analogStageCount.OutputPorts("Output"), analogStageWidthRange.InputPorts("Input1"))
      Block.CreateLink(analogRangeStage1Limiter.OutputPorts("Output"), Me.OutputPorts("Output2"))
      Block.CreateLink(analogCheckRangeConstant.OutputPorts("Output"), analogCheckRangeStage2.InputPorts("Input2"))
      Block.CreateLink(analogRangeStage2Limiter.OutputPorts("Output"), Me.OutputPorts("Output1"))
      Block.CreateLink(analogDegreeLowLimit.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage1Constant.OutputPorts("Output"), analogRangeStage1Limiter.InputPorts("High"))
      Block.CreateLink(analogFanStage1LowLimit.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage2Constant.OutputPorts("Output"), analogRangeStage2Limiter.InputPorts("High"))
      Block.CreateLink(analogCheckRangeStage3.OutputPorts("Output"), analogStage3StartRange.InputPorts("Input1"))
      Block.CreateLink(analogStage3StartRange.OutputPorts("Output"), analogRangeStage3Limiter.InputPorts("Input"))
      Block.CreateLink(analogFanStage3LowLimit.OutputPorts("Output"), analogRangeStage3Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage3Constant.OutputPorts("Output"), analogRangeStage3Limiter.InputPorts("High"))
      Block.CreateLink(analogRangeStage3Limiter.OutputPorts("Output"), Me.OutputPorts("Output3"))
      Block.CreateLink(analogStageCount2.OutputPorts("Output"), analogStage3StartRange.InputPorts("Input2"))
      Block.CreateLink(analogStageCount1.OutputPorts("Output"), analogCheckRangeStage3.InputPorts("Input2"))
      ' Fourth chain: the Switch result and the offset 75 from analogStageCount4 enter a Subtract.
      ' Its result and the constant 4 from analogStageCount3 enter a Multiply, and a Limit with
      ' High 100 feeds Output4.
      Block.CreateLink(analogCheckRangeStage4.OutputPorts("Output"), analogStage4StartRange.InputPorts("Input1"))
      Block.CreateLink(analogStage4StartRange.OutputPorts("Output"), analogRangeStage4Limiter.InputPorts("Input"))
      Block.CreateLink(analogFanStage4LowLimit.OutputPorts("Output"), analogRangeStage4Limiter.InputPorts("Low"))
      Block.CreateLink(analogFanStage4Constant.OutputPorts("Output"), analogRangeStage4Limiter.InputPorts("High"))
      Block.CreateLink(analogRangeStage4Limiter.OutputPorts("Output"), Me.OutputPorts("Output4"))
      Block.CreateLink(analogStageCount3.OutputPorts("Output"), analogStage4StartRange.InputPorts("Input2"))
      Block.CreateLink(analogStageCount4.OutputPorts("Output"), analogCheckRangeStage4.InputPorts("Input2"))
      ' The Switch output fans out to all four chains.
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogCheckRangeStage2.InputPorts("Input1"))
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogStageStartRange.InputPorts("Input1"))
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogCheckRangeStage3.InputPorts("Input1"))
      Block.CreateLink(analogStageSelect.OutputPorts("Output"), analogCheckRangeStage4.InputPorts("Input1"))
      Block.CreateLink(analogStageEnable.OutputPorts("Output"), analogStageSelect.InputPorts("Off"))
      Block.CreateLink(Me.InputPorts("Input"), analogStageSelect.InputPorts("On"))
      Block.CreateLink(Me.InputPorts("Enable"), analogStageSelect.InputPorts("Select"))

      ' For four stages, the offsets 25, 50 and 75 are one, two and three times 100 divided by 4,
      ' and every Multiply gets 4. The offset 25 feeds the Subtract on the Output2 chain, 50 the
      ' Output3 chain and 75 the Output4 chain.
      analogStageDefinition.Bounds = New Rectangle(90, 350, 30, 18)
      analogStageDefinition.SingleValue = 25
      analogStageStartRange.Bounds = New Rectangle(240, 260, 100, 67)
      analogStageWidthRange.Bounds = New Rectangle(420, 260, 100, 67)
      analogCheckRangeStage2.Bounds = New Rectangle(380, 70, 100, 67)
      analogStageCount.Bounds = New Rectangle(350, 340, 30, 18)
      analogStageCount.SingleValue = 4
      analogRangeStage1Limiter.Bounds = New Rectangle(600, 270, 100, 84)
      analogCheckRangeConstant.Bounds = New Rectangle(270, 130, 30, 18)
      analogCheckRangeConstant.SingleValue = 4
      analogRangeStage2Limiter.Bounds = New Rectangle(570, 90, 100, 84)
      analogDegreeLowLimit.Bounds = New Rectangle(520, 350, 30, 18)
      analogFanStage1Constant.Bounds = New Rectangle(520, 320, 30, 18)
      analogFanStage1Constant.SingleValue = 100
      analogFanStage1LowLimit.Bounds = New Rectangle(500, 180, 30, 18)
      analogFanStage2Constant.Bounds = New Rectangle(490, 160, 30, 18)
      analogFanStage2Constant.SingleValue = 100
      analogCheckRangeStage3.Bounds = New Rectangle(230, 410, 100, 67)
      analogStage3StartRange.Bounds = New Rectangle(410, 410, 100, 67)
      analogFanStage3LowLimit.Bounds = New Rectangle(510, 500, 30, 18)
      analogFanStage3Constant.Bounds = New Rectangle(510, 470, 30, 18)
      analogFanStage3Constant.SingleValue = 100
      analogRangeStage3Limiter.Bounds = New Rectangle(590, 420, 100, 84)
      analogStageCount2.Bounds = New Rectangle(340, 490, 30, 18)
      analogStageCount2.SingleValue = 4
      analogStageCount1.Bounds = New Rectangle(90, 460, 30, 18)
      analogStageCount1.SingleValue = 50
      analogCheckRangeStage4.Bounds = New Rectangle(220, 530, 100, 67)
      analogStage4StartRange.Bounds = New Rectangle(400, 530, 100, 67)
      analogFanStage4LowLimit.Bounds = New Rectangle(500, 620, 30, 18)
      analogFanStage4Constant.Bounds = New Rectangle(500, 590, 30, 18)
      analogFanStage4Constant.SingleValue = 100
      analogRangeStage4Limiter.Bounds = New Rectangle(580, 540, 100, 84)
      analogStageCount3.Bounds = New Rectangle(330, 610, 30, 18)
      analogStageCount3.SingleValue = 4
      analogStageCount4.Bounds = New Rectangle(80, 580, 30, 18)
      analogStageCount4.SingleValue = 75
      analogStageSelect.Bounds = New Rectangle(130, 70, 100, 84)
      analogStageEnable.Bounds = New Rectangle(20, 110, 30, 18)

      ' Adds all 28 inner blocks to Shapes.
      Shapes.Add(analogStageDefinition)
      Shapes.Add(analogStageStartRange)
      Shapes.Add(analogStageWidthRange)
      Shapes.Add(analogCheckRangeStage2)
      Shapes.Add(analogStageCount)
      Shapes.Add(analogRangeStage1Limiter)
      Shapes.Add(analogCheckRangeConstant)
      Shapes.Add(analogRangeStage2Limiter)
      Shapes.Add(analogDegreeLowLimit)
      Shapes.Add(analogFanStage1Constant)
      Shapes.Add(analogFanStage1LowLimit)
      Shapes.Add(analogFanStage2Constant)
      Shapes.Add(analogCheckRangeStage3)
      Shapes.Add(analogStage3StartRange)
      Shapes.Add(analogFanStage3LowLimit)
      Shapes.Add(analogFanStage3Constant)
      Shapes.Add(analogRangeStage3Limiter)
      Shapes.Add(analogStageCount2)
      Shapes.Add(analogStageCount1)
      Shapes.Add(analogCheckRangeStage4)
      Shapes.Add(analogStage4StartRange)
      Shapes.Add(analogFanStage4LowLimit)
      Shapes.Add(analogFanStage4Constant)
      Shapes.Add(analogRangeStage4Limiter)
      Shapes.Add(analogStageCount3)
      Shapes.Add(analogStageCount4)
      Shapes.Add(analogStageSelect)
      Shapes.Add(analogStageEnable)
    End Sub

    '---------------------------------------------------------------------------
    Public Overrides Function Clone() As Shape
      ' The constructor already builds an inner network for the copy, and CopyShapeProperties then
      ' carries this block's settings over.
      Dim shape As New AnalogStages

      CopyShapeProperties(shape)

      Return shape
    End Function

    '---------------------------------------------------------------------------
    Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
      ' The state is captured before any rebuild so that it can be put back after the inner blocks
      ' have been replaced.
      Dim state As New BlockState(Me)

      ' Only a NumberOfStages change triggers a rebuild; any other property just passes through
      ' the state capture and restore.
      If prop Is NumberOfStagesProperty Then
        ' Resources are released from the current inner blocks before CreateBlocks discards them,
        ' and are assigned again once the new set exists.
        DeassignResources()
        CreateBlocks()
        AssignResources()
      End If

      ' The state is restored on every property change, whether or not a rebuild happened.
      state.Restore(Me)

      ' The base handler runs last, when the inner network already matches the new value.
      MyBase.OnPropertyChanged(prop, oldValue, newValue)
    End Sub

  End Class

End Namespace
