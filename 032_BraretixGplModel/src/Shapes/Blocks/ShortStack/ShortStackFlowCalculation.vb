' Builds a composite block whose Flow output is KFactor times the square root of the differential
' pressure, with the pressure floored by an internal constant. When a calibration flow is
' supplied, the block also recomputes KFactor as FlowCalib divided by that square root and writes
' the result to the object numbered by KFactorNum. CreateBlocks wires every internal shape and
' runs from both constructors, so new, cloned and deserialized instances all carry the same graph.
' AssignObjectTypes classifies the blocks feeding the KFactor and FlowCalib ports and stores the
' results in two properties. These properties are linked to internal constants, and the constants
' decide which conditional sub-blocks write KFactor and reset FlowCalib. AssignObjectTypes runs on
' every incoming link change and after deserialization completes.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.Shapes.Blocks.Base
Imports Braretix.Shared

Namespace Shapes.Blocks.ShortStack
    ''' <summary>
    ''' Represents the flow calculation block
    ''' </summary>
    <Serializable>
    <SinglePlatformRequirement("ShortStack")>
    <ContextualHelp(1156)>
    Public Class ShortStackFlowCalculation
        Inherits CompositeBlock


        ''' <summary>
        ''' This name is the same for every instance and does not depend on wiring or on the
        ''' object-type properties.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Flow Calculation"
            End Get
        End Property

        ''' <summary>
        ''' The image is looked up under the "PressureSensor" key, so any change to that image also
        ''' changes this block's icon.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("PressureSensor")
        End Function

        ''' <summary>
        ''' The block is grouped under the VAV category, whatever its configuration.
        ''' </summary>
        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

