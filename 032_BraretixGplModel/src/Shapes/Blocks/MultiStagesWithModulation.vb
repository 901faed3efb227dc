' Builds a composite HVAC block whose inner network splits one numeric demand into 2, 3 or 4
' on/off stages, plus one modulating value for the stage currently being filled. CreateBlocks
' keeps the exported Input and Enable ports, clears the inner shapes and outputs, and calls the
' builder that matches NumberOfStages. Both constructors and OnPropertyChanged call CreateBlocks.
' Each builder gates the input through an Enable switch and compares it with evenly spaced
' thresholds to drive the boolean stage outputs. It then rescales the input for the active band,
' and a limiter caps that value at 100 for Output1. Output1 must be the first exported output
' created, because the constructor and OnPropertyChanged format every output after index 0 as
' boolean.
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    ''' <summary>
    ''' Multi stages control with modulation of 3 last stages
    ''' </summary>
    <Serializable()>
    <ContextualHelp(126)>
    Public Class MultiStagesWithModulation
        Inherits CompositeBlock

#Region "Core Properties"
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Stages With Modulation"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("MultiStagesWithModulation")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid; the public NumberOfStages property below wraps this one
        ''' with range checking.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Private ReadOnly Property NumberOfStagesProperty() As IntegerProperty
            Get
                ' The key must match the name registered in CreateProperties, or the lookup finds
                ' nothing to cast.
                Return CType(Properties("NumberOfStages"), IntegerProperty)
            End Get
        End Property

        <DCDescription("General_NumberOfStages_DescriptionAttribute"),
         DCCategory("General_CategoryAttribute_Design"),
         ComponentModel.DefaultValue(2)>
        Public Property NumberOfStages() As Integer
            Get
                Return CInt(NumberOfStagesProperty.Value)
            End Get
            Set(value As Integer)
                ' Only 2, 3 and 4 are accepted, one value for each builder in CreateBlocks; a
                ' value of 1 or 5 throws before the stored value is touched.
                If value < 2 Or value > 4 Then
                    Throw New ArgumentException(My.Resources.Model_Strings.MultiStagesWithModulation_NumberOfStages_NumberAccepted)
                End If
                NumberOfStagesProperty.Value = value
            End Set
        End Property


        Public Sub New()
            ' The network is built first so the exported outputs exist before the loop below
            ' formats them.
            Me.CreateBlocks()

            Me.Width = 144

            ' Loop through all outputs and set to binary states
            For i = 1 To Me.OutputPorts.Count - 1
                ' Index 0 is Output1, the numeric modulating value, so the loop starts at 1; with
                ' 2 stages only Output2 becomes boolean, and with 4 stages Output2 through Output4
                ' do.
                Me.OutputPorts.Item(i).Format = New BooleanFormat
            Next
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base constructor restores the saved shape state, including the NumberOfStages
            ' property value.
            MyBase.New(info, context)

            ' Rebuilds the inner network so that it matches the restored stage count.
            Me.CreateBlocks()
        End Sub

        Protected Overrides Sub CreateProperties()
            ' Registers the property that NumberOfStagesProperty looks up by name; the public
            ' property declares 2 as its default value.
            Properties.Add(New IntegerProperty("NumberOfStages", 2, 2))
        End Sub

        Private Sub CreateBlocks()
            ' A stored count below 2 is reset to 2, and this branch builds no inner blocks in this
            ' call.
            If Me.NumberOfStages < 2 Then
                Me.NumberOfStagesProperty.Value = 2

            Else
                ' We don't want to add the ExportInput if it is already there 
                ' For example when we connect this block to the PID, the PID UpdateInputsAndOutputs method regenerates ExportedInput thus we want to keep it 
                ' If for example user wants to change exported input from numeric to bound, the PID UpdateInputsAndOutputs method regenerates it thus this new ExportedInput is the one I want not the old one
                If Me.InputPorts("Input") Is Nothing Then
                    ' The exported inputs get fixed positions inside the composite's inner
                    ' diagram.
                    Me.CreateExportedInput("Input", PortType.Numeric, New Point(30, 300))
                    Me.CreateExportedInput("Enable", PortType.Numeric, New Point(40, 350))
                End If

                ' Clears the old inner blocks and every exported output so that each rebuild
                ' starts empty; input ports are not cleared, so the Input and Enable ports checked
                ' above survive.
                Shapes.Clear()
                Me.OutputPorts.Clear()

                ' Counts other than 2, 3 and 4 match no case and leave the network empty; the
                ' NumberOfStages setter rejects such values.
                Select Case Me.NumberOfStages
                    Case 2
                        Me.CreateBlocksFor2Stages()
                    Case 3
                        Me.CreateBlocksFor3Stages()
                    Case 4
                        Me.CreateBlocksFor4Stages()
                End Select

            End If


        End Sub

