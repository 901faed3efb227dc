' Builds an optimum start/stop block as a fixed network of inner comparison, logic, switch and
' Linear blocks, wired between nine exported inputs and three exported outputs. CurrentState and
' NextState are compared with enum constants, and TimeToNextState is tested against StartTime or
' StopTime; together these decide whether a start window or a stop window is active. In an active,
' enabled window, OptSetPoint comes from the Linear block, whose end points swap between the two
' windows. Otherwise OptSetPoint is OccSp or UnoccSp, chosen by CurrentState. The two status
' outputs compare Temperature with that setpoint, and both constructors call CreateBlocks, so new
' and deserialized instances rebuild the same network.
Imports System.Drawing.Design
Imports RALNEZO.Shared.Configuration
Imports System.Drawing
Imports System.Runtime.Serialization


Namespace Shapes.Blocks

    <Serializable, ContextualHelp(124)> Public Class OptimumStartStop

        Inherits CompositeBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Optimum Start/Stop"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("OptimumStartStop")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Hvac
            End Get
        End Property

        ''' <summary>
        ''' Sets the symbol width, then builds the internal network; Clone relies on this
        ''' constructor to give each copy its own network.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Width = 168

            Me.CreateBlocks()

        End Sub

        ''' <summary>
        ''' Deserialization path: after the base restores its state, CreateBlocks rebuilds the same
        ''' inner blocks and links, without the Width assignment the public constructor makes.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            Me.CreateBlocks()

        End Sub

        ''' <summary>
        ''' Declares the inner blocks, exports the ports, links everything, sets constants and
        ''' layout, then adds each block to Shapes; each call creates a fresh set, and each
        ''' constructor calls it exactly once.
        ''' </summary>
        Public Sub CreateBlocks()

            Me.PageSize = New Size(1575, 1181)

            ' START-UP SECTION

            ''Blocks definition start up
            Dim constant_0 As New InternalConstantEnum
            ' Start window: equal_0_0 and equal_0_1 test CurrentState and NextState, and_0_0
            ' combines them, and and_0_1 adds the StartTime test from lessorEqual_Start.
            Dim and_0_0 As New [And]
            Dim equal_0_0 As New [Equal]

            Dim constant_0_1 As New InternalConstantEnum
            Dim equal_0_1 As New [Equal]

            Dim and_0_1 As New [And]
            Dim lessorEqual_Start As New [LessOrEqual]

            ' The Linear block turns TimeToNextState into the setpoint used inside a window; its
            ' X1, Y1 and Y2 come from the window switches below, and X2 comes from constant_addr.
            Dim addr_StartSP As New Linear
            Dim constant_addr As New InternalConstantNumeric

            ' Final setpoint selector: On takes the Linear output, Off takes switchNumeric, and
            ' and_1_3 picks between them.
            Dim switch_StartSP As New Switch

            Dim equal_0_2 As New [Equal]
            Dim constant_Start As New InternalConstantEnum
            Dim constant_Stop As New InternalConstantEnum
            Dim equal_0_3 As New [Equal]
            Dim or_0_0 As New [Or]
            ' Setpoint used outside an active window: OccSp when or_0_0 is true, UnoccSp
            ' otherwise.
            Dim switchNumeric As New Switch

            ''Blocks definition Stop
            Dim constant_1 As New InternalConstantEnum
            ' The stop window mirrors the start window with the state roles swapped: NextState is
            ' compared with constant_1 (value 1) and CurrentState with constant_3.
            Dim equal_1_1 As New [Equal]
            Dim and_1_1 As New [And]
            Dim and_1_2 As New [And]
            Dim equal_1_2 As New [Equal]
            Dim constant_3 As New InternalConstantEnum
            Dim or_1_1 As New [Or]
            Dim lessorEqual_Stop As New [LessOrEqual]
            Dim switch_occSPStop As New Switch
            Dim switch_unoccSPStop As New Switch
            Dim and_1_3 As New [And]
            ' Chooses X1 for the Linear block: StartTime in the start window, StopTime otherwise.
            Dim swStartTime As New Switch
            ' lessThan3_0_0 and GreaterThanX_1_2 both compare Temperature (Input1) with the final
            ' setpoint (Input2).
            Dim lessThan3_0_0 As New LessThan
            Dim and_1_4 As New [And]
            Dim and_2_2 As New [And]

            Dim GreaterThanX_1_2 As New GreaterThan
            Dim and_2_3 As New [And]
            Dim and_2_4 As New [And]
            ' Compares UnoccSp (Input1) with OccSp (Input2) to decide which temperature comparison
            ' counts for start and which for stop.
            Dim lessThanX_3_1 As New LessThan

            ' sw_3_1 feeds the start status and sw_3_2 feeds the stop status; they take the two
            ' temperature comparisons in opposite order, so the shared lessThanX_3_1 result always
            ' hands them different tests.
            Dim sw_3_1 As New Switch
            Dim sw_3_2 As New Switch

            ''Generate Input Ports
            MyBase.CreateExportedInput("Temperature", PortType.Numeric, New System.Drawing.Point(60, 60))
            ' The port names are what the links below look up through InputPorts and OutputPorts,
            ' so renaming a port here means changing every matching lookup; the Points place the
            ' ports on the inner page.
            MyBase.CreateExportedInput("OccSp", PortType.Numeric, New System.Drawing.Point(60, 684))
            MyBase.CreateExportedInput("UnoccSp", PortType.Numeric, New System.Drawing.Point(60, 636))
            MyBase.CreateExportedInput("CurrentState", PortType.Numeric, New System.Drawing.Point(48, 96))
            MyBase.CreateExportedInput("NextState", PortType.Numeric, New System.Drawing.Point(48, 180))
            MyBase.CreateExportedInput("TimeToNextState", PortType.Numeric, New System.Drawing.Point(48, 300))
            MyBase.CreateExportedInput("StartTime", PortType.Numeric, New System.Drawing.Point(48, 336))
            MyBase.CreateExportedInput("StopTime", PortType.Numeric, New System.Drawing.Point(48, 492))
            MyBase.CreateExportedInput("Enable", PortType.Numeric, New System.Drawing.Point(420, 528))

            ''Generate Output Ports 
            MyBase.CreateExportedOutput("OptSetPoint", PortType.Numeric, New System.Drawing.Point(1464, 756))
            ' OptSetPoint carries the chosen setpoint, and the two status outputs carry the
            ' Enable-gated start and stop results.
            MyBase.CreateExportedOutput("OptStartStatus", PortType.Numeric, New System.Drawing.Point(1464, 432))
            MyBase.CreateExportedOutput("OptStopStatus", PortType.Numeric, New System.Drawing.Point(1464, 564))


            ''START-UP SECTION


            Block.CreateLink(constant_0.OutputPorts("Output"), equal_0_0.InputPorts("Input2"))
            ' and_0_0 (both state tests) feeds and_0_1, whose other input is the StartTime test
            ' linked further down.
            Block.CreateLink(and_0_0.OutputPorts("Output"), and_0_1.InputPorts("Input1"))

            Block.CreateLink(equal_0_0.OutputPorts("Output"), and_0_0.InputPorts("Input1"))

            Block.CreateLink(constant_0_1.OutputPorts("Output"), equal_0_1.InputPorts("Input2"))
            Block.CreateLink(equal_0_1.OutputPorts("Output"), and_0_0.InputPorts("Input2"))


            ' and_0_1 is the start-window flag: besides opening the setpoint switch through
            ' or_1_1, it flips the three window switches to their start values and gates the start
            ' status through and_1_4.
            Block.CreateLink(and_0_1.OutputPorts("Output"), or_1_1.InputPorts("Input1"))
            Block.CreateLink(and_0_1.OutputPorts("Output"), switch_occSPStop.InputPorts("Select"))
            Block.CreateLink(and_0_1.OutputPorts("Output"), switch_unoccSPStop.InputPorts("Select"))
            Block.CreateLink(and_0_1.OutputPorts("Output"), swStartTime.InputPorts("Select"))
            Block.CreateLink(and_0_1.OutputPorts("Output"), and_1_4.InputPorts("Input1"))





            Block.CreateLink(lessorEqual_Start.OutputPorts("Output"), and_0_1.InputPorts("Input2"))

            ' The Linear output is only the On branch, so it reaches OptSetPoint only while
            ' and_1_3 selects On.
            Block.CreateLink(addr_StartSP.OutputPorts("Output"), switch_StartSP.InputPorts("On"))
            Block.CreateLink(constant_addr.OutputPorts("Output"), addr_StartSP.InputPorts("X2"))

            Block.CreateLink(switch_StartSP.OutputPorts("Output"), MyBase.OutputPorts("OptSetPoint"))
            ' The final setpoint also feeds both temperature comparisons, so the status outputs
            ' are judged against whatever OptSetPoint currently carries.
            Block.CreateLink(switch_StartSP.OutputPorts("Output"), lessThan3_0_0.InputPorts("Input2"))
            Block.CreateLink(switch_StartSP.OutputPorts("Output"), GreaterThanX_1_2.InputPorts("Input2"))


            ' or_0_0 is true when CurrentState equals constant_Start or constant_Stop (2).
            Block.CreateLink(equal_0_2.OutputPorts("Output"), or_0_0.InputPorts("Input1"))

            Block.CreateLink(constant_Start.OutputPorts("Output"), equal_0_2.InputPorts("Input2"))
            Block.CreateLink(constant_Stop.OutputPorts("Output"), equal_0_3.InputPorts("Input2"))
            Block.CreateLink(equal_0_3.OutputPorts("Output"), or_0_0.InputPorts("Input2"))

            Block.CreateLink(or_0_0.OutputPorts("Output"), switchNumeric.InputPorts("Select"))
            Block.CreateLink(switchNumeric.OutputPorts("Output"), switch_StartSP.InputPorts("Off"))


            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


            Block.CreateLink(constant_1.OutputPorts("Output"), equal_1_1.InputPorts("Input2"))
            Block.CreateLink(equal_1_1.OutputPorts("Output"), and_1_1.InputPorts("Input2"))
            Block.CreateLink(and_1_1.OutputPorts("Output"), and_1_2.InputPorts("Input1"))
            ' and_1_2 is the stop-window flag: it joins the start flag in or_1_1 and gates the
            ' stop status through and_2_3.
            Block.CreateLink(and_1_2.OutputPorts("Output"), or_1_1.InputPorts("Input2"))
            Block.CreateLink(and_1_2.OutputPorts("Output"), and_2_3.InputPorts("Input1"))

            Block.CreateLink(equal_1_2.OutputPorts("Output"), and_1_1.InputPorts("Input1"))
            Block.CreateLink(constant_3.OutputPorts("Output"), equal_1_2.InputPorts("Input2"))

            ' and_1_3 is (start window or stop window) and Enable; with Enable false, the setpoint
            ' always falls back to switchNumeric.
            Block.CreateLink(or_1_1.OutputPorts("Output"), and_1_3.InputPorts("Input1"))
            Block.CreateLink(lessorEqual_Stop.OutputPorts("Output"), and_1_2.InputPorts("Input2"))

            ' In the start window the Linear points are Y1=UnoccSp, Y2=OccSp, X1=StartTime;
            ' otherwise Y1=OccSp, Y2=UnoccSp, X1=StopTime. Example: UnoccSp 16, OccSp 21 and
            ' StartTime 60 give points (60, 16) and (X2, 21) during a start window.
            Block.CreateLink(switch_occSPStop.OutputPorts("Output"), addr_StartSP.InputPorts("Y1"))
            Block.CreateLink(switch_unoccSPStop.OutputPorts("Output"), addr_StartSP.InputPorts("Y2"))
            Block.CreateLink(and_1_3.OutputPorts("Output"), switch_StartSP.InputPorts("Select"))
            Block.CreateLink(swStartTime.OutputPorts("Output"), addr_StartSP.InputPorts("X1"))


            ' When UnoccSp is below OccSp, sw_3_1 passes Temperature < setpoint and sw_3_2 passes
            ' Temperature > setpoint; otherwise the two tests are swapped.
            Block.CreateLink(lessThan3_0_0.OutputPorts("Output"), sw_3_1.InputPorts("On"))
            Block.CreateLink(lessThan3_0_0.OutputPorts("Output"), sw_3_2.InputPorts("Off"))
            ' OptStartStatus is Enable and the start window and sw_3_1's test. Example: UnoccSp
            ' 16, OccSp 21, Temperature 18 and setpoint 19 in an enabled start window give 1.
            Block.CreateLink(and_1_4.OutputPorts("Output"), and_2_2.InputPorts("Input2"))

            Block.CreateLink(and_2_2.OutputPorts("Output"), MyBase.OutputPorts("OptStartStatus"))

            Block.CreateLink(GreaterThanX_1_2.OutputPorts("Output"), sw_3_1.InputPorts("Off"))
            Block.CreateLink(GreaterThanX_1_2.OutputPorts("Output"), sw_3_2.InputPorts("On"))

            ' OptStopStatus is built the same way from the stop window and sw_3_2's test.
            Block.CreateLink(and_2_3.OutputPorts("Output"), and_2_4.InputPorts("Input2"))
            Block.CreateLink(and_2_4.OutputPorts("Output"), MyBase.OutputPorts("OptStopStatus"))

            Block.CreateLink(lessThanX_3_1.OutputPorts("Output"), sw_3_2.InputPorts("Select"))
            Block.CreateLink(lessThanX_3_1.OutputPorts("Output"), sw_3_1.InputPorts("Select"))

            Block.CreateLink(sw_3_1.OutputPorts("Output"), and_1_4.InputPorts("Input2"))
            Block.CreateLink(sw_3_2.OutputPorts("Output"), and_2_3.InputPorts("Input2"))


            ' Temperature feeds only the two comparisons; the setpoint path does not depend on it.
            Block.CreateLink(MyBase.InputPorts("Temperature"), lessThan3_0_0.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("Temperature"), GreaterThanX_1_2.InputPorts("Input1"))

            ' OccSp and UnoccSp are wired crosswise into the two window switches, so each switch
            ' outputs one of the two values and selecting On swaps them.
            Block.CreateLink(MyBase.InputPorts("OccSp"), switch_occSPStop.InputPorts("Off"))
            Block.CreateLink(MyBase.InputPorts("OccSp"), switch_unoccSPStop.InputPorts("On"))
            Block.CreateLink(MyBase.InputPorts("OccSp"), switchNumeric.InputPorts("On"))
            Block.CreateLink(MyBase.InputPorts("OccSp"), lessThanX_3_1.InputPorts("Input2"))

            Block.CreateLink(MyBase.InputPorts("UnoccSp"), switch_occSPStop.InputPorts("On"))
            Block.CreateLink(MyBase.InputPorts("UnoccSp"), switch_unoccSPStop.InputPorts("Off"))
            Block.CreateLink(MyBase.InputPorts("UnoccSp"), switchNumeric.InputPorts("Off"))
            Block.CreateLink(MyBase.InputPorts("UnoccSp"), lessThanX_3_1.InputPorts("Input1"))

            ' CurrentState feeds four equality tests and NextState feeds two; all of them compare
            ' against the enum constants.
            Block.CreateLink(MyBase.InputPorts("CurrentState"), equal_0_0.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("CurrentState"), equal_0_2.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("CurrentState"), equal_0_3.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("CurrentState"), equal_1_2.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("NextState"), equal_0_1.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("NextState"), equal_1_1.InputPorts("Input1"))
            ' TimeToNextState drives both window time tests and the Linear input.
            Block.CreateLink(MyBase.InputPorts("TimeToNextState"), lessorEqual_Start.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("TimeToNextState"), addr_StartSP.InputPorts("Input"))
            Block.CreateLink(MyBase.InputPorts("TimeToNextState"), lessorEqual_Stop.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("StartTime"), lessorEqual_Start.InputPorts("Input2"))
            Block.CreateLink(MyBase.InputPorts("StartTime"), swStartTime.InputPorts("On"))
            Block.CreateLink(MyBase.InputPorts("StopTime"), lessorEqual_Stop.InputPorts("Input2"))
            Block.CreateLink(MyBase.InputPorts("StopTime"), swStartTime.InputPorts("Off"))

            ' Enable gates the setpoint selector and each status output separately, not the window
            ' flags themselves.
            Block.CreateLink(MyBase.InputPorts("Enable"), and_1_3.InputPorts("Input2"))
            Block.CreateLink(MyBase.InputPorts("Enable"), and_2_2.InputPorts("Input1"))
            Block.CreateLink(MyBase.InputPorts("Enable"), and_2_4.InputPorts("Input1"))

            ' Only constant_0, constant_Stop and constant_1 get a SingleValue; constant_0_1,
            ' constant_Start, constant_3 and constant_addr keep whatever value the block is
            ' created with, which then decides their equality tests and the Linear point X2.
            constant_0.SingleValue = 1
            constant_addr.Name = "Analog Constant"


            ' Bounds place each block on the inner page sized by PageSize; they don't change the
            ' wiring.
            constant_0.Bounds = New Rectangle(48, 120, 48, 12)
            and_0_0.Bounds = New Rectangle(444, 84, 96, 60)
            ' Both AND blocks of the start chain are named Start, and both AND blocks of the stop
            ' chain are named Stop.
            and_0_0.Name = "Start"
            equal_0_0.Bounds = New Rectangle(312, 72, 96, 60)
            constant_0_1.Bounds = New Rectangle(48, 228, 48, 12)
            equal_0_1.Bounds = New Rectangle(312, 144, 96, 60)
            and_0_1.Bounds = New Rectangle(576, 84, 96, 60)
            and_0_1.Name = "Start"
            lessorEqual_Start.Bounds = New Rectangle(312, 216, 96, 60)
            addr_StartSP.Bounds = New Rectangle(492, 672, 96, 96)
            constant_addr.Bounds = New Rectangle(480, 804, 48, 12)
            switch_StartSP.Bounds = New Rectangle(804, 732, 96, 72)
            equal_0_2.Bounds = New Rectangle(216, 852, 96, 60)
            constant_Start.Bounds = New Rectangle(48, 912, 48, 12)
            constant_Stop.SingleValue = 2
            constant_Stop.Bounds = New Rectangle(48, 1020, 48, 12)
            equal_0_3.Bounds = New Rectangle(216, 960, 96, 60)
            or_0_0.Bounds = New Rectangle(360, 912, 96, 60)
            switchNumeric.Bounds = New Rectangle(504, 876, 96, 72)
            constant_1.SingleValue = 1
            constant_1.Bounds = New Rectangle(48, 516, 48, 12)
            equal_1_1.Bounds = New Rectangle(312, 384, 96, 60)
            and_1_1.Bounds = New Rectangle(444, 336, 96, 60)
            and_1_1.Name = "Stop"
            and_1_2.Bounds = New Rectangle(576, 336, 96, 60)
            and_1_2.Name = "Stop"
            equal_1_2.Bounds = New Rectangle(312, 312, 96, 60)
            constant_3.Bounds = New Rectangle(48, 420, 48, 12)
            or_1_1.Bounds = New Rectangle(720, 192, 96, 60)
            lessorEqual_Stop.Bounds = New Rectangle(312, 456, 96, 60)
            switch_occSPStop.Bounds = New Rectangle(324, 660, 96, 72)
            switch_unoccSPStop.Bounds = New Rectangle(324, 756, 96, 72)
            and_1_3.Bounds = New Rectangle(516, 444, 96, 60)
            swStartTime.Bounds = New Rectangle(324, 564, 96, 72)
            lessThan3_0_0.Bounds = New Rectangle(972, 816, 96, 60)
            and_1_4.Bounds = New Rectangle(1092, 444, 96, 60)
            and_2_2.Bounds = New Rectangle(1284, 408, 96, 60)
            GreaterThanX_1_2.Bounds = New Rectangle(972, 924, 96, 60)
            and_2_3.Bounds = New Rectangle(1092, 588, 96, 60)
            and_2_4.Bounds = New Rectangle(1272, 552, 96, 60)
            lessThanX_3_1.Bounds = New Rectangle(732, 972, 120, 60)
            sw_3_1.Bounds = New Rectangle(1128, 816, 96, 72)
            sw_3_2.Bounds = New Rectangle(1140, 936, 96, 72)


            ' Adds each of the 37 blocks declared above to this composite's Shapes.
            MyBase.Shapes.Add(constant_0)
            MyBase.Shapes.Add(and_0_0)
            MyBase.Shapes.Add(equal_0_0)
            MyBase.Shapes.Add(constant_0_1)
            MyBase.Shapes.Add(equal_0_1)
            MyBase.Shapes.Add(and_0_1)
            MyBase.Shapes.Add(lessorEqual_Start)
            MyBase.Shapes.Add(addr_StartSP)
            MyBase.Shapes.Add(constant_addr)
            MyBase.Shapes.Add(switch_StartSP)
            MyBase.Shapes.Add(equal_0_2)
            MyBase.Shapes.Add(constant_Start)
            MyBase.Shapes.Add(constant_Stop)
            MyBase.Shapes.Add(equal_0_3)
            MyBase.Shapes.Add(or_0_0)
            MyBase.Shapes.Add(switchNumeric)
            MyBase.Shapes.Add(constant_1)
            MyBase.Shapes.Add(equal_1_1)
            MyBase.Shapes.Add(and_1_1)
            MyBase.Shapes.Add(and_1_2)
            MyBase.Shapes.Add(equal_1_2)
            MyBase.Shapes.Add(constant_3)
            MyBase.Shapes.Add(or_1_1)
            MyBase.Shapes.Add(lessorEqual_Stop)
            MyBase.Shapes.Add(switch_occSPStop)
            MyBase.Shapes.Add(switch_unoccSPStop)
            MyBase.Shapes.Add(and_1_3)
            MyBase.Shapes.Add(swStartTime)
            MyBase.Shapes.Add(lessThan3_0_0)
            MyBase.Shapes.Add(and_1_4)
            MyBase.Shapes.Add(and_2_2)
            MyBase.Shapes.Add(GreaterThanX_1_2)
            MyBase.Shapes.Add(and_2_3)
            MyBase.Shapes.Add(and_2_4)
            MyBase.Shapes.Add(lessThanX_3_1)
            MyBase.Shapes.Add(sw_3_1)
            MyBase.Shapes.Add(sw_3_2)


        End Sub


        ''' <summary>
        ''' Builds a fresh instance through the public constructor, which gives it its own inner
        ''' network, then passes it to CopyShapeProperties.
        ''' </summary>
        Public Overrides Function Clone() As Shape

            Dim cloned As New OptimumStartStop()
            CopyShapeProperties(cloned)

            Return cloned

        End Function

    End Class

End Namespace