#Region " Properties "


        ''' <summary>
        ''' Gives typed access to the integer stored under "KFactorObjectType", which
        ''' CreateProperties registers. CreateBlocks links it to the constant that feeds the KFactor
        ''' Equal and Between tests. The DirectCast assumes the entry is an IntegerProperty.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property KFactorObjectTypeProperty As IntegerProperty
            Get
                Return DirectCast(Properties("KFactorObjectType"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the object type used for the KFactor
        ''' </summary>
        ''' <value>The requested object type</value>
        <Browsable(False)>
        <Description("The type of object used for the KFactor")>
        <DefaultValue(GetType(ShortStackFlowCalculationObjectType), "NetworkVariable")> _
        Public Property KFactorObjectType As ShortStackFlowCalculationObjectType
            Get
                ' The stored integer is converted to the enum. The description string in
                ' CreateBlocks lists the mapping NetworkVariable 0, NumericConstant 1,
                ' NumericValue 2, Other 3, and the internal comparisons against 1.0 and 2.0 depend
                ' on that numbering.
                Return CType(KFactorObjectTypeProperty.Value, ShortStackFlowCalculationObjectType)
            End Get
            Set(value As ShortStackFlowCalculationObjectType)
                ' The value reaches the internal KFactor object-type constant through the link
                ' registered in CreateBlocks. That constant is compared by the Equal and Between
                ' blocks, so assigning here switches which KFactor sub-block can be enabled.
                KFactorObjectTypeProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Gives typed access to the integer stored under "FlowCalibObjectType". Its linked
        ''' constant drives the FlowCalib reset flags and the range check inside the FlowCalib reset
        ''' enable.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property FlowCalibObjectTypeProperty As IntegerProperty
            Get
                Return DirectCast(Properties("FlowCalibObjectType"), IntegerProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the object type used for the FlowCalib
        ''' </summary>
        ''' <value>The requested object type</value>
        <Browsable(False)>
        <Description("The type of object used for the FlowCalib")>
        <DefaultValue(GetType(ShortStackFlowCalculationObjectType), "NetworkVariable")> _
        Public Property FlowCalibObjectType As ShortStackFlowCalculationObjectType
            Get
                ' This uses the same integer-to-enum mapping as KFactorObjectType. The comparisons
                ' against 1.0 and 2.0 for the FlowCalib reset sub-blocks rely on that mapping.
                Return CType(FlowCalibObjectTypeProperty.Value, ShortStackFlowCalculationObjectType)
            End Get
            Set(value As ShortStackFlowCalculationObjectType)
                ' The value reaches the FlowCalib object-type constant through the link added in
                ' CreateBlocks. That constant then selects which reset sub-block may be enabled.
                FlowCalibObjectTypeProperty.Value = value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' Creates a shortstack Flow Calculation
        ''' </summary>
        Public Sub New()
            ' The internal graph is built first. Clone also goes through this constructor, so a
            ' cloned instance gets freshly built internals before its properties are copied.
            Me.CreateBlocks()

            ' This sets the outer drawn width on the parent page. The internal page size is set
            ' separately at the top of CreateBlocks.
            Me.Width = 144
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ShortStackFlowCalculation" /> class.
        ''' </summary>
        ''' <param name="info">The serialization information.</param>
        ''' <param name="context">The serialization streaming context.</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base restores the serialized state before any local setup runs.
            MyBase.New(info, context)

            ' Only a DeserializationStreamingContext offers the completion callback. With any
            ' other context the TryCast yields Nothing, and this constructor does not schedule
            ' AssignObjectTypes.
            Dim workspaceContext As DeserializationStreamingContext = TryCast(context.Context, DeserializationStreamingContext)

            If (workspaceContext IsNot Nothing) Then
                ' Registering the callback defers AssignObjectTypes until the whole
                ' deserialization process reports completion, rather than running it inside this
                ' constructor while the surrounding workspace is still being read.
                workspaceContext.RegisterDeserializationProcessCompletedCallback(AddressOf OnDeserializationProcessCompleted)
            End If

            ' The internal graph is rebuilt in code, as in the default constructor, so a
            ' deserialized instance is wired the same way as a new one.
            Me.CreateBlocks()
        End Sub

        ''' <summary>
        ''' Registers the two integer properties that the typed accessors look up by name. The keys
        ''' must match the strings used in KFactorObjectTypeProperty and
        ''' FlowCalibObjectTypeProperty, or those lookups find no entry.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            ' Both integer arguments are 0. The declared default NetworkVariable is listed as 0 in
            ' the description strings, so keep these, the DefaultValue attributes and the
            ' descriptions consistent.
            Me.Properties.Add(New IntegerProperty("KFactorObjectType", 0, 0))
            Me.Properties.Add(New IntegerProperty("FlowCalibObjectType", 0, 0))
        End Sub

        ''' <summary>
        ''' Creates all the blocks inside the compound block
        ''' </summary>
        Public Sub CreateBlocks()
            ' This is the internal page on which the shapes below are laid out, and every Bounds
            ' rectangle that follows is a coordinate on it. Each conditional sub-block gets its
            ' own smaller page further down.
            Me.PageSize = New System.Drawing.Size(1100, 1700)

            ' blocks
            '/////////////////////////////////////////////
            Dim flowCalibOutgoingTagNameFlowCalibTag As New OutgoingTag()
            Dim flowCalibNumOutgoingTagNameFlowCalibNumTag As New OutgoingTag()
            ' Max, SquareRoot and Multiply form the main path. Flow is computed as
            ' sqrt(max(DiffPressure, floor)) multiplied by KFactor.
            Dim maxDiffPressure As New Maximum()
            Dim squareRootDiffPressure As New SquareRoot()
            Dim multiplyFlow As New Multiply()
            Dim sqrtDPOutgoingTagNameSqrtDPTag As New OutgoingTag()
            ' This is the pressure floor. Its value is left at the constant's default, and the Max
            ' block keeps any pressure below it from reaching the square root.
            Dim diffPressureFloorConstant As New InternalConstantNumeric()
            Dim notEqualFlowCalib As New NotEqual()
            Dim flowCalibIncomingTagNameFlowCalibTag As New IncomingTag()
            Dim enFlowCalibResetOutgoingTagNameEnFlowCalib As New OutgoingTag()
            Dim flowCalibNotEqualConstant As New InternalConstantNumeric()
            Dim andEnKFactorCalc As New [And]()
            Dim notEqualSqrtDP As New NotEqual()
            Dim enKFactorCalcOutgoingTagNameEnKFactorCalcTag As New OutgoingTag()
            Dim sqrtDPIncomingTagNameSqrtDPTag2 As New IncomingTag()
            Dim sqrtDPNotEqualConstant As New InternalConstantNumeric()
            Dim equalKFactorNvi As New Equal()
            Dim kFactorNviOutgoingTagNameKFactorNvi As New OutgoingTag()
            Dim kFactorNumConstantOutgoingTagNameKFactorNumCon As New OutgoingTag()
            ' Each SimpleConditionalBlock gets its Enabled input from an And block. Three hold the
            ' KFactor write, one per writable object type, and three hold the FlowCalib reset, one
            ' per object type.
            Dim simpleConditionalKFactorNumConstant As New SimpleConditionalBlock()
            Dim flowCalibIncomingTagNameFlowCalibTag1 As New IncomingTag()
            Dim textShapeNotesLeCompilateurGfxDeterminequelT As New TextShape()
            Dim sqrtDPIncomingTagNameSqrtDPTag As New IncomingTag()
            Dim simpleConditionalKFactorNvi As New SimpleConditionalBlock()
            Dim sqrtDPIncomingTagNameSqrtDPTag1 As New IncomingTag()
            Dim flowCalibIncomingTagNameFlowCalibTag2 As New IncomingTag()
            Dim kFactorNviIncomingTagNameKFactorNvi As New IncomingTag()
            Dim simpleConditionalFlowCalibResetNumConstant As New SimpleConditionalBlock()
            Dim flowCalibNumIncomingTagNameFlowCalibNumTag As New IncomingTag()
            Dim andFlowCalibResetNumConstant As New [And]()
            Dim enFlowCalibResetIncomingTagNameEnFlowCalibRese As New IncomingTag()
            Dim flowCalibNumConstantIncomingTagNameFlowCalibNu As New IncomingTag()
            Dim simpleConditionalFlowCalibResetNvi As New SimpleConditionalBlock()
            Dim flowCalibNumIncomingTagNameFlowCalibNumTag1 As New IncomingTag()
            Dim andFlowCalibResetNvi As New [And]()
            Dim enFlowCalibResetIncomingTagNameEnFlowCalibRese1 As New IncomingTag()
            Dim flowCalibNviIncomingTagNameFlowCalibNvi As New IncomingTag()
            Dim kFactorObjectTypeConstant As New InternalConstantNumeric()
            ' Ties this constant's Value to KFactorObjectTypeProperty, so the Equal and Between
            ' tests compare against the type that AssignObjectTypes computed rather than a fixed
            ' number.
            Me.KFactorObjectTypeProperty.AddLinkedProperty(kFactorObjectTypeConstant.ValueProperty)
            Dim kFactorNviConstantEnableKfactorCalc As New InternalConstantNumeric()
            Dim equalKFactorNumConstant As New Equal()
            Dim kFactorNumConstantConstantEnableKfactorCalc As New InternalConstantNumeric()
            Dim equalKFactorNumValue As New Equal()
            Dim kFactorNumValueConstantEnableKfactorCalc As New InternalConstantNumeric()
            Dim kFactorNumValueOutgoingTagNameKFactorNumValue1 As New OutgoingTag()
            Dim equalFlowCalibNvi As New Equal()
            Dim flowCalibObjectTypeConstant As New InternalConstantNumeric()
            ' Does the same for FlowCalibObjectType, whose constant feeds the three FlowCalib
            ' Equal tests and the FlowCalib Between check.
            Me.FlowCalibObjectTypeProperty.AddLinkedProperty(flowCalibObjectTypeConstant.ValueProperty)
            Dim flowCalibNviOutgoingTagNameFlowCalibNvi As New OutgoingTag()
            Dim flowCalibNviConstantEnableflowcalib As New InternalConstantNumeric()
            Dim equalFlowCalibNumConstant As New Equal()
            Dim flowCalibNumConstantOutgoingTagNameFlowCalibNu As New OutgoingTag()
            Dim flowCalibNumConstantConstantEnableflowcalib As New InternalConstantNumeric()
            Dim equalFlowCalibNumValue As New Equal()
            Dim flowCalibNumValueOutgoingTagNameFlowCalibNumVa As New OutgoingTag()
            Dim flowCalibNumValueConstantEnableflowcalib As New InternalConstantNumeric()
            Dim simpleConditionalKFactorNumValue As New SimpleConditionalBlock()
            Dim flowCalibIncomingTagNameFlowCalibTag12 As New IncomingTag()
            Dim sqrtDPIncomingTagNameSqrtDPTag12 As New IncomingTag()
            Dim simpleConditionalFlowCalibResetNumValue As New SimpleConditionalBlock()
            Dim flowCalibNumIncomingTagNameFlowCalibNumTag2 As New IncomingTag()
            Dim andFlowCalibResetNumValue As New [And]()
            Dim enFlowCalibResetIncomingTagNameEnFlowCalibRese2 As New IncomingTag()
            Dim flowCalibNumValueIncomingTagNameFlowCalibNumVa1 As New IncomingTag()
            Dim kFactorIncomingTagNameKFactorTag As New IncomingTag()
            Dim kFactorOutgoingTagNameKFactorTag As New OutgoingTag()
            Dim kFactorNumOutgoingTagNameKFactorNumTag As New OutgoingTag()
            Dim kFactorNumIncomingTagNameKFactorNumTag1 As New IncomingTag()
            Dim kFactorNumIncomingTagNameKFactorNumTag2 As New IncomingTag()
            Dim kFactorNumIncomingTagNameKFactorNumTag3 As New IncomingTag()
            Dim enFlowCalibResetIncomingTagNameEnFlowCalibRese3 As New IncomingTag()
            Dim betweenLimitFlowCalib As New Between()
            Dim greaterThanFlowCalibNum As New GreaterThan()
            Dim flowCalibNumIncomingTagNameFlowCalibNumTag3 As New IncomingTag()
            Dim flowCalibNumLimitConstant As New InternalConstantNumeric()
            Dim andEnFlowCalibReset As New [And]()
            Dim betweenLimitKFactor As New Between()
            Dim enKFactorCalcIncomingTagNameEnKFactorCalcTag As New IncomingTag()
            Dim andKFactorNvi As New [And]()
            Dim andKFactorNumConstant As New [And]()
            Dim enKFactorCalcIncomingTagNameEnKFactorCalcTag1 As New IncomingTag()
            Dim kFactorNumConstantIncomingTagNameKFactorNumCon1 As New IncomingTag()
            Dim andKFactorNumValue As New [And]()
            Dim enKFactorCalcIncomingTagNameEnKFactorCalcTag2 As New IncomingTag()
            Dim kFactorNumValueIncomingTagNameKFactorNumValue2 As New IncomingTag()

            ' inputs
            '////////////////////////////////////////////
            Me.CreateExportedInput("DiffPressure", PortType.Numeric, New Point(12, 72))
            ' Unlike the three inputs below, KFactor is not made optional. It feeds the
            ' multiplication directly and is also republished as a tag for the network-variable
            ' correction.
            Me.CreateExportedInput("KFactor", PortType.Numeric, New Point(552, 84))
            Me.CreateExportedInput("KFactorNum", PortType.Numeric, New Point(12, 156))
            ' When KFactorNum is unwired it reads -1. That value is then passed as the Number of
            ' whichever KFactor target block is enabled.
            CType(Me.InputPorts("KFactorNum"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            CType(Me.InputPorts("KFactorNum"), ExportedInputPort).OptionalValue = -1.0F
            Me.CreateExportedInput("FlowCalib", PortType.Numeric, New Point(12, 168))
            ' When FlowCalib is unwired it reads 0. The NotEqual test against
            ' flowCalibNotEqualConstant decides whether a calibration value counts as present.
            CType(Me.InputPorts("FlowCalib"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            CType(Me.InputPorts("FlowCalib"), ExportedInputPort).OptionalValue = 0.0F
            Me.CreateExportedInput("FlowCalibNum", PortType.Numeric, New Point(12, 180))
            ' When FlowCalibNum is unwired it reads -1. GreaterThan compares it with
            ' flowCalibNumLimitConstant before the FlowCalib reset can be enabled.
            CType(Me.InputPorts("FlowCalibNum"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
            CType(Me.InputPorts("FlowCalibNum"), ExportedInputPort).OptionalValue = -1.0F

            ' outputs
            '////////////////////////////////////////////
            Me.CreateExportedOutput("Flow", PortType.Numeric, New Point(900, 72))

            ' inputs of the conditional blocks
            '////////////////////////////////////////////
            simpleConditionalKFactorNumConstant.CreateExportedInput("FlowCalib", PortType.Numeric, New Point(84, 84))
            ' The KFactor sub-blocks need FlowCalib and SqrtDP for the division and KFactorNum as
            ' the Number of their write target, so each gets exported inputs of its own.
            simpleConditionalKFactorNumConstant.CreateExportedInput("SqrtDP", PortType.Numeric, New Point(84, 96))
            simpleConditionalKFactorNumConstant.CreateExportedInput("KFactorNum", PortType.Numeric, New Point(396, 72))
            ' The network-variable variant also takes KFactor, because it scales its result by the
            ' ratio between KFactor and the value read back from the network variable.
            simpleConditionalKFactorNvi.CreateExportedInput("FlowCalib", PortType.Numeric, New Point(12, 156))
            simpleConditionalKFactorNvi.CreateExportedInput("SqrtDP", PortType.Numeric, New Point(12, 168))
            simpleConditionalKFactorNvi.CreateExportedInput("KFactor", PortType.Numeric, New Point(204, 228))
            simpleConditionalKFactorNvi.CreateExportedInput("KFactorNum", PortType.Numeric, New Point(12, 264))
            ' The reset sub-blocks take only FlowCalibNum. The value they write comes from a
            ' constant held inside them.
            simpleConditionalFlowCalibResetNumConstant.CreateExportedInput("FlowCalibNum", PortType.Numeric, New Point(24, 36))
            simpleConditionalFlowCalibResetNvi.CreateExportedInput("FlowCalibNum", PortType.Numeric, New Point(24, 36))
            simpleConditionalKFactorNumValue.CreateExportedInput("FlowCalib", PortType.Numeric, New Point(84, 84))
            simpleConditionalKFactorNumValue.CreateExportedInput("SqrtDP", PortType.Numeric, New Point(84, 96))
            simpleConditionalKFactorNumValue.CreateExportedInput("KFactorNum", PortType.Numeric, New Point(396, 72))
            simpleConditionalFlowCalibResetNumValue.CreateExportedInput("FlowCalibNum", PortType.Numeric, New Point(24, 36))

            ' block properties
            '////////////////////////////////////////////
            flowCalibOutgoingTagNameFlowCalibTag.TagName = "FlowCalib"
            ' Outgoing and incoming tags with the same TagName carry a value across the page
            ' without drawn links. FlowCalib and FlowCalib_Num are read by several tests and
            ' sub-blocks below.
            flowCalibOutgoingTagNameFlowCalibTag.Bounds = New Rectangle(180, 168, 96, 12)
            flowCalibNumOutgoingTagNameFlowCalibNumTag.TagName = "FlowCalib_Num"
            flowCalibNumOutgoingTagNameFlowCalibNumTag.Bounds = New Rectangle(180, 180, 96, 12)
            maxDiffPressure.Bounds = New Rectangle(180, 48, 96, 60)
            squareRootDiffPressure.Bounds = New Rectangle(384, 48, 96, 48)
            multiplyFlow.Bounds = New Rectangle(732, 48, 96, 60)
            sqrtDPOutgoingTagNameSqrtDPTag.TagName = "SqrtDP"
            sqrtDPOutgoingTagNameSqrtDPTag.Bounds = New Rectangle(540, 60, 96, 12)
            diffPressureFloorConstant.Bounds = New Rectangle(12, 84, 96, 12)
            ' This NotEqual test supplies the third input of the FlowCalib reset enable. The links
            ' section shows the full condition.
            notEqualFlowCalib.Bounds = New Rectangle(180, 564, 120, 60)
            flowCalibIncomingTagNameFlowCalibTag.TagName = "FlowCalib"
            flowCalibIncomingTagNameFlowCalibTag.Bounds = New Rectangle(12, 588, 96, 12)
            enFlowCalibResetOutgoingTagNameEnFlowCalib.TagName = "EnFlow_CalibReset"
            enFlowCalibResetOutgoingTagNameEnFlowCalib.Bounds = New Rectangle(552, 432, 96, 12)
            ' This is the constant FlowCalib is compared with. It keeps its default value.
            flowCalibNotEqualConstant.Bounds = New Rectangle(12, 600, 96, 12)
            ' This three-input And publishes EnKFactor_Calc, which all three KFactor-write And
            ' blocks read.
            andEnKFactorCalc.Bounds = New Rectangle(384, 888, 96, 72)
            ' This test guards the divisions by SqrtDP. The KFactor enable needs SqrtDP to differ
            ' from sqrtDPNotEqualConstant, which keeps its default value.
            notEqualSqrtDP.Bounds = New Rectangle(180, 900, 120, 60)
            enKFactorCalcOutgoingTagNameEnKFactorCalcTag.TagName = "EnKFactor_Calc"
            enKFactorCalcOutgoingTagNameEnKFactorCalcTag.Bounds = New Rectangle(552, 912, 96, 12)
            sqrtDPIncomingTagNameSqrtDPTag2.TagName = "SqrtDP"
            sqrtDPIncomingTagNameSqrtDPTag2.Bounds = New Rectangle(12, 924, 96, 12)
            sqrtDPNotEqualConstant.Bounds = New Rectangle(12, 936, 96, 12)
            equalKFactorNvi.Bounds = New Rectangle(180, 636, 120, 60)
            ' The Equal block and its outgoing tag share the name KFactorNvi. The IncomingTag
            ' feeding the network-variable And block matches on that TagName.
            equalKFactorNvi.Name = "KFactorNvi"
            kFactorNviOutgoingTagNameKFactorNvi.TagName = "KFactorNvi"
            kFactorNviOutgoingTagNameKFactorNvi.Bounds = New Rectangle(372, 660, 96, 12)
            kFactorNumConstantOutgoingTagNameKFactorNumCon.TagName = "KFactorNumConstant"
            kFactorNumConstantOutgoingTagNameKFactorNumCon.Bounds = New Rectangle(372, 720, 96, 12)
            ' Each conditional sub-block uses its own 1100 by 850 page. The Bounds of its inner
            ' shapes, set in the sections at the end, are coordinates on that page.
            simpleConditionalKFactorNumConstant.PageSize = New System.Drawing.Size(1100, 850)
            simpleConditionalKFactorNumConstant.Bounds = New Rectangle(348, 1080, 192, 84)
            simpleConditionalKFactorNumConstant.Name = "KFactorNumConstant"
            flowCalibIncomingTagNameFlowCalibTag1.TagName = "FlowCalib"
            flowCalibIncomingTagNameFlowCalibTag1.Bounds = New Rectangle(180, 1104, 96, 12)
            ' This note on the diagram says, in French, that the graphics compiler determines
            ' which object type is wired to the KFactor and FlowCalib ports so the enable goes to
            ' the right port. It also says that with network variables the SI conversion is
            ' checked inside the block before KFactor is recomputed.
            textShapeNotesLeCompilateurGfxDeterminequelT.Text = "Notes: Le compilateur gfx determine quel type d'objet est branché" & Environment.NewLine &
                "sur le port du bloc (KFactor et FlowCalib).  De cette façon, on peut" & Environment.NewLine &
                "faire un enable sur le bon port." & Environment.NewLine &
                Environment.NewLine &
                "Lorsque le système utilise des nvi, on fait une verification de la conversion" & Environment.NewLine &
                "en SI a l'intérieur de bloc avant de recalculer le KFactor"
            textShapeNotesLeCompilateurGfxDeterminequelT.Bounds = New Rectangle(600, 588, 348, 72)
            sqrtDPIncomingTagNameSqrtDPTag.TagName = "SqrtDP"
            sqrtDPIncomingTagNameSqrtDPTag.Bounds = New Rectangle(180, 1116, 96, 12)
            simpleConditionalKFactorNvi.PageSize = New System.Drawing.Size(1100, 850)
            simpleConditionalKFactorNvi.Bounds = New Rectangle(348, 972, 192, 96)
            simpleConditionalKFactorNvi.Name = "KFactorNvi"
            sqrtDPIncomingTagNameSqrtDPTag1.TagName = "SqrtDP"
            sqrtDPIncomingTagNameSqrtDPTag1.Bounds = New Rectangle(180, 1008, 96, 12)
            flowCalibIncomingTagNameFlowCalibTag2.TagName = "FlowCalib"
            flowCalibIncomingTagNameFlowCalibTag2.Bounds = New Rectangle(180, 996, 96, 12)
            kFactorNviIncomingTagNameKFactorNvi.TagName = "KFactorNvi"
            kFactorNviIncomingTagNameKFactorNvi.Bounds = New Rectangle(12, 1080, 96, 12)
            simpleConditionalFlowCalibResetNumConstant.PageSize = New System.Drawing.Size(1100, 850)
            simpleConditionalFlowCalibResetNumConstant.Bounds = New Rectangle(348, 1380, 192, 60)
            simpleConditionalFlowCalibResetNumConstant.Name = "FlowCalibResetNumConstant"
            flowCalibNumIncomingTagNameFlowCalibNumTag.TagName = "FlowCalib_Num"
            flowCalibNumIncomingTagNameFlowCalibNumTag.Bounds = New Rectangle(180, 1404, 96, 12)
            andFlowCalibResetNumConstant.Bounds = New Rectangle(180, 1416, 96, 60)
            enFlowCalibResetIncomingTagNameEnFlowCalibRese.TagName = "EnFlow_CalibReset"
            enFlowCalibResetIncomingTagNameEnFlowCalibRese.Bounds = New Rectangle(12, 1440, 96, 12)
            flowCalibNumConstantIncomingTagNameFlowCalibNu.TagName = "FlowCalibNumConstant"
            flowCalibNumConstantIncomingTagNameFlowCalibNu.Bounds = New Rectangle(12, 1452, 96, 12)
            simpleConditionalFlowCalibResetNvi.PageSize = New System.Drawing.Size(1100, 850)
            simpleConditionalFlowCalibResetNvi.Bounds = New Rectangle(348, 1308, 192, 60)
            simpleConditionalFlowCalibResetNvi.Name = "FlowCalibResetNvi"
            flowCalibNumIncomingTagNameFlowCalibNumTag1.TagName = "FlowCalib_Num"
            flowCalibNumIncomingTagNameFlowCalibNumTag1.Bounds = New Rectangle(180, 1332, 96, 12)
            andFlowCalibResetNvi.Bounds = New Rectangle(180, 1344, 96, 60)
            enFlowCalibResetIncomingTagNameEnFlowCalibRese1.TagName = "EnFlow_CalibReset"
            enFlowCalibResetIncomingTagNameEnFlowCalibRese1.Bounds = New Rectangle(12, 1368, 96, 12)
            flowCalibNviIncomingTagNameFlowCalibNvi.TagName = "FlowCalibNvi"
            flowCalibNviIncomingTagNameFlowCalibNvi.Bounds = New Rectangle(12, 1380, 96, 12)
            kFactorObjectTypeConstant.Bounds = New Rectangle(12, 660, 96, 12)
            ' This metadata mirrors the KFactorObjectType property attributes. Its enum list is
            ' the numbering that the 1.0 and 2.0 constants below assume.
            kFactorObjectTypeConstant.Description = "Prop:Name=KFactorObjectType;" & Environment.NewLine &
                "DefaultValue=NetworkVariable;" & Environment.NewLine &
                "Description=The type of object used for the KFactor;" & Environment.NewLine &
                "Browsable=False;" & Environment.NewLine &
                "DataType=Enum:ObjectTypeEnum (NetworkVariable:0, NumericConstant:1, NumericValue:2, Other:3);" & Environment.NewLine &
                "LinkType=Direct;" & Environment.NewLine &
                "TargetName=Value;"
            ' This constant keeps its default value. It is both the Equal operand for the
            ' network-variable case and the low limit of the KFactor Between check, so changing it
            ' moves both.
            kFactorNviConstantEnableKfactorCalc.Bounds = New Rectangle(12, 672, 96, 12)
            equalKFactorNumConstant.Bounds = New Rectangle(180, 696, 120, 60)
            equalKFactorNumConstant.Name = "KFactorNumConstant"
            ' A value of 1.0 selects NumericConstant under the listed mapping. For example, a
            ' KFactorObjectType of NumericConstant reaches Equal as 1, so the KFactorNumConstant
            ' flag becomes true.
            kFactorNumConstantConstantEnableKfactorCalc.SingleValue = 1.0F
            kFactorNumConstantConstantEnableKfactorCalc.Bounds = New Rectangle(12, 732, 96, 12)
            equalKFactorNumValue.Bounds = New Rectangle(180, 756, 120, 60)
            equalKFactorNumValue.Name = "KFactorNumValue"
            ' A value of 2.0 selects NumericValue and is also the Between high limit. Other,
            ' listed as 3, therefore falls above the range and keeps the KFactor enable false.
            kFactorNumValueConstantEnableKfactorCalc.SingleValue = 2.0F
            kFactorNumValueConstantEnableKfactorCalc.Bounds = New Rectangle(12, 792, 96, 12)
            kFactorNumValueOutgoingTagNameKFactorNumValue1.TagName = "KFactorNumValue"
            kFactorNumValueOutgoingTagNameKFactorNumValue1.Bounds = New Rectangle(372, 780, 96, 12)
            equalFlowCalibNvi.Bounds = New Rectangle(180, 216, 120, 60)
            equalFlowCalibNvi.Name = "FlowCalibNvi"
            flowCalibObjectTypeConstant.Bounds = New Rectangle(12, 240, 96, 12)
            ' This metadata is the FlowCalibObjectType counterpart and uses the same enum
            ' numbering as the KFactor description.
            flowCalibObjectTypeConstant.Description = "Prop:Name=FlowCalibObjectType;" & Environment.NewLine &
                "DefaultValue=NetworkVariable;" & Environment.NewLine &
                "Description=The type of object used for the FlowCalib;" & Environment.NewLine &
                "Browsable=False;" & Environment.NewLine &
                "DataType=Enum:ObjectTypeEnum (NetworkVariable:0, NumericConstant:1, NumericValue:2, Other:3);" & Environment.NewLine &
                "LinkType=Direct;" & Environment.NewLine &
                "TargetName=Value;" & Environment.NewLine
            flowCalibNviOutgoingTagNameFlowCalibNvi.TagName = "FlowCalibNvi"
            flowCalibNviOutgoingTagNameFlowCalibNvi.Bounds = New Rectangle(372, 240, 96, 12)
            ' This constant keeps its default value. It serves both as the FlowCalibNvi Equal
            ' operand and as the low limit of the FlowCalib Between check.
            flowCalibNviConstantEnableflowcalib.Bounds = New Rectangle(12, 252, 96, 12)
            equalFlowCalibNumConstant.Bounds = New Rectangle(180, 276, 120, 60)
            equalFlowCalibNumConstant.Name = "FlowCalibNumConstant"
            flowCalibNumConstantOutgoingTagNameFlowCalibNu.TagName = "FlowCalibNumConstant"
            flowCalibNumConstantOutgoingTagNameFlowCalibNu.Bounds = New Rectangle(372, 300, 96, 12)
            ' A value of 1.0 marks the FlowCalib source as a numeric constant under the listed
            ' mapping.
            flowCalibNumConstantConstantEnableflowcalib.SingleValue = 1.0F
            flowCalibNumConstantConstantEnableflowcalib.Bounds = New Rectangle(12, 312, 96, 12)
            equalFlowCalibNumValue.Bounds = New Rectangle(180, 336, 120, 60)
            equalFlowCalibNumValue.Name = "FlowCalibNumValue"
            flowCalibNumValueOutgoingTagNameFlowCalibNumVa.TagName = "FlowCalibNumValue"
            flowCalibNumValueOutgoingTagNameFlowCalibNumVa.Bounds = New Rectangle(372, 360, 96, 12)
            ' A value of 2.0 marks a numeric value and is also the FlowCalib Between high limit,
            ' so a FlowCalib classified as Other (3) cannot enable the reset.
            flowCalibNumValueConstantEnableflowcalib.SingleValue = 2.0F
            flowCalibNumValueConstantEnableflowcalib.Bounds = New Rectangle(12, 372, 96, 12)
            simpleConditionalKFactorNumValue.PageSize = New System.Drawing.Size(1100, 850)
            simpleConditionalKFactorNumValue.Bounds = New Rectangle(348, 1188, 192, 84)
            simpleConditionalKFactorNumValue.Name = "KFactorNumValue"
            flowCalibIncomingTagNameFlowCalibTag12.TagName = "FlowCalib"
            flowCalibIncomingTagNameFlowCalibTag12.Bounds = New Rectangle(180, 1212, 96, 12)
            sqrtDPIncomingTagNameSqrtDPTag12.TagName = "SqrtDP"
            sqrtDPIncomingTagNameSqrtDPTag12.Bounds = New Rectangle(180, 1224, 96, 12)
            simpleConditionalFlowCalibResetNumValue.PageSize = New System.Drawing.Size(1100, 850)
            simpleConditionalFlowCalibResetNumValue.Bounds = New Rectangle(348, 1452, 192, 60)
            simpleConditionalFlowCalibResetNumValue.Name = "FlowCalibResetNumValue"
            flowCalibNumIncomingTagNameFlowCalibNumTag2.TagName = "FlowCalib_Num"
            flowCalibNumIncomingTagNameFlowCalibNumTag2.Bounds = New Rectangle(180, 1476, 96, 12)
            andFlowCalibResetNumValue.Bounds = New Rectangle(180, 1488, 96, 60)
            enFlowCalibResetIncomingTagNameEnFlowCalibRese2.TagName = "EnFlow_CalibReset"
            enFlowCalibResetIncomingTagNameEnFlowCalibRese2.Bounds = New Rectangle(12, 1512, 96, 12)
            flowCalibNumValueIncomingTagNameFlowCalibNumVa1.TagName = "FlowCalibNumValue"
            flowCalibNumValueIncomingTagNameFlowCalibNumVa1.Bounds = New Rectangle(12, 1524, 96, 12)
            kFactorIncomingTagNameKFactorTag.TagName = "KFactor"
            kFactorIncomingTagNameKFactorTag.Bounds = New Rectangle(180, 1020, 96, 12)
            kFactorOutgoingTagNameKFactorTag.TagName = "KFactor"
            kFactorOutgoingTagNameKFactorTag.Bounds = New Rectangle(732, 108, 96, 12)
            kFactorNumOutgoingTagNameKFactorNumTag.TagName = "KFactorNum"
            kFactorNumOutgoingTagNameKFactorNumTag.Bounds = New Rectangle(180, 156, 96, 12)
            kFactorNumIncomingTagNameKFactorNumTag1.TagName = "KFactorNum"
            kFactorNumIncomingTagNameKFactorNumTag1.Bounds = New Rectangle(180, 1032, 96, 12)
            kFactorNumIncomingTagNameKFactorNumTag2.TagName = "KFactorNum"
            kFactorNumIncomingTagNameKFactorNumTag2.Bounds = New Rectangle(180, 1236, 96, 12)
            kFactorNumIncomingTagNameKFactorNumTag3.TagName = "KFactorNum"
            kFactorNumIncomingTagNameKFactorNumTag3.Bounds = New Rectangle(180, 1128, 96, 12)
            enFlowCalibResetIncomingTagNameEnFlowCalibRese3.TagName = "EnFlow_CalibReset"
            enFlowCalibResetIncomingTagNameEnFlowCalibRese3.Bounds = New Rectangle(204, 960, 96, 12)
            betweenLimitFlowCalib.PageSize = New System.Drawing.Size(1100, 850)
            ' The FlowCalib object type must lie between the network-variable constant and 2.0 for
            ' the reset enable to hold.
            betweenLimitFlowCalib.Bounds = New Rectangle(180, 408, 120, 72)
            ' FlowCalib_Num must be greater than flowCalibNumLimitConstant. For example, an
            ' unwired FlowCalibNum gives -1 here, and the outcome depends on that constant's
            ' default value.
            greaterThanFlowCalibNum.Bounds = New Rectangle(180, 492, 120, 60)
            flowCalibNumIncomingTagNameFlowCalibNumTag3.TagName = "FlowCalib_Num"
            flowCalibNumIncomingTagNameFlowCalibNumTag3.Bounds = New Rectangle(12, 516, 96, 12)
            flowCalibNumLimitConstant.Bounds = New Rectangle(12, 528, 96, 12)
            ' This And combines the range, number and value tests into EnFlow_CalibReset.
            andEnFlowCalibReset.Bounds = New Rectangle(384, 408, 96, 72)
            betweenLimitKFactor.PageSize = New System.Drawing.Size(1100, 850)
            ' This is the KFactor counterpart of the range check. It keeps the KFactor enable
            ' false for a source classified as Other.
            betweenLimitKFactor.Bounds = New Rectangle(180, 816, 120, 72)
            enKFactorCalcIncomingTagNameEnKFactorCalcTag.TagName = "EnKFactor_Calc"
            enKFactorCalcIncomingTagNameEnKFactorCalcTag.Bounds = New Rectangle(12, 1068, 96, 12)
            andKFactorNvi.Bounds = New Rectangle(180, 1044, 96, 60)
            andKFactorNumConstant.Bounds = New Rectangle(180, 1140, 96, 60)
            enKFactorCalcIncomingTagNameEnKFactorCalcTag1.TagName = "EnKFactor_Calc"
            enKFactorCalcIncomingTagNameEnKFactorCalcTag1.Bounds = New Rectangle(12, 1164, 96, 12)
            kFactorNumConstantIncomingTagNameKFactorNumCon1.TagName = "KFactorNumConstant"
            kFactorNumConstantIncomingTagNameKFactorNumCon1.Bounds = New Rectangle(12, 1176, 96, 12)
            andKFactorNumValue.Bounds = New Rectangle(180, 1248, 96, 60)
            enKFactorCalcIncomingTagNameEnKFactorCalcTag2.TagName = "EnKFactor_Calc"
            enKFactorCalcIncomingTagNameEnKFactorCalcTag2.Bounds = New Rectangle(12, 1272, 96, 12)
            kFactorNumValueIncomingTagNameKFactorNumValue2.TagName = "KFactorNumValue"
            kFactorNumValueIncomingTagNameKFactorNumValue2.Bounds = New Rectangle(12, 1284, 96, 12)

            ' shapes
            '////////////////////////////////////////////
            Me.Shapes.Add(flowCalibOutgoingTagNameFlowCalibTag)
            ' Only shapes added to Me.Shapes belong to this block's page. The contents of each
            ' conditional sub-block are added to that sub-block's own Shapes at the end of this
            ' method.
            Me.Shapes.Add(flowCalibNumOutgoingTagNameFlowCalibNumTag)
            Me.Shapes.Add(maxDiffPressure)
            Me.Shapes.Add(squareRootDiffPressure)
            Me.Shapes.Add(multiplyFlow)
            Me.Shapes.Add(sqrtDPOutgoingTagNameSqrtDPTag)
            Me.Shapes.Add(diffPressureFloorConstant)
            Me.Shapes.Add(notEqualFlowCalib)
            Me.Shapes.Add(flowCalibIncomingTagNameFlowCalibTag)
            Me.Shapes.Add(enFlowCalibResetOutgoingTagNameEnFlowCalib)
            Me.Shapes.Add(flowCalibNotEqualConstant)
            Me.Shapes.Add(andEnKFactorCalc)
            Me.Shapes.Add(notEqualSqrtDP)
            Me.Shapes.Add(enKFactorCalcOutgoingTagNameEnKFactorCalcTag)
            Me.Shapes.Add(sqrtDPIncomingTagNameSqrtDPTag2)
            Me.Shapes.Add(sqrtDPNotEqualConstant)
            Me.Shapes.Add(equalKFactorNvi)
            Me.Shapes.Add(kFactorNviOutgoingTagNameKFactorNvi)
            Me.Shapes.Add(kFactorNumConstantOutgoingTagNameKFactorNumCon)
            Me.Shapes.Add(simpleConditionalKFactorNumConstant)
            Me.Shapes.Add(flowCalibIncomingTagNameFlowCalibTag1)
            Me.Shapes.Add(textShapeNotesLeCompilateurGfxDeterminequelT)
            Me.Shapes.Add(sqrtDPIncomingTagNameSqrtDPTag)
            Me.Shapes.Add(simpleConditionalKFactorNvi)
            Me.Shapes.Add(sqrtDPIncomingTagNameSqrtDPTag1)
            Me.Shapes.Add(flowCalibIncomingTagNameFlowCalibTag2)
            Me.Shapes.Add(kFactorNviIncomingTagNameKFactorNvi)
            Me.Shapes.Add(simpleConditionalFlowCalibResetNumConstant)
            Me.Shapes.Add(flowCalibNumIncomingTagNameFlowCalibNumTag)
            Me.Shapes.Add(andFlowCalibResetNumConstant)
            Me.Shapes.Add(enFlowCalibResetIncomingTagNameEnFlowCalibRese)
            Me.Shapes.Add(flowCalibNumConstantIncomingTagNameFlowCalibNu)
            Me.Shapes.Add(simpleConditionalFlowCalibResetNvi)
            Me.Shapes.Add(flowCalibNumIncomingTagNameFlowCalibNumTag1)
            Me.Shapes.Add(andFlowCalibResetNvi)
            Me.Shapes.Add(enFlowCalibResetIncomingTagNameEnFlowCalibRese1)
            Me.Shapes.Add(flowCalibNviIncomingTagNameFlowCalibNvi)
            Me.Shapes.Add(kFactorObjectTypeConstant)
            Me.Shapes.Add(kFactorNviConstantEnableKfactorCalc)
            Me.Shapes.Add(equalKFactorNumConstant)
            Me.Shapes.Add(kFactorNumConstantConstantEnableKfactorCalc)
            Me.Shapes.Add(equalKFactorNumValue)
            Me.Shapes.Add(kFactorNumValueConstantEnableKfactorCalc)
            Me.Shapes.Add(kFactorNumValueOutgoingTagNameKFactorNumValue1)
            Me.Shapes.Add(equalFlowCalibNvi)
            Me.Shapes.Add(flowCalibObjectTypeConstant)
            Me.Shapes.Add(flowCalibNviOutgoingTagNameFlowCalibNvi)
            Me.Shapes.Add(flowCalibNviConstantEnableflowcalib)
            Me.Shapes.Add(equalFlowCalibNumConstant)
            Me.Shapes.Add(flowCalibNumConstantOutgoingTagNameFlowCalibNu)
            Me.Shapes.Add(flowCalibNumConstantConstantEnableflowcalib)
            Me.Shapes.Add(equalFlowCalibNumValue)
            Me.Shapes.Add(flowCalibNumValueOutgoingTagNameFlowCalibNumVa)
            Me.Shapes.Add(flowCalibNumValueConstantEnableflowcalib)
            Me.Shapes.Add(simpleConditionalKFactorNumValue)
            Me.Shapes.Add(flowCalibIncomingTagNameFlowCalibTag12)
            Me.Shapes.Add(sqrtDPIncomingTagNameSqrtDPTag12)
            Me.Shapes.Add(simpleConditionalFlowCalibResetNumValue)
            Me.Shapes.Add(flowCalibNumIncomingTagNameFlowCalibNumTag2)
            Me.Shapes.Add(andFlowCalibResetNumValue)
            Me.Shapes.Add(enFlowCalibResetIncomingTagNameEnFlowCalibRese2)
            Me.Shapes.Add(flowCalibNumValueIncomingTagNameFlowCalibNumVa1)
            Me.Shapes.Add(kFactorIncomingTagNameKFactorTag)
            Me.Shapes.Add(kFactorOutgoingTagNameKFactorTag)
            Me.Shapes.Add(kFactorNumOutgoingTagNameKFactorNumTag)
            Me.Shapes.Add(kFactorNumIncomingTagNameKFactorNumTag1)
            Me.Shapes.Add(kFactorNumIncomingTagNameKFactorNumTag2)
            Me.Shapes.Add(kFactorNumIncomingTagNameKFactorNumTag3)
            Me.Shapes.Add(enFlowCalibResetIncomingTagNameEnFlowCalibRese3)
            Me.Shapes.Add(betweenLimitFlowCalib)
            Me.Shapes.Add(greaterThanFlowCalibNum)
            Me.Shapes.Add(flowCalibNumIncomingTagNameFlowCalibNumTag3)
            Me.Shapes.Add(flowCalibNumLimitConstant)
            Me.Shapes.Add(andEnFlowCalibReset)
            Me.Shapes.Add(betweenLimitKFactor)
            Me.Shapes.Add(enKFactorCalcIncomingTagNameEnKFactorCalcTag)
            Me.Shapes.Add(andKFactorNvi)
            Me.Shapes.Add(andKFactorNumConstant)
            Me.Shapes.Add(enKFactorCalcIncomingTagNameEnKFactorCalcTag1)
            Me.Shapes.Add(kFactorNumConstantIncomingTagNameKFactorNumCon1)
            Me.Shapes.Add(andKFactorNumValue)
            Me.Shapes.Add(enKFactorCalcIncomingTagNameEnKFactorCalcTag2)
            Me.Shapes.Add(kFactorNumValueIncomingTagNameKFactorNumValue2)

            ' links between the blocks
            '////////////////////////////////////////////
            Block.CreateLink(maxDiffPressure.OutputPorts("Output"), squareRootDiffPressure.InputPorts("Input"))
            ' This link completes the main path, in which the floored DiffPressure goes through
            ' SquareRoot and is multiplied by KFactor to give Flow. For example, DiffPressure 16
            ' above the floor and KFactor 2.5 give a square root of 4 and a Flow of 10.
            Block.CreateLink(squareRootDiffPressure.OutputPorts("Output"), multiplyFlow.InputPorts("Input1"))
            ' The same square root is published as SqrtDP, the divisor used by every KFactor
            ' sub-block, so the recalculation and the Flow output share one value.
            Block.CreateLink(squareRootDiffPressure.OutputPorts("Output"), sqrtDPOutgoingTagNameSqrtDPTag.InputPorts("Input"))
            Block.CreateLink(multiplyFlow.OutputPorts("Output"), Me.OutputPorts("Flow"))
            ' The floor goes to Input2, while DiffPressure enters Input1 through the exported link
            ' further down.
            Block.CreateLink(diffPressureFloorConstant.OutputPorts("Output"), maxDiffPressure.InputPorts("Input2"))
            ' EnFlow_CalibReset is the And of the FlowCalib Between check (Input1), GreaterThan on
            ' FlowCalib_Num (Input2) and NotEqual on FlowCalib (Input3). All three must hold
            ' before any FlowCalib reset sub-block can be enabled.
            Block.CreateLink(notEqualFlowCalib.OutputPorts("Output"), andEnFlowCalibReset.InputPorts("Input3"))
            Block.CreateLink(flowCalibIncomingTagNameFlowCalibTag.OutputPorts("Output"), notEqualFlowCalib.InputPorts("Input1"))
            Block.CreateLink(flowCalibNotEqualConstant.OutputPorts("Output"), notEqualFlowCalib.InputPorts("Input2"))
            Block.CreateLink(andEnKFactorCalc.OutputPorts("Output"), enKFactorCalcOutgoingTagNameEnKFactorCalcTag.InputPorts("Input"))
            ' EnKFactor_Calc is the And of the KFactor Between check (Input1), NotEqual on SqrtDP
            ' (Input2) and EnFlow_CalibReset (Input3).
            Block.CreateLink(notEqualSqrtDP.OutputPorts("Output"), andEnKFactorCalc.InputPorts("Input2"))
            Block.CreateLink(sqrtDPIncomingTagNameSqrtDPTag2.OutputPorts("Output"), notEqualSqrtDP.InputPorts("Input1"))
            Block.CreateLink(sqrtDPNotEqualConstant.OutputPorts("Output"), notEqualSqrtDP.InputPorts("Input2"))
            Block.CreateLink(equalKFactorNvi.OutputPorts("Output"), kFactorNviOutgoingTagNameKFactorNvi.InputPorts("Input"))
            ' The FlowCalib and SqrtDP values reach each KFactor sub-block through separate
            ' IncomingTag shapes that read the shared tags.
            Block.CreateLink(flowCalibIncomingTagNameFlowCalibTag1.OutputPorts("Output"), simpleConditionalKFactorNumConstant.InputPorts("FlowCalib"))
            Block.CreateLink(sqrtDPIncomingTagNameSqrtDPTag.OutputPorts("Output"), simpleConditionalKFactorNumConstant.InputPorts("SqrtDP"))
            Block.CreateLink(sqrtDPIncomingTagNameSqrtDPTag1.OutputPorts("Output"), simpleConditionalKFactorNvi.InputPorts("SqrtDP"))
            Block.CreateLink(flowCalibIncomingTagNameFlowCalibTag2.OutputPorts("Output"), simpleConditionalKFactorNvi.InputPorts("FlowCalib"))
            Block.CreateLink(kFactorNviIncomingTagNameKFactorNvi.OutputPorts("Output"), andKFactorNvi.InputPorts("Input2"))
            Block.CreateLink(flowCalibNumIncomingTagNameFlowCalibNumTag.OutputPorts("Output"), simpleConditionalFlowCalibResetNumConstant.InputPorts("FlowCalibNum"))
            ' Each reset sub-block is enabled by EnFlow_CalibReset And the Equal flag for its
            ' object type. The three flags compare one type value against three different
            ' constants.
            Block.CreateLink(andFlowCalibResetNumConstant.OutputPorts("Output"), simpleConditionalFlowCalibResetNumConstant.InputPorts("Enabled"))
            Block.CreateLink(enFlowCalibResetIncomingTagNameEnFlowCalibRese.OutputPorts("Output"), andFlowCalibResetNumConstant.InputPorts("Input1"))
            Block.CreateLink(flowCalibNumConstantIncomingTagNameFlowCalibNu.OutputPorts("Output"), andFlowCalibResetNumConstant.InputPorts("Input2"))
            Block.CreateLink(flowCalibNumIncomingTagNameFlowCalibNumTag1.OutputPorts("Output"), simpleConditionalFlowCalibResetNvi.InputPorts("FlowCalibNum"))
            Block.CreateLink(andFlowCalibResetNvi.OutputPorts("Output"), simpleConditionalFlowCalibResetNvi.InputPorts("Enabled"))
            Block.CreateLink(enFlowCalibResetIncomingTagNameEnFlowCalibRese1.OutputPorts("Output"), andFlowCalibResetNvi.InputPorts("Input1"))
            Block.CreateLink(flowCalibNviIncomingTagNameFlowCalibNvi.OutputPorts("Output"), andFlowCalibResetNvi.InputPorts("Input2"))
            ' The KFactor object-type constant fans out to three Equal tests and one Between
            ' check. Each Equal result is published as a tag for its own And block.
            Block.CreateLink(kFactorObjectTypeConstant.OutputPorts("Output"), equalKFactorNvi.InputPorts("Input1"))
            Block.CreateLink(kFactorObjectTypeConstant.OutputPorts("Output"), equalKFactorNumConstant.InputPorts("Input1"))
            Block.CreateLink(kFactorObjectTypeConstant.OutputPorts("Output"), equalKFactorNumValue.InputPorts("Input1"))
            Block.CreateLink(kFactorObjectTypeConstant.OutputPorts("Output"), betweenLimitKFactor.InputPorts("Input"))
            Block.CreateLink(kFactorNviConstantEnableKfactorCalc.OutputPorts("Output"), equalKFactorNvi.InputPorts("Input2"))
            ' The network-variable constant doubles as the low limit and the 2.0 constant as the
            ' high limit. Together they bound the range of types the recalculation accepts.
            Block.CreateLink(kFactorNviConstantEnableKfactorCalc.OutputPorts("Output"), betweenLimitKFactor.InputPorts("LowLimit"))
            Block.CreateLink(equalKFactorNumConstant.OutputPorts("Output"), kFactorNumConstantOutgoingTagNameKFactorNumCon.InputPorts("Input"))
            Block.CreateLink(kFactorNumConstantConstantEnableKfactorCalc.OutputPorts("Output"), equalKFactorNumConstant.InputPorts("Input2"))
            Block.CreateLink(equalKFactorNumValue.OutputPorts("Output"), kFactorNumValueOutgoingTagNameKFactorNumValue1.InputPorts("Input"))
            Block.CreateLink(kFactorNumValueConstantEnableKfactorCalc.OutputPorts("Output"), equalKFactorNumValue.InputPorts("Input2"))
            Block.CreateLink(kFactorNumValueConstantEnableKfactorCalc.OutputPorts("Output"), betweenLimitKFactor.InputPorts("HighLimit"))
            Block.CreateLink(equalFlowCalibNvi.OutputPorts("Output"), flowCalibNviOutgoingTagNameFlowCalibNvi.InputPorts("Input"))
            ' The same structure built from FlowCalibObjectType drives the three reset flags and
            ' the reset range check.
            Block.CreateLink(flowCalibObjectTypeConstant.OutputPorts("Output"), equalFlowCalibNvi.InputPorts("Input1"))
            Block.CreateLink(flowCalibObjectTypeConstant.OutputPorts("Output"), equalFlowCalibNumConstant.InputPorts("Input1"))
            Block.CreateLink(flowCalibObjectTypeConstant.OutputPorts("Output"), equalFlowCalibNumValue.InputPorts("Input1"))
            Block.CreateLink(flowCalibObjectTypeConstant.OutputPorts("Output"), betweenLimitFlowCalib.InputPorts("Input"))
            Block.CreateLink(flowCalibNviConstantEnableflowcalib.OutputPorts("Output"), equalFlowCalibNvi.InputPorts("Input2"))
            Block.CreateLink(flowCalibNviConstantEnableflowcalib.OutputPorts("Output"), betweenLimitFlowCalib.InputPorts("LowLimit"))
            Block.CreateLink(equalFlowCalibNumConstant.OutputPorts("Output"), flowCalibNumConstantOutgoingTagNameFlowCalibNu.InputPorts("Input"))
            Block.CreateLink(flowCalibNumConstantConstantEnableflowcalib.OutputPorts("Output"), equalFlowCalibNumConstant.InputPorts("Input2"))
            Block.CreateLink(equalFlowCalibNumValue.OutputPorts("Output"), flowCalibNumValueOutgoingTagNameFlowCalibNumVa.InputPorts("Input"))
            Block.CreateLink(flowCalibNumValueConstantEnableflowcalib.OutputPorts("Output"), equalFlowCalibNumValue.InputPorts("Input2"))
            Block.CreateLink(flowCalibNumValueConstantEnableflowcalib.OutputPorts("Output"), betweenLimitFlowCalib.InputPorts("HighLimit"))
            Block.CreateLink(flowCalibIncomingTagNameFlowCalibTag12.OutputPorts("Output"), simpleConditionalKFactorNumValue.InputPorts("FlowCalib"))
            Block.CreateLink(sqrtDPIncomingTagNameSqrtDPTag12.OutputPorts("Output"), simpleConditionalKFactorNumValue.InputPorts("SqrtDP"))
            Block.CreateLink(flowCalibNumIncomingTagNameFlowCalibNumTag2.OutputPorts("Output"), simpleConditionalFlowCalibResetNumValue.InputPorts("FlowCalibNum"))
            Block.CreateLink(andFlowCalibResetNumValue.OutputPorts("Output"), simpleConditionalFlowCalibResetNumValue.InputPorts("Enabled"))
            Block.CreateLink(enFlowCalibResetIncomingTagNameEnFlowCalibRese2.OutputPorts("Output"), andFlowCalibResetNumValue.InputPorts("Input1"))
            Block.CreateLink(flowCalibNumValueIncomingTagNameFlowCalibNumVa1.OutputPorts("Output"), andFlowCalibResetNumValue.InputPorts("Input2"))
            Block.CreateLink(kFactorIncomingTagNameKFactorTag.OutputPorts("Output"), simpleConditionalKFactorNvi.InputPorts("KFactor"))
            Block.CreateLink(kFactorNumIncomingTagNameKFactorNumTag1.OutputPorts("Output"), simpleConditionalKFactorNvi.InputPorts("KFactorNum"))
            Block.CreateLink(kFactorNumIncomingTagNameKFactorNumTag2.OutputPorts("Output"), simpleConditionalKFactorNumValue.InputPorts("KFactorNum"))
            Block.CreateLink(kFactorNumIncomingTagNameKFactorNumTag3.OutputPorts("Output"), simpleConditionalKFactorNumConstant.InputPorts("KFactorNum"))
            ' Feeding EnFlow_CalibReset into the KFactor enable means KFactor is recomputed only
            ' under the same conditions that enable a FlowCalib reset, and only when SqrtDP also
            ' passes its test.
            Block.CreateLink(enFlowCalibResetIncomingTagNameEnFlowCalibRese3.OutputPorts("Output"), andEnKFactorCalc.InputPorts("Input3"))
            Block.CreateLink(betweenLimitFlowCalib.OutputPorts("Output"), andEnFlowCalibReset.InputPorts("Input1"))
            Block.CreateLink(greaterThanFlowCalibNum.OutputPorts("Output"), andEnFlowCalibReset.InputPorts("Input2"))
            Block.CreateLink(flowCalibNumIncomingTagNameFlowCalibNumTag3.OutputPorts("Output"), greaterThanFlowCalibNum.InputPorts("Input1"))
            ' FlowCalib_Num must exceed this constant, which keeps its default value.
            Block.CreateLink(flowCalibNumLimitConstant.OutputPorts("Output"), greaterThanFlowCalibNum.InputPorts("Input2"))
            Block.CreateLink(andEnFlowCalibReset.OutputPorts("Output"), enFlowCalibResetOutgoingTagNameEnFlowCalib.InputPorts("Input"))
            Block.CreateLink(betweenLimitKFactor.OutputPorts("Output"), andEnKFactorCalc.InputPorts("Input1"))
            Block.CreateLink(enKFactorCalcIncomingTagNameEnKFactorCalcTag.OutputPorts("Output"), andKFactorNvi.InputPorts("Input1"))
            ' The network-variable KFactor sub-block is enabled only when EnKFactor_Calc and
            ' KFactorNvi are both true. The NumericConstant and NumericValue sub-blocks below
            ' follow the same pattern.
            Block.CreateLink(andKFactorNvi.OutputPorts("Output"), simpleConditionalKFactorNvi.InputPorts("Enabled"))
            Block.CreateLink(andKFactorNumConstant.OutputPorts("Output"), simpleConditionalKFactorNumConstant.InputPorts("Enabled"))
            Block.CreateLink(enKFactorCalcIncomingTagNameEnKFactorCalcTag1.OutputPorts("Output"), andKFactorNumConstant.InputPorts("Input1"))
            Block.CreateLink(kFactorNumConstantIncomingTagNameKFactorNumCon1.OutputPorts("Output"), andKFactorNumConstant.InputPorts("Input2"))
            Block.CreateLink(andKFactorNumValue.OutputPorts("Output"), simpleConditionalKFactorNumValue.InputPorts("Enabled"))
            Block.CreateLink(enKFactorCalcIncomingTagNameEnKFactorCalcTag2.OutputPorts("Output"), andKFactorNumValue.InputPorts("Input1"))
            Block.CreateLink(kFactorNumValueIncomingTagNameKFactorNumValue2.OutputPorts("Output"), andKFactorNumValue.InputPorts("Input2"))

            ' exported links
            '////////////////////////////////////////////
            Block.CreateLink(Me.InputPorts("DiffPressure"), maxDiffPressure.InputPorts("Input1"))
            ' KFactor both multiplies the square root and is republished as a tag, so the
            ' network-variable sub-block can compare it with the value read back from the
            ' variable.
            Block.CreateLink(Me.InputPorts("KFactor"), multiplyFlow.InputPorts("Input2"))
            Block.CreateLink(Me.InputPorts("KFactor"), kFactorOutgoingTagNameKFactorTag.InputPorts("Input"))
            ' KFactorNum, FlowCalib and FlowCalibNum enter only through tags. They are consumed by
            ' the tests and conditional sub-blocks and never by the Flow path.
            Block.CreateLink(Me.InputPorts("KFactorNum"), kFactorNumOutgoingTagNameKFactorNumTag.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("FlowCalib"), flowCalibOutgoingTagNameFlowCalibTag.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("FlowCalibNum"), flowCalibNumOutgoingTagNameFlowCalibNumTag.InputPorts("Input"))

            ' Conditional block for KFactorNumConstant
            '#####################################################

            Dim divideKFactorAsNumericConstant As New Divide()
            ' The generic numeric constant is the write target in this sub-block, and its Number
            ' input is fed KFactorNum.
            Dim kFactorGenericShortStackNumericConstant As New GenericShortStackNumericConstant()

            divideKFactorAsNumericConstant.Bounds = New Rectangle(252, 60, 96, 60)
            kFactorGenericShortStackNumericConstant.Bounds = New Rectangle(564, 48, 132, 60)
            kFactorGenericShortStackNumericConstant.Name = "KFactor"

            simpleConditionalKFactorNumConstant.Shapes.Add(divideKFactorAsNumericConstant)
            simpleConditionalKFactorNumConstant.Shapes.Add(kFactorGenericShortStackNumericConstant)

            ' The quotient becomes the new KFactor. For example, FlowCalib 30 and SqrtDP 4 give
            ' 7.5, which is sent to the target's Input.
            Block.CreateLink(divideKFactorAsNumericConstant.OutputPorts("Output"), kFactorGenericShortStackNumericConstant.InputPorts("Input"))

            ' FlowCalib goes to Input1 and SqrtDP to Input2. The SqrtDP NotEqual test in
            ' EnKFactor_Calc gates whether this division is enabled.
            Block.CreateLink(simpleConditionalKFactorNumConstant.InputPorts("FlowCalib"), divideKFactorAsNumericConstant.InputPorts("Input1"))
            Block.CreateLink(simpleConditionalKFactorNumConstant.InputPorts("SqrtDP"), divideKFactorAsNumericConstant.InputPorts("Input2"))
            ' The exported KFactorNum input feeds only the Number of the target and plays no part
            ' in the division.
            Block.CreateLink(simpleConditionalKFactorNumConstant.InputPorts("KFactorNum"), kFactorGenericShortStackNumericConstant.InputPorts("Number"))

            ' Conditional block for KFactor
            '#####################################################

            Dim divideFlowCalibBySqrtDP As New Divide()
            ' The network-variable case uses two network-variable blocks with the same Number. One
            ' receives the new KFactor, and the output of the other is used to correct it.
            Dim kFactorGenericShortStackNetworkVariableInput As New GenericShortStackNetworkVariableInput()
            Dim kFactorValueGenericShortStackNetworkVariableInput As New GenericShortStackNetworkVariableInput()
            ' This Divide takes KFactor as Input1 and the read-back variable value as Input2. The
            ' quotient scales the raw FlowCalib / SqrtDP result.
            Dim divideKFactorByVariableValue As New Divide()
            ' The final value is (FlowCalib / SqrtDP) / (KFactor / variable value). For example,
            ' FlowCalib 30, SqrtDP 3, KFactor 4 and variable value 2 give 10 / 2 = 5, which is fed
            ' to the network-variable target.
            Dim divideKFactorAsNetworkVariable As New Divide()

            divideFlowCalibBySqrtDP.Bounds = New Rectangle(204, 132, 96, 60)
            kFactorGenericShortStackNetworkVariableInput.Bounds = New Rectangle(708, 120, 132, 60)
            kFactorGenericShortStackNetworkVariableInput.Name = "KFactor"
            kFactorValueGenericShortStackNetworkVariableInput.Bounds = New Rectangle(168, 240, 132, 48)
            kFactorValueGenericShortStackNetworkVariableInput.Name = "KFactor"
            divideKFactorByVariableValue.Bounds = New Rectangle(372, 228, 96, 60)
            divideKFactorAsNetworkVariable.Bounds = New Rectangle(540, 132, 96, 60)

            simpleConditionalKFactorNvi.Shapes.Add(divideFlowCalibBySqrtDP)
            simpleConditionalKFactorNvi.Shapes.Add(kFactorGenericShortStackNetworkVariableInput)
            simpleConditionalKFactorNvi.Shapes.Add(kFactorValueGenericShortStackNetworkVariableInput)
            simpleConditionalKFactorNvi.Shapes.Add(divideKFactorByVariableValue)
            simpleConditionalKFactorNvi.Shapes.Add(divideKFactorAsNetworkVariable)

            Block.CreateLink(divideFlowCalibBySqrtDP.OutputPorts("Output"), divideKFactorAsNetworkVariable.InputPorts("Input1"))
            Block.CreateLink(kFactorValueGenericShortStackNetworkVariableInput.OutputPorts("Output"), divideKFactorByVariableValue.InputPorts("Input2"))
            Block.CreateLink(divideKFactorByVariableValue.OutputPorts("Output"), divideKFactorAsNetworkVariable.InputPorts("Input2"))
            ' Only the outer quotient reaches the target's Input, so the correction ratio is
            ' applied before the write.
            Block.CreateLink(divideKFactorAsNetworkVariable.OutputPorts("Output"), kFactorGenericShortStackNetworkVariableInput.InputPorts("Input"))

            Block.CreateLink(simpleConditionalKFactorNvi.InputPorts("FlowCalib"), divideFlowCalibBySqrtDP.InputPorts("Input1"))
            Block.CreateLink(simpleConditionalKFactorNvi.InputPorts("SqrtDP"), divideFlowCalibBySqrtDP.InputPorts("Input2"))
            Block.CreateLink(simpleConditionalKFactorNvi.InputPorts("KFactor"), divideKFactorByVariableValue.InputPorts("Input1"))
            Block.CreateLink(simpleConditionalKFactorNvi.InputPorts("KFactorNum"), kFactorGenericShortStackNetworkVariableInput.InputPorts("Number"))
            ' Both network-variable blocks receive KFactorNum, so the value read back and the
            ' value written refer to the same number.
            Block.CreateLink(simpleConditionalKFactorNvi.InputPorts("KFactorNum"), kFactorValueGenericShortStackNetworkVariableInput.InputPorts("Number"))


            ' Conditional block for flow calib reset numeric constant
            '#####################################################

            Dim resetValueForNumConstant As New InternalConstantNumeric()
            ' This reset sub-block, for a numeric-constant FlowCalib source, sends a constant into
            ' the generic numeric constant whose Number is FlowCalibNum.
            Dim flowCalibGenericShortStackNumericConstant As New GenericShortStackNumericConstant()

            ' The reset constant keeps its default value. That value is what the FlowCalib target
            ' receives when this sub-block is enabled.
            resetValueForNumConstant.Bounds = New Rectangle(24, 48, 96, 12)
            flowCalibGenericShortStackNumericConstant.Bounds = New Rectangle(192, 12, 132, 60)
            flowCalibGenericShortStackNumericConstant.Name = "FlowCalib"

            simpleConditionalFlowCalibResetNumConstant.Shapes.Add(resetValueForNumConstant)
            simpleConditionalFlowCalibResetNumConstant.Shapes.Add(flowCalibGenericShortStackNumericConstant)

            Block.CreateLink(resetValueForNumConstant.OutputPorts("Output"), flowCalibGenericShortStackNumericConstant.InputPorts("Input"))
            ' FlowCalibNum only selects the target through its Number and does not change the
            ' value written.
            Block.CreateLink(simpleConditionalFlowCalibResetNumConstant.InputPorts("FlowCalibNum"), flowCalibGenericShortStackNumericConstant.InputPorts("Number"))

            ' Conditional block for flow calib reset nvi
            '#####################################################

            Dim resetValueForNvi As New InternalConstantNumeric()
            ' This reset sub-block handles a FlowCalib wired from a network-variable input. It
            ' writes its own default-valued constant into a network-variable block numbered by
            ' FlowCalibNum.
            Dim flowCalibGenericShortStackNetworkVariableInput As New GenericShortStackNetworkVariableInput()

            resetValueForNvi.Bounds = New Rectangle(24, 48, 96, 12)
            flowCalibGenericShortStackNetworkVariableInput.Bounds = New Rectangle(192, 12, 132, 84)
            flowCalibGenericShortStackNetworkVariableInput.Name = "FlowCalib"

            simpleConditionalFlowCalibResetNvi.Shapes.Add(resetValueForNvi)
            simpleConditionalFlowCalibResetNvi.Shapes.Add(flowCalibGenericShortStackNetworkVariableInput)

            ' Unlike the KFactor network-variable path, the reset applies no correction ratio, so
            ' the constant goes straight to Input.
            Block.CreateLink(resetValueForNvi.OutputPorts("Output"), flowCalibGenericShortStackNetworkVariableInput.InputPorts("Input"))
            Block.CreateLink(simpleConditionalFlowCalibResetNvi.InputPorts("FlowCalibNum"), flowCalibGenericShortStackNetworkVariableInput.InputPorts("Number"))

            ' Conditional block for KFactor numerical value
            '#####################################################

            Dim divideKFactorAsNumericValue As New Divide()
            ' This sub-block is the numeric-value counterpart of the numeric-constant KFactor
            ' sub-block. The division FlowCalib / SqrtDP is the same, and only the target block
            ' type differs.
            Dim kFactorAsNumericValueGenericShortStackNumericValue As New GenericShortStackNumericValue()

            divideKFactorAsNumericValue.Bounds = New Rectangle(252, 60, 96, 60)
            kFactorAsNumericValueGenericShortStackNumericValue.Bounds = New Rectangle(564, 48, 144, 60)
            kFactorAsNumericValueGenericShortStackNumericValue.Name = "KFactor"

            simpleConditionalKFactorNumValue.Shapes.Add(divideKFactorAsNumericValue)
            simpleConditionalKFactorNumValue.Shapes.Add(kFactorAsNumericValueGenericShortStackNumericValue)

            Block.CreateLink(divideKFactorAsNumericValue.OutputPorts("Output"), kFactorAsNumericValueGenericShortStackNumericValue.InputPorts("Input"))

            Block.CreateLink(simpleConditionalKFactorNumValue.InputPorts("FlowCalib"), divideKFactorAsNumericValue.InputPorts("Input1"))
            Block.CreateLink(simpleConditionalKFactorNumValue.InputPorts("SqrtDP"), divideKFactorAsNumericValue.InputPorts("Input2"))
            ' KFactorNum again only sets the Number of the target. For example, with KFactorNum
            ' unwired the target gets -1 as its Number.
            Block.CreateLink(simpleConditionalKFactorNumValue.InputPorts("KFactorNum"), kFactorAsNumericValueGenericShortStackNumericValue.InputPorts("Number"))

            ' Conditional block for flow calib reset numeric value
            '#####################################################

            Dim resetValueForNumValue As New InternalConstantNumeric()
            ' This reset sub-block is for a numeric-value FlowCalib source. A default-valued
            ' constant goes into the generic numeric value whose Number is FlowCalibNum.
            Dim flowCalibGenericShortStackNumericValue As New GenericShortStackNumericValue()

            resetValueForNumValue.Bounds = New Rectangle(24, 48, 96, 12)
            flowCalibGenericShortStackNumericValue.Bounds = New Rectangle(192, 12, 144, 60)
            flowCalibGenericShortStackNumericValue.Name = "FlowCalib"

            simpleConditionalFlowCalibResetNumValue.Shapes.Add(resetValueForNumValue)
            simpleConditionalFlowCalibResetNumValue.Shapes.Add(flowCalibGenericShortStackNumericValue)

            Block.CreateLink(resetValueForNumValue.OutputPorts("Output"), flowCalibGenericShortStackNumericValue.InputPorts("Input"))
            ' This completes the last of the six conditional sub-blocks. Each one has its Enabled
            ' input wired in the links section above.
            Block.CreateLink(simpleConditionalFlowCalibResetNumValue.InputPorts("FlowCalibNum"), flowCalibGenericShortStackNumericValue.InputPorts("Number"))
        End Sub

        ''' <summary>
        ''' Clones this instance.
        ''' </summary>
        ''' <returns>The cloned instance.</returns>
        Public Overrides Function Clone() As Shape
            ' A fresh instance is built through the default constructor, which recreates the
            ' internal graph.
            Dim shp As New ShortStackFlowCalculation()
            ' Properties are then copied from this instance onto the copy, so the copy starts from
            ' its own internals rather than sharing this instance's shapes.
            Me.CopyShapeProperties(shp)
            Return shp
        End Function

        ''' <summary>
        ''' This is the callback registered by the deserialization constructor. The context argument
        ''' is not used.
        ''' </summary>
        Private Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            ' Runs the classification once the whole deserialization process has completed.
            Me.AssignObjectTypes()
        End Sub


        ''' <summary>
        ''' Any new incoming link reclassifies both sources, even when it targets another input such
        ''' as DiffPressure, because the event arguments are not inspected.
        ''' </summary>
        Protected Overrides Sub OnIncomingLinkCreated(ByVal e As LinkCreatedEventArgs)
            MyBase.OnIncomingLinkCreated(e)

            ' Runs after the base handler, so the new link is processed by the base first.
            Me.AssignObjectTypes()
        End Sub

        ''' <summary>
        ''' Removing a link also reclassifies both sources. A KFactor or FlowCalib port left unwired
        ''' becomes Other, which lies above the 2.0 high limit of its Between check.
        ''' </summary>
        Protected Overrides Sub OnIncomingLinkRemoved(ByVal e As LinkRemovedEventArgs)
            MyBase.OnIncomingLinkRemoved(e)

            Me.AssignObjectTypes()
        End Sub


        ''' <summary>
        ''' Classifies what feeds the KFactor and FlowCalib ports and stores each result in its
        ''' object-type property. Through the linked constants, these results select which
        ''' conditional sub-blocks may be enabled. The two ports are handled independently in the
        ''' same way.
        ''' </summary>
        Private Sub AssignObjectTypes()
            ' An unwired port is classified as Other. The source lookup is attempted only for a
            ' connected port, because it reads the incoming link without checking for one.
            If CType(Me.InputPorts("KFactor"), ExportedInputPort).IsConnectedAsInput() Then
                Dim kFactorPort As IInputPort = Me.InputPorts("KFactor")
                Dim kFactorSource As Block = Me.GetInputSourceBlock(kFactorPort)
                ' For example, a KFactor wired from a network-variable input, either directly or
                ' through a tag, yields NetworkVariable, which makes KFactorNvi the active flag.
                Me.KFactorObjectType = GetBlockTypeValue(kFactorSource)
            Else
                ' Other disables the KFactor recalculation through the Between range check, while
                ' the Flow path still multiplies by whatever KFactor reads.
                Me.KFactorObjectType = ShortStackFlowCalculationObjectType.Other
            End If

            ' The FlowCalib classification does not depend on the KFactor result, so the two
            ' sources may be of different kinds.
            If CType(Me.InputPorts("FlowCalib"), ExportedInputPort).IsConnectedAsInput() Then
                Dim FlowCalibPort As IInputPort = Me.InputPorts("FlowCalib")
                Dim FlowCalibSource As Block = Me.GetInputSourceBlock(FlowCalibPort)
                Me.FlowCalibObjectType = GetBlockTypeValue(FlowCalibSource)
            Else
                ' Other on FlowCalib keeps EnFlow_CalibReset false, which in turn keeps
                ' EnKFactor_Calc false.
                Me.FlowCalibObjectType = ShortStackFlowCalculationObjectType.Other
            End If
        End Sub


        ''' <summary>
        ''' Returns the block at the far end of the port's incoming link. If that block is an
        ''' IncomingTag, it resolves one level to the block that owns the referenced output.
        ''' </summary>
        Private Function GetInputSourceBlock(input As IInputPort) As Block
            ' The caller must ensure the port is connected, because the link and its FromPort are
            ' dereferenced without a check.
            Dim sourceBlock As Block = input.GetIncomingLink().FromPort.Block

            ' Following the tag lets a KFactor or FlowCalib wired through a tag be classified by
            ' its real source rather than as a tag.
            Dim tag As IncomingTag = TryCast(sourceBlock, IncomingTag)
            If (tag IsNot Nothing) Then
                Dim referencedOutput As IOutputPort = tag.GetReferencedOutputPort()
                ' When the tag references no output, the tag itself is returned unchanged.
                If (referencedOutput IsNot Nothing) Then
                    sourceBlock = referencedOutput.Block
                End If
            End If

            Return sourceBlock
        End Function

        ''' <summary>
        ''' Maps a source block to the object kind the recalculation can write to, with each
        ''' dedicated ShortStack block and its Generic counterpart mapping to the same kind.
        ''' Anything else becomes Other, including Nothing, since TypeOf on Nothing is False.
        ''' </summary>
        Private Function GetBlockTypeValue(block As Block) As ShortStackFlowCalculationObjectType
            ' The checks run in this order, so a block matching types in more than one branch
            ' takes the first kind that matches.
            If TypeOf block Is ShortStackNumericValue OrElse TypeOf block Is GenericShortStackNumericValue Then
                Return ShortStackFlowCalculationObjectType.NumericValue
            ElseIf TypeOf block Is ShortStackNumericConstant OrElse TypeOf block Is GenericShortStackNumericConstant Then
                Return ShortStackFlowCalculationObjectType.NumericConstant
            ElseIf TypeOf block Is ShortStackNetworkVariableInput OrElse TypeOf block Is GenericShortStackNetworkVariableInput Then
                Return ShortStackFlowCalculationObjectType.NetworkVariable
            Else
                ' Other corresponds to 3 in the description mapping, which places it outside both
                ' Between ranges and disables the recalculation and the reset.
                Return ShortStackFlowCalculationObjectType.Other
            End If
        End Function
    End Class
End Namespace