#End Region

#Region "2 Stages"

        ''' <summary>
        ''' Two-stage network: the Enable-gated input x is compared with 50; at or below 50, Output1
        ''' is 2*x, and above 50 it is 2*(x-50), capped at 100. For example, x=30 gives Output1=60
        ''' and Output2 false, while x=80 gives Output1=60 and Output2 true.
        ''' </summary>
        Private Sub CreateBlocksFor2Stages()
            Dim const1 As InternalConstantNumeric = New InternalConstantNumeric
            Dim sub1 As Subtract = New Subtract
            Dim mult1 As Multiply = New Multiply
            Dim mult2 As Multiply = New Multiply
            Dim Const4 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Limiter1 As Limit = New Limit
            Dim Const6 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const5 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const3 As InternalConstantNumeric = New InternalConstantNumeric
            Dim switch1 As [Switch] = New [Switch]
            Dim Const2 As InternalConstantNumeric = New InternalConstantNumeric
            Dim GreaterThan1 As GreaterThan = New GreaterThan
            Dim Const9 As InternalConstantNumeric = New InternalConstantNumeric
            Dim switch2 As [Switch] = New [Switch]

            CreateExportedOutput("Output1", PortType.Numeric, New Point(900, 180))
            CreateExportedOutput("Output2", PortType.Numeric, New Point(770, 500))

            ' Links are created before the blocks are added to Shapes; the local variables hold
            ' every block until the Shapes.Add calls at the end.
            CreateLink(const1.OutputPorts("Output"), sub1.InputPorts("Input2"))
            CreateLink(sub1.OutputPorts("Output"), mult1.InputPorts("Input2"))
            CreateLink(mult1.OutputPorts("Output"), switch2.InputPorts("On"))
            CreateLink(mult2.OutputPorts("Output"), switch2.InputPorts("Off"))
            CreateLink(Const4.OutputPorts("Output"), mult1.InputPorts("Input1"))
            CreateLink(Limiter1.OutputPorts("Output"), OutputPorts("Output1"))
            CreateLink(Const6.OutputPorts("Output"), mult2.InputPorts("Input2"))
            CreateLink(Const5.OutputPorts("Output"), Limiter1.InputPorts("Low"))
            CreateLink(Const3.OutputPorts("Output"), Limiter1.InputPorts("High"))
            ' The gated value x fans out to the low-band multiplier, the high-band subtractor and
            ' the stage comparator.
            CreateLink(switch1.OutputPorts("Output"), mult2.InputPorts("Input1"))
            CreateLink(switch1.OutputPorts("Output"), sub1.InputPorts("Input1"))
            CreateLink(switch1.OutputPorts("Output"), GreaterThan1.InputPorts("Input1"))
            CreateLink(Const2.OutputPorts("Output"), switch1.InputPorts("Off"))
            ' The comparison result does two jobs: it is the stage-2 output, and it selects which
            ' scaled copy of x reaches the limiter.
            CreateLink(GreaterThan1.OutputPorts("Output"), switch2.InputPorts("Select"))
            CreateLink(GreaterThan1.OutputPorts("Output"), OutputPorts("Output2"))
            CreateLink(Const9.OutputPorts("Output"), GreaterThan1.InputPorts("Input2"))
            ' switch2 passes mult1 (upper band) when the comparison is true and mult2 (lower band)
            ' otherwise; the limiter then bounds the chosen value.
            CreateLink(switch2.OutputPorts("Output"), Limiter1.InputPorts("Input"))
            CreateLink(InputPorts("Input"), switch1.InputPorts("On"))
            CreateLink(InputPorts("Enable"), switch1.InputPorts("Select"))

            const1.Bounds = New Rectangle(80, 110, 30, 18)
            ' The 50 here and Const9's 50 must stay equal, so the band boundary and the stage-2
            ' switch point coincide.
            const1.SingleValue = 50
            sub1.Bounds = New Rectangle(210, 100, 100, 67)
            mult1.Bounds = New Rectangle(390, 100, 100, 67)
            mult2.Bounds = New Rectangle(280, 290, 100, 67)
            Const4.Bounds = New Rectangle(320, 180, 30, 18)
            ' A factor of 2 stretches each half of the 0-100 range back to 0-100.
            Const4.SingleValue = 2
            Limiter1.Bounds = New Rectangle(760, 150, 100, 84)
            Const6.Bounds = New Rectangle(200, 430, 30, 18)
            Const6.SingleValue = 2
            Const5.Bounds = New Rectangle(490, 190, 30, 18)
            Const3.Bounds = New Rectangle(490, 160, 30, 18)
            ' Const3 is the limiter's upper bound; Const5, wired to Low, keeps its default value.
            Const3.SingleValue = 100
            switch1.Bounds = New Rectangle(130, 290, 100, 84)
            ' Const2 feeds switch1's Off input and is passed on instead of the input when Enable
            ' does not select On; its value is left at the default.
            Const2.Bounds = New Rectangle(30, 320, 30, 18)
            GreaterThan1.Bounds = New Rectangle(450, 420, 100, 67)
            Const9.Bounds = New Rectangle(220, 510, 30, 18)
            Const9.SingleValue = 50
            switch2.Bounds = New Rectangle(590, 270, 100, 84)

            ' Adding the blocks to Shapes makes them part of the composite; the order of the Add
            ' calls does not change the links made above.
            Shapes.Add(const1)
            Shapes.Add(sub1)
            Shapes.Add(mult1)
            Shapes.Add(mult2)
            Shapes.Add(Const4)
            Shapes.Add(Limiter1)
            Shapes.Add(Const6)
            Shapes.Add(Const5)
            Shapes.Add(Const3)
            Shapes.Add(switch1)
            Shapes.Add(Const2)
            Shapes.Add(GreaterThan1)
            Shapes.Add(Const9)
            Shapes.Add(switch2)
        End Sub

#End Region

#Region "3 Stages"

        ''' <summary>
        ''' Three-stage network: the gated x is compared with 33.33 and 66.66, and Add1 sums the two
        ''' results into a band index of 0, 1 or 2 for the multiplexer. Each band's input is 3*(x -
        ''' lower edge). For example, x=50 gives index 1 and Output1=3*(50-33.33)=50.01, while x=80
        ''' gives index 2 and Output1=3*(80-66.66)=40.02.
        ''' </summary>
        Private Sub CreateBlocksFor3Stages()
            Dim Const1 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Sub1 As Subtract = New Subtract
            Dim Mult1 As Multiply = New Multiply
            Dim Mult2 As Multiply = New Multiply
            Dim Const2 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const4 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Switch1 As [Switch] = New [Switch]
            Dim Const5 As InternalConstantNumeric = New InternalConstantNumeric
            Dim GThan1 As GreaterThan = New GreaterThan
            Dim Const8 As InternalConstantNumeric = New InternalConstantNumeric
            Dim GThan2 As GreaterThan = New GreaterThan
            Dim Const10 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Sub2 As Subtract = New Subtract
            Dim Mult3 As Multiply = New Multiply
            Dim Const17 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const18 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Limit As Limit = New Limit
            Dim Const19 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const21 As InternalConstantNumeric = New InternalConstantNumeric
            ' Although it is named Switch2, this block is a Multiplexer with Input0 to Input2 and
            ' a numeric Select.
            Dim Switch2 As Multiplexer = New Multiplexer
            Dim Add1 As Add = New Add

            CreateExportedOutput("Output1", PortType.Numeric, New Point(930, 440))
            CreateExportedOutput("Output2", PortType.Numeric, New Point(770, 710))
            CreateExportedOutput("Output3", PortType.Numeric, New Point(800, 860))

            CreateLink(Const1.OutputPorts("Output"), Sub1.InputPorts("Input2"))
            CreateLink(Sub1.OutputPorts("Output"), Mult1.InputPorts("Input2"))
            ' Mult1, the 66.66 band, feeds Input2; Mult3, the 33.33 band, feeds Input1; and the
            ' unshifted Mult2 feeds Input0, so input order follows the band index from Add1.
            CreateLink(Mult1.OutputPorts("Output"), Switch2.InputPorts("Input2"))
            CreateLink(Mult2.OutputPorts("Output"), Switch2.InputPorts("Input0"))
            CreateLink(Const2.OutputPorts("Output"), Mult1.InputPorts("Input1"))
            CreateLink(Const4.OutputPorts("Output"), Mult2.InputPorts("Input2"))
            CreateLink(Switch1.OutputPorts("Output"), Mult2.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), GThan1.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), Sub1.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), Sub2.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), GThan2.InputPorts("Input1"))
            CreateLink(Const5.OutputPorts("Output"), Switch1.InputPorts("Off"))
            CreateLink(GThan1.OutputPorts("Output"), OutputPorts("Output2"))
            ' Each comparator output is both a stage output (Output2 and Output3) and an addend of
            ' the multiplexer index.
            CreateLink(GThan1.OutputPorts("Output"), Add1.InputPorts("Input1"))
            CreateLink(Const8.OutputPorts("Output"), GThan1.InputPorts("Input2"))
            CreateLink(GThan2.OutputPorts("Output"), OutputPorts("Output3"))
            CreateLink(GThan2.OutputPorts("Output"), Add1.InputPorts("Input2"))
            CreateLink(Const10.OutputPorts("Output"), GThan2.InputPorts("Input2"))
            CreateLink(Sub2.OutputPorts("Output"), Mult3.InputPorts("Input1"))
            CreateLink(Mult3.OutputPorts("Output"), Switch2.InputPorts("Input1"))
            CreateLink(Const17.OutputPorts("Output"), Limit.InputPorts("Low"))
            CreateLink(Const18.OutputPorts("Output"), Limit.InputPorts("High"))
            CreateLink(Limit.OutputPorts("Output"), OutputPorts("Output1"))
            CreateLink(Const19.OutputPorts("Output"), Sub2.InputPorts("Input2"))
            CreateLink(Const21.OutputPorts("Output"), Mult3.InputPorts("Input2"))
            CreateLink(Switch2.OutputPorts("Output"), Limit.InputPorts("Input"))
            ' The summed comparison count selects the band; for this to work the thresholds must
            ' stay in rising order, so that a higher count always means a higher band.
            CreateLink(Add1.OutputPorts("Output"), Switch2.InputPorts("Select"))
            CreateLink(InputPorts("Input"), Switch1.InputPorts("On"))
            CreateLink(InputPorts("Enable"), Switch1.InputPorts("Select"))

            Const1.Bounds = New Rectangle(80, 150, 30, 18)
            ' The thresholds 33.33 and 66.66 are rounded thirds; at x=100 the top band yields
            ' 3*33.34=100.02, which the limiter clips to 100.
            Const1.SingleValue = 66.66
            Sub1.Bounds = New Rectangle(210, 100, 100, 67)
            Mult1.Bounds = New Rectangle(390, 100, 100, 67)
            Mult2.Bounds = New Rectangle(280, 500, 100, 67)
            Const2.Bounds = New Rectangle(320, 180, 30, 18)
            Const2.SingleValue = 3
            Const4.Bounds = New Rectangle(200, 640, 30, 18)
            Const4.SingleValue = 3
            Switch1.Bounds = New Rectangle(130, 500, 100, 84)
            Const5.Bounds = New Rectangle(30, 530, 30, 18)
            GThan1.Bounds = New Rectangle(350, 620, 100, 67)
            Const8.Bounds = New Rectangle(190, 720, 30, 18)
            Const8.SingleValue = 33.33
            GThan2.Bounds = New Rectangle(350, 710, 100, 67)
            Const10.Bounds = New Rectangle(220, 840, 30, 18)
            Const10.SingleValue = 66.66
            Sub2.Bounds = New Rectangle(210, 230, 100, 67)
            Mult3.Bounds = New Rectangle(390, 230, 100, 67)
            Const17.Bounds = New Rectangle(740, 330, 30, 18)
            Const18.Bounds = New Rectangle(730, 280, 30, 18)
            ' Const18 is the limiter's High bound; Const17, wired to Low, keeps its default value.
            Const18.SingleValue = 100
            Limit.Bounds = New Rectangle(830, 250, 100, 84)
            Const19.Bounds = New Rectangle(80, 280, 30, 18)
            Const19.SingleValue = 33.33
            Const21.Bounds = New Rectangle(320, 310, 30, 18)
            Const21.SingleValue = 3
            ' The multiplexer is drawn taller than the other blocks to fit its extra inputs.
            Switch2.Bounds = New Rectangle(610, 300, 100, 220)
            Add1.Bounds = New Rectangle(510, 590, 100, 67)

            Shapes.Add(Const1)
            Shapes.Add(Sub1)
            Shapes.Add(Mult1)
            Shapes.Add(Mult2)
            Shapes.Add(Const2)
            Shapes.Add(Const4)
            Shapes.Add(Switch1)
            Shapes.Add(Const5)
            Shapes.Add(GThan1)
            Shapes.Add(Const8)
            Shapes.Add(GThan2)
            Shapes.Add(Const10)
            Shapes.Add(Sub2)
            Shapes.Add(Mult3)
            Shapes.Add(Const17)
            Shapes.Add(Const18)
            Shapes.Add(Limit)
            Shapes.Add(Const19)
            Shapes.Add(Const21)
            Shapes.Add(Switch2)
            Shapes.Add(Add1)
        End Sub

#End Region

#Region "4 Stages"

        ''' <summary>
        ''' Four-stage network: the gated x is compared with 25, 50 and 75, and the comparison
        ''' results are summed through Add2 and Add1 into a band index of 0 to 3. The selected band
        ''' input is 4*(x - lower edge), limited to 100. For example, x=60 exceeds 25 and 50 but not
        ''' 75, which gives index 2 and Output1=4*(60-50)=40; x=100 gives index 3 and 4*25=100.
        ''' </summary>
        Private Sub CreateBlocksFor4Stages()
            Dim Const1 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Sub1 As Subtract = New Subtract
            Dim Mult1 As Multiply = New Multiply
            Dim Mult2 As Multiply = New Multiply
            Dim Const2 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const4 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Switch1 As [Switch] = New [Switch]
            Dim Const5 As InternalConstantNumeric = New InternalConstantNumeric
            Dim GThan1 As GreaterThan = New GreaterThan
            Dim Const8 As InternalConstantNumeric = New InternalConstantNumeric
            Dim GThan2 As GreaterThan = New GreaterThan
            Dim Const10 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Sub2 As Subtract = New Subtract
            Dim Mult3 As Multiply = New Multiply
            Dim Const17 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const18 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Switch2 As Multiplexer = New Multiplexer
            Dim Add1 As Add = New Add
            Dim GThan3 As GreaterThan = New GreaterThan
            Dim Const22 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Add2 As Add = New Add
            Dim Const26 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Sub3 As Subtract = New Subtract
            Dim Const3 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const6 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Const7 As InternalConstantNumeric = New InternalConstantNumeric
            Dim Mult4 As Multiply = New Multiply
            Dim Limiter As Limit = New Limit

            CreateExportedOutput("Output1", PortType.Numeric, New Point(930, 440))
            CreateExportedOutput("Output2", PortType.Numeric, New Point(800, 820))
            CreateExportedOutput("Output3", PortType.Numeric, New Point(800, 860))
            CreateExportedOutput("Output4", PortType.Numeric, New Point(830, 940))

            CreateLink(Const1.OutputPorts("Output"), Sub1.InputPorts("Input2"))
            CreateLink(Sub1.OutputPorts("Output"), Mult1.InputPorts("Input2"))
            ' In this layout Mult1 (the 75 band, from Const1 and Const2) feeds Input3, unlike the
            ' three-stage layout where Mult1 feeds Input2.
            CreateLink(Mult1.OutputPorts("Output"), Switch2.InputPorts("Input3"))
            CreateLink(Mult2.OutputPorts("Output"), Switch2.InputPorts("Input0"))
            CreateLink(Const2.OutputPorts("Output"), Mult1.InputPorts("Input1"))
            CreateLink(Const4.OutputPorts("Output"), Mult2.InputPorts("Input2"))
            CreateLink(Switch1.OutputPorts("Output"), Mult2.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), GThan1.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), Sub1.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), Sub2.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), GThan2.InputPorts("Input1"))
            ' In this layout x also feeds GThan3 and Sub3, for the 75 threshold and the 25 band.
            CreateLink(Switch1.OutputPorts("Output"), GThan3.InputPorts("Input1"))
            CreateLink(Switch1.OutputPorts("Output"), Sub3.InputPorts("Input1"))
            CreateLink(Const5.OutputPorts("Output"), Switch1.InputPorts("Off"))
            CreateLink(GThan1.OutputPorts("Output"), OutputPorts("Output2"))
            CreateLink(GThan1.OutputPorts("Output"), Add1.InputPorts("Input1"))
            CreateLink(Const8.OutputPorts("Output"), GThan1.InputPorts("Input2"))
            CreateLink(GThan2.OutputPorts("Output"), OutputPorts("Output3"))
            CreateLink(GThan2.OutputPorts("Output"), Add2.InputPorts("Input1"))
            CreateLink(Const10.OutputPorts("Output"), GThan2.InputPorts("Input2"))
            CreateLink(Sub2.OutputPorts("Output"), Mult3.InputPorts("Input1"))
            CreateLink(Mult3.OutputPorts("Output"), Switch2.InputPorts("Input2"))
            CreateLink(Const17.OutputPorts("Output"), Sub2.InputPorts("Input2"))
            CreateLink(Const18.OutputPorts("Output"), Mult3.InputPorts("Input2"))
            CreateLink(Switch2.OutputPorts("Output"), Limiter.InputPorts("Input"))
            ' Add1's sum is the multiplexer index, so it must range over 0 to 3 to reach Input0
            ' through Input3.
            CreateLink(Add1.OutputPorts("Output"), Switch2.InputPorts("Select"))
            CreateLink(GThan3.OutputPorts("Output"), OutputPorts("Output4"))
            CreateLink(GThan3.OutputPorts("Output"), Add2.InputPorts("Input2"))
            CreateLink(Const22.OutputPorts("Output"), GThan3.InputPorts("Input2"))
            ' Add2 adds the 50 and 75 comparisons, and Add1 then adds the 25 comparison, giving
            ' the count of thresholds exceeded.
            CreateLink(Add2.OutputPorts("Output"), Add1.InputPorts("Input2"))
            CreateLink(Const26.OutputPorts("Output"), Sub3.InputPorts("Input2"))
            CreateLink(Sub3.OutputPorts("Output"), Mult4.InputPorts("Input1"))
            CreateLink(Const3.OutputPorts("Output"), Mult4.InputPorts("Input2"))
            CreateLink(Const6.OutputPorts("Output"), Limiter.InputPorts("High"))
            CreateLink(Const7.OutputPorts("Output"), Limiter.InputPorts("Low"))
            ' Mult4 carries the 25 band, 4*(x-25), into Input1.
            CreateLink(Mult4.OutputPorts("Output"), Switch2.InputPorts("Input1"))
            CreateLink(Limiter.OutputPorts("Output"), OutputPorts("Output1"))
            CreateLink(InputPorts("Input"), Switch1.InputPorts("On"))
            CreateLink(InputPorts("Enable"), Switch1.InputPorts("Select"))

            Const1.Bounds = New Rectangle(80, 150, 30, 18)
            ' Each band offset must equal its matching threshold: Const1 matches Const22 at 75,
            ' Const17 matches Const10 at 50, and Const26 matches Const8 at 25.
            Const1.SingleValue = 75
            Sub1.Bounds = New Rectangle(210, 100, 100, 67)
            Mult1.Bounds = New Rectangle(390, 100, 100, 67)
            Mult2.Bounds = New Rectangle(360, 500, 100, 67)
            Const2.Bounds = New Rectangle(320, 180, 30, 18)
            Const2.SingleValue = 4
            Const4.Bounds = New Rectangle(100, 670, 30, 18)
            Const4.SingleValue = 4
            Switch1.Bounds = New Rectangle(130, 500, 100, 84)
            Const5.Bounds = New Rectangle(30, 530, 30, 18)
            GThan1.Bounds = New Rectangle(330, 630, 100, 67)
            Const8.Bounds = New Rectangle(100, 730, 30, 18)
            Const8.SingleValue = 25
            GThan2.Bounds = New Rectangle(330, 720, 100, 67)
            Const10.Bounds = New Rectangle(90, 870, 30, 18)
            Const10.SingleValue = 50
            Sub2.Bounds = New Rectangle(210, 230, 100, 67)
            Mult3.Bounds = New Rectangle(390, 230, 100, 67)
            Const17.Bounds = New Rectangle(80, 280, 30, 18)
            Const17.SingleValue = 50
            Const18.Bounds = New Rectangle(320, 310, 30, 18)
            Const18.SingleValue = 4
            Switch2.Bounds = New Rectangle(720, 440, 100, 220)
            Add1.Bounds = New Rectangle(540, 590, 100, 67)
            GThan3.Bounds = New Rectangle(330, 810, 100, 67)
            Const22.Bounds = New Rectangle(110, 940, 30, 18)
            ' 75.0F is a Single literal; it stores the same value as the plain 75 used for Const1.
            Const22.SingleValue = 75.0F
            Add2.Bounds = New Rectangle(500, 760, 100, 67)
            Const26.Bounds = New Rectangle(70, 400, 30, 18)
            Const26.SingleValue = 25
            Sub3.Bounds = New Rectangle(200, 350, 100, 67)
            Const3.Bounds = New Rectangle(310, 430, 30, 18)
            Const3.SingleValue = 4
            Const6.Bounds = New Rectangle(720, 350, 30, 18)
            ' Const6 is the limiter's High bound; Const7, wired to Low, keeps its default value.
            Const6.SingleValue = 100
            Const7.Bounds = New Rectangle(720, 380, 30, 18)
            Mult4.Bounds = New Rectangle(380, 350, 100, 67)
            Limiter.Bounds = New Rectangle(800, 300, 100, 84)

            Shapes.Add(Const1)
            Shapes.Add(Sub1)
            Shapes.Add(Mult1)
            Shapes.Add(Mult2)
            Shapes.Add(Const2)
            Shapes.Add(Const4)
            Shapes.Add(Switch1)
            Shapes.Add(Const5)
            Shapes.Add(GThan1)
            Shapes.Add(Const8)
            Shapes.Add(GThan2)
            Shapes.Add(Const10)
            Shapes.Add(Sub2)
            Shapes.Add(Mult3)
            Shapes.Add(Const17)
            Shapes.Add(Const18)
            Shapes.Add(Switch2)
            Shapes.Add(Add1)
            Shapes.Add(GThan3)
            Shapes.Add(Const22)
            Shapes.Add(Add2)
            Shapes.Add(Const26)
            Shapes.Add(Sub3)
            Shapes.Add(Const3)
            Shapes.Add(Const6)
            Shapes.Add(Const7)
            Shapes.Add(Mult4)
            Shapes.Add(Limiter)
        End Sub

#End Region

#Region "Inherited"


        ''' <summary>
        ''' The copy starts as a fresh default instance built by the parameterless constructor;
        ''' CopyShapeProperties then transfers this block's settings onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim c As MultiStagesWithModulation = New MultiStagesWithModulation

            CopyShapeProperties(c)

            Return c
        End Function

        Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
            ' The snapshot is taken before any rebuild, so the state captured belongs to the block
            ' as it was before the change.
            Dim old As BlockState = New BlockState(Me)

            ' Only a change to the stage count rebuilds the network; changes to any other property
            ' skip straight to reformatting and restoring.
            If prop Is NumberOfStagesProperty Then
                ' Resources are released before CreateBlocks discards the inner blocks and are
                ' reassigned after the new network exists.
                DeassignResources()

                Me.CreateBlocks()

                AssignResources()
            End If

            ' Loop through all outputs and set to binary states
            For i = 1 To Me.OutputPorts.Count - 1
                ' The rebuild recreates the outputs, so their boolean format is applied again
                ' here; Output1, at index 0, stays numeric.
                Me.OutputPorts.Item(i).Format = New BooleanFormat
            Next

            ' The state captured before the change is applied back onto the block after the
            ' rebuild.
            old.Restore(Me)

            ' The base handler runs last, after the network and formats are already up to date.
            MyBase.OnPropertyChanged(prop, oldValue, newValue)
        End Sub

#End Region

    End Class
End Namespace
