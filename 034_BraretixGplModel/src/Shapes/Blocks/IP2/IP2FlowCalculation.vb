' Builds a composite flow-calculation block whose output Flow is KFactor multiplied by the square
' root of DiffPressure, with DiffPressure first passed through a Maximum against a constant. The
' inputs are republished as named tags. Matching IncomingTag and OutgoingTag pairs carry values
' across the diagram by TagName instead of drawn links. Two conditional sub-blocks write BACnet
' analog values: KFactor_Calc derives a K factor from a calibration flow, and Flow_CalibReset
' writes a constant to the Flow_Calib value. Both constructors call CreateBlocks, so every
' instance, including a deserialized one, gets this internal network.
Imports System.Runtime.Serialization
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Xml.Serialization
Imports Braretix.Gpl.Model.Shapes
Imports System.ComponentModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared

Namespace Shapes.Blocks.IP2
<Serializable>
<SinglePlatformRequirementAttribute("IP2")>
<ContextualHelpAttribute(922)>
Public Class IP2FlowCalculation
    Inherits CompositeBlock
 
    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Flow Calculation"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("PressureSensor")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
        Get
            Return BlockCategory.IntegratedValue
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        ' The internal network has to exist before the width is set and before Clone copies
        ' properties onto a new instance.
        CreateBlocks()
        
        Width =  168
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        ' The internal shapes are built here as well, so a change to CreateBlocks also changes
        ' diagrams loaded from storage.
        CreateBlocks()
    End Sub

    ''' <summary>
    ''' Left empty, so this block adds no editable properties; all of its behaviour comes from the
    ''' fixed wiring in CreateBlocks.
    ''' </summary>
    Protected Overrides Sub CreateProperties()
        
    End Sub
    
    ''' <summary>
    ''' Creates the shapes, exported ports, links, layout and the contents of the two conditional
    ''' sub-blocks, in that order. The links look up ports by name, so each exported port must be
    ''' created before a link refers to it.
    ''' </summary>
    Public Sub CreateBlocks()
        
        PageSize = New Size(1100, 850)
        Dim sbBlock36 = New SquareRoot()
        Dim sbBlock37 = New Multiply()
        Dim sbBlock42 = New NotEqual()
        Dim sbBlock44 = New InternalConstantNumeric()
        Dim sbBlock33 = New OutgoingTag()
        Dim sbBlock34 = New SimpleConditionalBlock()
        Dim sbBlock45 = New IncomingTag()
        Dim sbBlock46 = New OutgoingTag()
        Dim sbBlock47 = New OutgoingTag()
        Dim sbBlock38 = New IncomingTag()
        Dim sbBlock48 = New InternalConstantNumeric()
        Dim sbBlock49 = New IncomingTag()
        Dim sbBlock30 = New [And]()
        Dim sbBlock31 = New OutgoingTag()
        Dim sbBlock50 = New IncomingTag()
        Dim sbBlock51 = New OutgoingTag()
        Dim sbBlock52 = New IncomingTag()
        Dim sbBlock40 = New SimpleConditionalBlock()
        Dim sbBlock53 = New IncomingTag()
        Dim sbBlock54 = New IncomingTag()
        Dim sbBlock35 = New NotEqual()
        Dim sbBlock39 = New OutgoingTag()
        Dim sbBlock43 = New OutgoingTag()
        Dim sbBlock55 = New IncomingTag()
        Dim sbBlock56 = New IncomingTag()
        Dim sbBlock41 = New Maximum()
        Dim sbBlock32 = New InternalConstantNumeric()

        ' ========================== Create Exported ports ===========================
        CreateExportedInput("DiffPressure", PortType.Number, New Point(36, 144))
        ' The Point arguments place the ports on the inner diagram. Links and tags below find
        ' these ports only by their string names.
        CreateExportedInput("KFactor", PortType.Number, New Point(36, 48))
        CreateExportedInput("KFactorNum", PortType.Number, New Point(36, 24))
        CreateExportedInput("FlowCalib", PortType.Number, New Point(36, 60))
        CreateExportedInput("FlowCalibNum", PortType.Number, New Point(36, 36))
        CreateExportedOutput("Flow", PortType.Number, New Point(924, 144))
        
        ' These exported inputs become ports of KFactor_Calc itself. The links at the end of this
        ' method wire the same ports to the blocks inside it.
        sbBlock34.CreateExportedInput("FlowCalib", PortType.Number, New Point(84, 84))
        sbBlock34.CreateExportedInput("SqrtDP", PortType.Number, New Point(84, 96))
        sbBlock34.CreateExportedInput("KFactorNum", PortType.Number, New Point(396, 72))

        ' Flow_CalibReset takes only the analog value number from outside. The value it writes is
        ' an internal constant.
        sbBlock40.CreateExportedInput("FlowCalibNum", PortType.Number, New Point(396, 156))
        
        ' ========================= Create internal links ========================
        Block.CreateLink(sbBlock36.OutputPorts.Item("Output"), sbBlock37.InputPorts.Item("Input1"))
        ' The square root drives the flow product and is also published as the SqrtDP tag, which
        ' the enable test and the K factor division read back.
        Block.CreateLink(sbBlock36.OutputPorts.Item("Output"), sbBlock33.InputPorts.Item("Input"))
        ' Flow = sqrt(max(DiffPressure, constant)) × KFactor_Value. For example, DiffPressure 16
        ' and KFactor 50 give 4 × 50 = 200.
        Block.CreateLink(sbBlock37.OutputPorts.Item("Output"), OutputPorts.Item("Flow"))
        ' The result of comparing FlowCalib_Value with a constant is used in two places. It
        ' enables Flow_CalibReset directly through the EnFlow_CalibReset tag, and it is one of the
        ' two conditions for the K factor calculation.
        Block.CreateLink(sbBlock42.OutputPorts.Item("Output"), sbBlock30.InputPorts.Item("Input1"))
        Block.CreateLink(sbBlock42.OutputPorts.Item("Output"), sbBlock51.InputPorts.Item("Input"))
        Block.CreateLink(sbBlock44.OutputPorts.Item("Output"), sbBlock42.InputPorts.Item("Input2"))
        Block.CreateLink(sbBlock45.OutputPorts.Item("Output"), sbBlock34.InputPorts.Item("SqrtDP"))
        Block.CreateLink(sbBlock38.OutputPorts.Item("Output"), sbBlock34.InputPorts.Item("KFactorNum"))
        Block.CreateLink(sbBlock48.OutputPorts.Item("Output"), sbBlock35.InputPorts.Item("Input2"))
        ' SqrtDP is compared with a constant, so the K factor division is enabled only when this
        ' comparison is also true.
        Block.CreateLink(sbBlock49.OutputPorts.Item("Output"), sbBlock35.InputPorts.Item("Input1"))
        ' KFactor_Calc runs only when both comparisons hold. Its Enabled input arrives through the
        ' EnKFactor_Calc tag.
        Block.CreateLink(sbBlock30.OutputPorts.Item("Output"), sbBlock31.InputPorts.Item("Input"))
        Block.CreateLink(sbBlock50.OutputPorts.Item("Output"), sbBlock34.InputPorts.Item("FlowCalib"))
        Block.CreateLink(sbBlock52.OutputPorts.Item("Output"), sbBlock40.InputPorts.Item("FlowCalibNum"))
        ' The Enabled port is not created in this method. It is looked up by name on the
        ' conditional block.
        Block.CreateLink(sbBlock53.OutputPorts.Item("Output"), sbBlock34.InputPorts.Item("Enabled"))
        Block.CreateLink(sbBlock54.OutputPorts.Item("Output"), sbBlock40.InputPorts.Item("Enabled"))
        Block.CreateLink(sbBlock35.OutputPorts.Item("Output"), sbBlock30.InputPorts.Item("Input2"))
        Block.CreateLink(sbBlock55.OutputPorts.Item("Output"), sbBlock37.InputPorts.Item("Input2"))
        Block.CreateLink(sbBlock56.OutputPorts.Item("Output"), sbBlock42.InputPorts.Item("Input1"))
        ' The Maximum stops DiffPressure from going below the constant at sbBlock32 before the
        ' square root is taken.
        Block.CreateLink(sbBlock41.OutputPorts.Item("Output"), sbBlock36.InputPorts.Item("Input"))
        Block.CreateLink(sbBlock32.OutputPorts.Item("Output"), sbBlock41.InputPorts.Item("Input2"))
        Block.CreateLink(InputPorts.Item("DiffPressure"), sbBlock41.InputPorts.Item("Input1"))
        ' The exported inputs are turned into tags here. Their values reach the blocks that use
        ' them through the IncomingTag shapes with the same TagName.
        Block.CreateLink(InputPorts.Item("KFactorNum"), sbBlock46.InputPorts.Item("Input"))
        Block.CreateLink(InputPorts.Item("FlowCalibNum"), sbBlock47.InputPorts.Item("Input"))
        Block.CreateLink(InputPorts.Item("KFactor"), sbBlock39.InputPorts.Item("Input"))
        Block.CreateLink(InputPorts.Item("FlowCalib"), sbBlock43.InputPorts.Item("Input"))

        ' ========================= Size shapes ===================================
        sbBlock36.Bounds = New Rectangle(408, 120, 96, 48)
        sbBlock37.Bounds = New Rectangle(756, 120, 96, 60)
        sbBlock42.Bounds = New Rectangle(204, 192, 120, 60)
        sbBlock44.Bounds = New Rectangle(36, 228, 96, 12)
        ' A tag name must match its IncomingTag partners character for character. Otherwise the
        ' value silently stops reaching them.
        sbBlock33.TagName = "SqrtDP"
        sbBlock33.Bounds = New Rectangle(564, 132, 96, 12)
        sbBlock34.PageSize = New Size(1100, 850)
        sbBlock34.Bounds = New Rectangle(204, 348, 156, 84)
        ' The sub-block names are the ones shown on the diagram. Tags such as EnKFactor_Calc only
        ' echo these names; they are not linked to them.
        sbBlock34.Name = "KFactor_Calc"
        sbBlock45.TagName = "SqrtDP"
        sbBlock45.Bounds = New Rectangle(36, 384, 96, 12)
        sbBlock46.TagName = "KFactor_Num"
        sbBlock46.Bounds = New Rectangle(204, 24, 96, 12)
        sbBlock47.TagName = "FlowCalib_Num"
        sbBlock47.Bounds = New Rectangle(204, 36, 96, 12)
        sbBlock38.TagName = "KFactor_Num"
        sbBlock38.Bounds = New Rectangle(36, 396, 96, 12)
        sbBlock48.Bounds = New Rectangle(36, 300, 96, 12)
        sbBlock49.TagName = "SqrtDP"
        sbBlock49.Bounds = New Rectangle(36, 288, 96, 12)
        sbBlock30.Bounds = New Rectangle(408, 252, 96, 60)
        sbBlock31.TagName = "EnKFactor_Calc"
        sbBlock31.Bounds = New Rectangle(576, 276, 96, 12)
        sbBlock50.TagName = "FlowCalib_Value"
        sbBlock50.Bounds = New Rectangle(36, 372, 96, 12)
        sbBlock51.TagName = "EnFlow_CalibReset"
        sbBlock51.Bounds = New Rectangle(408, 216, 96, 12)
        sbBlock52.TagName = "FlowCalib_Num"
        sbBlock52.Bounds = New Rectangle(36, 492, 96, 12)
        sbBlock40.PageSize = New Size(1100, 850)
        sbBlock40.Bounds = New Rectangle(204, 468, 156, 60)
        sbBlock40.Name = "Flow_CalibReset"
        sbBlock53.TagName = "EnKFactor_Calc"
        sbBlock53.Bounds = New Rectangle(36, 408, 96, 12)
        sbBlock54.TagName = "EnFlow_CalibReset"
        sbBlock54.Bounds = New Rectangle(36, 504, 96, 12)
        sbBlock35.Bounds = New Rectangle(204, 264, 120, 60)
        sbBlock39.TagName = "KFactor_Value"
        sbBlock39.Bounds = New Rectangle(204, 48, 96, 12)
        sbBlock43.TagName = "FlowCalib_Value"
        sbBlock43.Bounds = New Rectangle(204, 60, 96, 12)
        sbBlock55.TagName = "KFactor_Value"
        sbBlock55.Bounds = New Rectangle(588, 156, 96, 12)
        sbBlock56.TagName = "FlowCalib_Value"
        sbBlock56.Bounds = New Rectangle(36, 216, 96, 12)
        sbBlock41.Bounds = New Rectangle(204, 120, 96, 60)
        sbBlock32.Bounds = New Rectangle(36, 156, 96, 12)
 
        ' ========================= Add shapes to list =============================
        Shapes.Add(sbBlock36)
        Shapes.Add(sbBlock37)
        Shapes.Add(sbBlock42)
        Shapes.Add(sbBlock44)
        Shapes.Add(sbBlock33)
        Shapes.Add(sbBlock34)
        Shapes.Add(sbBlock45)
        Shapes.Add(sbBlock46)
        Shapes.Add(sbBlock47)
        Shapes.Add(sbBlock38)
        Shapes.Add(sbBlock48)
        Shapes.Add(sbBlock49)
        Shapes.Add(sbBlock30)
        Shapes.Add(sbBlock31)
        Shapes.Add(sbBlock50)
        Shapes.Add(sbBlock51)
        Shapes.Add(sbBlock52)
        Shapes.Add(sbBlock40)
        Shapes.Add(sbBlock53)
        Shapes.Add(sbBlock54)
        Shapes.Add(sbBlock35)
        Shapes.Add(sbBlock39)
        Shapes.Add(sbBlock43)
        Shapes.Add(sbBlock55)
        Shapes.Add(sbBlock56)
        Shapes.Add(sbBlock41)
        Shapes.Add(sbBlock32)

        ' =========================== KFactor Block ==============================
        Dim subBlock50 = New Divide()
        Dim subBlock233 = New IP2GenericBacnetAnalogValue()
        Dim subBlock234 = New InternalConstantNumeric()

        ' Inside KFactor_Calc, K = FlowCalib / SqrtDP, which is the flow formula solved for the
        ' factor. For example, a calibration flow of 200 at a square root of 4 gives K = 50. The
        ' result is written to the analog value named KFactor.
        Block.CreateLink(subBlock50.OutputPorts("Output"), subBlock233.InputPorts("Input"))
        Block.CreateLink(subBlock234.OutputPorts("Output"), subBlock233.InputPorts("Priority"))

        ' The sub-block's own exported input ports act as sources here, passing the outer tag
        ' values into the inner Divide.
        Block.CreateLink(sbBlock34.InputPorts("FlowCalib"), subBlock50.InputPorts("Input1"))
        Block.CreateLink(sbBlock34.InputPorts("SqrtDP"), subBlock50.InputPorts("Input2"))
        ' The Number input chooses which analog value receives the result. It comes from the
        ' KFactor_Num tag, which is fed by the exported KFactorNum input.
        Block.CreateLink(sbBlock34.InputPorts("KFactorNum"), subBlock233.InputPorts("Number"))

        subBlock50.Bounds = New Rectangle(252, 60, 96, 60)
        subBlock233.Bounds = New Rectangle(564, 48, 132, 72)
        subBlock233.Name = "KFactor"
        ' The write is made at BACnet priority 16, the lowest of the sixteen priority levels, so a
        ' write at any higher priority takes precedence.
        subBlock234.SingleValue = 16
        subBlock234.Bounds = New Rectangle(396, 96, 96, 12)

        sbBlock34.Shapes.Add(subBlock50)
        sbBlock34.Shapes.Add(subBlock233)
        sbBlock34.Shapes.Add(subBlock234)

        ' ============================ FlowCalib block ===========================
        Dim subBlock235 = New InternalConstantNumeric()
        Dim subBlock236 = New IP2GenericBacnetAnalogValue()
        Dim subBlock237 = New InternalConstantNumeric()

        ' Flow_CalibReset writes this unset constant rather than any computed value. The write
        ' happens whenever the block is enabled by the FlowCalib_Value comparison.
        Block.CreateLink(subBlock235.OutputPorts("Output"), subBlock236.InputPorts("Input"))
        Block.CreateLink(subBlock237.OutputPorts("Output"), subBlock236.InputPorts("Priority"))
        
        ' The target analog value number comes from the FlowCalib_Num tag, which is fed by the
        ' exported FlowCalibNum input.
        Block.CreateLink(sbBlock40.InputPorts("FlowCalibNum"), subBlock236.InputPorts("Number"))

        subBlock235.Bounds = New Rectangle(396, 168, 96, 12)
        subBlock236.Bounds = New Rectangle(564, 132, 132, 72)
        subBlock236.Name = "Flow_Calib"
        subBlock237.SingleValue = 16
        subBlock237.Bounds = New Rectangle(396, 180, 96, 12)

        sbBlock40.Shapes.Add(subBlock235)
        sbBlock40.Shapes.Add(subBlock236)
        sbBlock40.Shapes.Add(subBlock237)

    End Sub
    
    Public Overrides Function Clone() As Shape
        ' The clone comes from the default constructor, so it gets its own freshly built internal
        ' blocks instead of sharing this instance's. Shape properties are then copied onto it.
        Dim Shape = New IP2FlowCalculation()
        CopyShapeProperties(Shape)
 
        Return Shape
    End Function

End Class

End Namespace
