' Builds a composite diagram block that turns ChannelType, DeviceType, Zone and ChannelNumber into
' one resource number, or into null when any of them is out of range. Both constructors call
' CreateBlocks. It lays out a main page of limit constants, four range checks, an AND and an
' output switch. It also nests pages that compute a zone offset and a channel offset and add them.
' Within a page, values travel from OutgoingTags to IncomingTags with the same TagName; between
' pages they travel through exported ports. Clone relies on the constructor to rebuild this
' wiring.
Imports System.Drawing
Imports System.Windows.Forms 'We use this namespace for common types like HorizontalAlignment
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model
Imports Braretix.Shared


Namespace Model.Shapes.Blocks.IP.NLight

    ''' <summary>
    ''' Represents a nLight channel resource number calculator element.
    ''' </summary>
    '''
    ''' <remarks>
    ''' The channel resource number calculator computes a nLight channel resource
    ''' number from the specified channel info.
    ''' </remarks>
    <Serializable()> _
    <SinglePlatformRequirementAttribute("IP")> _
    <SinglePlatformRequirementAttribute("Template:NLightChannel")> _
    <ContextualHelp(2195)> _
    Public Class nLightChannelResourceNumberCalculator
        Inherits CompositeBlock

#Region "Construction and Destruction"

        ''' <summary>
        ''' Creates a new nLightChannelResourceNumberCalculator.
        ''' </summary>
        Public Sub New()
            ' The whole nested diagram, with its limits and links, is built before Width is set.
            ' Width is assigned only on this construction path.
            Call CreateBlocks()

            'Initializes the block width
            Me.Width = 252
        End Sub

        ''' <summary>
        '''  Create a new nLightChannelResourceNumberCalculator with the specified info.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' In a Visual Basic constructor the call to MyBase.New must come first. The serialized
            ' base state is therefore restored from info before the nested pages are built below.
            ' The streaming context is passed on as received and is not read anywhere else in this
            ' class.
            MyBase.New(info, context)

            ' CreateBlocks runs after the base constructor reads info. A deserialized instance
            ' therefore gets the limits and wiring written in this method, just as the
            ' parameterless constructor does.
            Call CreateBlocks()
        End Sub

#End Region

#Region "Property Override"

        ''' <summary>
        ''' The name is a fixed string, the same for every instance. Nothing in CreateBlocks or in
        ''' the inputs changes it, and it is separate from the Name values given to the nested pages
        ''' inside the diagram.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "nLight Channel Calculator"
            End Get
        End Property

        ''' <summary>
        ''' The image is fetched by the fixed key "nLight" through the shared Shape.GetBlockImage
        ''' lookup. Every instance of this block therefore shows the same icon, whatever its inputs
        ''' or limits.
        ''' </summary>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("nLight")
        End Function

        ''' <summary>
        ''' Color.FromArgb with three arguments builds a fully opaque colour from red 45, green 128
        ''' and blue 93. A new value is built on each read, but it is always the same colour.
        ''' </summary>
        Public Overrides ReadOnly Property Color() As System.Drawing.Color
            Get
                Return System.Drawing.Color.FromArgb(45, 128, 93)
            End Get
        End Property

        ''' <summary>
        ''' The category is fixed. Like the colour and the programmatic name, it does not depend on
        ''' the limits or on the wiring built in CreateBlocks.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Miscellaneous
            End Get
        End Property

#End Region

#Region "Implementation"

        ''' <summary>
        ''' Create properties for the block
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            ' No property to create
        End Sub

#End Region


#Region "Create the blocks and link"

        ''' <summary>
        ''' Builds the block as nested pages: the main page (limits, validation, null output),
        ''' Resource Number Calculator (sum of the two offsets), Zone Offset Calculator (local or
        ''' first bridge choice), the two zone offset calculators, and Channel Offset Calculator. In
        ''' this method, values enter a nested page through its exported inputs and are republished
        ''' there as OutgoingTags. IncomingTags with the same TagName read them.
        ''' </summary>
        Public Sub CreateBlocks()

            'Initializes the page size
            PageSize = New Size(1100, 850)

            '-------------------------------------------------------------------------------
            ' Main page
            '-------------------------------------------------------------------------------
            Dim maxZonePerLocalDeviceConst As New InternalConstantNumeric()
            ' Every main-page shape is declared here first, then configured in the sections below,
            ' then added to Me.Shapes, and only then linked. A new shape on this page needs an
            ' entry in each of these four stages, and the links that refer to it come after it is
            ' added.
            Dim maxZonePerFirstDeviceConst As New InternalConstantNumeric()
            ' The multiplexer picks the zone limit that applies to the current DeviceType. Its
            ' Select comes from deviceTypeZeroBase, and Input0 and Input1 come from the two zone
            ' limit tags. Its Output is published as EffectiveMaxZone, which only zoneBetween
            ' reads.
            Dim zoneLimitMultiplexer As New Multiplexer()
            ' Four Between shapes test the four inputs. Each compares the value on Input with
            ' LowLimit and HighLimit. The low limits here are constants of 1. The high limits come
            ' from limit tags, so they follow the constants at the top of the page.
            Dim zoneBetween As New Between()
            Dim zoneMinConst As New InternalConstantNumeric()
            Dim channelNumberBetween As New Between()
            Dim channelNumberMinConst As New InternalConstantNumeric()
            Dim deviceTypeBetween As New Between()
            Dim deviceTypeMinConst As New InternalConstantNumeric()
            Dim maxChannelPerZoneConst As New InternalConstantNumeric()
            Dim maxZonePerLocalDeviceOut As New OutgoingTag()
            Dim maxZonePerFirstDeviceOut As New OutgoingTag()
            Dim maxChannelPerZoneOut As New OutgoingTag()
            Dim channelTypeBetween As New Between()
            Dim channelTypeMinConst As New InternalConstantNumeric()
            Dim maxChannelTypeConst As New InternalConstantNumeric()
            Dim channelTypeOut As New OutgoingTag()
            Dim deviceTypeOut As New OutgoingTag()
            Dim channelNumberOut As New OutgoingTag()
            Dim zoneOut As New OutgoingTag()
            Dim channelTypeValidationIn As New IncomingTag()
            Dim deviceTypeValidationIn As New IncomingTag()
            Dim channelNumberValidationIn As New IncomingTag()
            Dim maxChannelPerZoneValidationIn As New IncomingTag()
            Dim maxDeviceTypeConst As New InternalConstantNumeric()
            Dim zoneValidationIn As New IncomingTag()
            Dim deviceTypeSelectIn As New IncomingTag()
            Dim deviceTypeZeroBase As New Subtract()
            Dim deviceTypeOneConst As New InternalConstantNumeric()
            Dim maxZonePerLocalDeviceIn As New IncomingTag()
            Dim maxZonePerFirstDeviceIn As New IncomingTag()
            Dim effectiveMaxZoneOut As New OutgoingTag()
            Dim invalidDeviceTypeZoneConst As New InternalConstantNumeric()
            Dim effectiveMaxZoneIn As New IncomingTag()
            ' resultSwitch is the last stage of the main page. Select reads AllInputsValid, On
            ' reads ComputedNumber and Off reads the null constant. Its Output is the only thing
            ' linked to the block's exported Number.
            Dim resultSwitch As New Switch()
            ' The brackets in [And], and in [Not] further down, are needed because And and Not are
            ' Visual Basic keywords. The brackets let those shape class names be written as type
            ' names and change nothing else.
            Dim allInputsValidAnd As New [And]()
            Dim allInputsValidOut As New OutgoingTag()
            Dim nullConst As New NullInternalConstant()
            Dim allInputsValidSwitchIn As New IncomingTag()
            Dim titleText As New TextShape()
            Dim inputsHeader As New TextShape()
            Dim logicHeader As New TextShape()
            Dim outputsHeader As New TextShape()
            Dim limitsLabel As New TextShape()
            Dim inputsDescription As New TextShape()
            Dim inputsValidationLabel As New TextShape()
            Dim descriptionText As New TextShape()
            Dim calculationLabel As New TextShape()
            Dim deviceTypeZeroBaseNote As New TextShape()
            Dim zoneLimitNote As New TextShape()
            Dim computedNumberOut As New OutgoingTag()
            Dim computedNumberIn As New IncomingTag()
            Dim switchNote As New TextShape()
            Dim maxChannelTypeOut As New OutgoingTag()
            Dim maxChannelTypeValidationIn As New IncomingTag()
            Dim maxDeviceTypeOut As New OutgoingTag()
            Dim maxDeviceTypeValidationIn As New IncomingTag()
            ' The calculation is wrapped in a SimpleConditionalBlock, which gives it an Enabled
            ' input. Its exported ports are created just below. Its own shapes are added through
            ' resourceNumberCalculator.Shapes after the main page is linked. The main page reaches
            ' it only through those ports.
            Dim resourceNumberCalculator As New SimpleConditionalBlock()
            Dim allInputsValidCalcIn As New IncomingTag()
            Dim channelTypeCalcIn As New IncomingTag()
            Dim deviceTypeCalcIn As New IncomingTag()
            Dim zoneCalcIn As New IncomingTag()
            Dim channelNumberCalcIn As New IncomingTag()
            Dim maxChannelTypeCalcIn As New IncomingTag()
            Dim maxChannelPerZoneCalcIn As New IncomingTag()
            Dim maxZonePerLocalDeviceCalcIn As New IncomingTag()
            Dim calculatorNote As New TextShape()
            ' The main-page sections below configure shapes in this order: limits, input tags,
            ' validation, effective zone limit, output, texts and calculation. The order of these
            ' sections matters only for reading; links are made after everything is added.
            Dim effectiveLimitsLabel As New TextShape()

            'Export the inputs and the output
            CreateExportedInput("ChannelType", PortType.Digital, New Point(24, 504))
            ' These port names are the keys that MyBase.InputPorts looks up when the exported
            ' inputs are linked to the input tags at the end of the main page. Renaming a port
            ' here means renaming that lookup too. All four inputs are digital ports.
            CreateExportedInput("DeviceType", PortType.Digital, New Point(24, 528))
            CreateExportedInput("Zone", PortType.Digital, New Point(24, 552))
            CreateExportedInput("ChannelNumber", PortType.Digital, New Point(24, 576))
            ' Exported ports are created before any shape is configured or linked, because the
            ' links further down find them by name. Number is the single output, and its Point
            ' only places the port on the page.
            CreateExportedOutput("Number", PortType.Digital, New Point(984, 1824))

            'Export the inputs and the output of the composite block containing the calculation
            resourceNumberCalculator.CreateExportedInput("ChannelType", PortType.Digital, New Point(24, 156))
            ' Besides the four channel values, the calculator page needs three limits.
            ' MaxDeviceType is not among them. On the nested pages DeviceType is only compared
            ' with 1, so the calculation uses no device count.
            resourceNumberCalculator.CreateExportedInput("DeviceType", PortType.Digital, New Point(24, 180))
            resourceNumberCalculator.CreateExportedInput("Zone", PortType.Digital, New Point(24, 204))
            resourceNumberCalculator.CreateExportedInput("ChannelNumber", PortType.Digital, New Point(24, 228))
            resourceNumberCalculator.CreateExportedInput("MaxChannelType", PortType.Digital, New Point(24, 252))
            resourceNumberCalculator.CreateExportedInput("MaxChannelPerZone", PortType.Digital, New Point(24, 276))
            resourceNumberCalculator.CreateExportedInput("MaxZonePerLocalDevice", PortType.Digital, New Point(24, 300))
            ' The calculator's Number output is linked to the ComputedNumber tag on the main page.
            ' The names of these seven inputs and this output are used by CreateLink calls both
            ' outside the nested block and inside it, so a rename has to reach both sides.
            resourceNumberCalculator.CreateExportedOutput("Number", PortType.Digital, New Point(984, 480))

            'Limits
            maxZonePerLocalDeviceConst.SingleValue = 3
            ' Bounds only place shapes on the page. The three limit constants share x 36 and step
            ' by 24 in y. Each sits beside its OutgoingTag at x 204 on the same row, so each
            ' constant and its tag read left to right.
            maxZonePerLocalDeviceConst.Bounds = New Rectangle(36, 876, 96, 12)
            ' This is the zone limit for DeviceType 2. It reaches only the validation, through the
            ' multiplexer. Together with the other limits it sets the top of the range: (3 + 8) ×
            ' (1 + 3 × 16) = 11 × 49 = 539.
            maxZonePerFirstDeviceConst.SingleValue = 8
            maxZonePerFirstDeviceConst.Bounds = New Rectangle(36, 900, 96, 12)
            zoneLimitMultiplexer.Bounds = New Rectangle(528, 1008, 96, 84)
            ' zoneBetween is the only check whose high limit changes with another input, because
            ' its HighLimit is EffectiveMaxZone. A local device (DeviceType 1) accepts Zone 1 to
            ' 3, and a first bridge (DeviceType 2) accepts Zone 1 to 8.
            zoneBetween.Bounds = New Rectangle(204, 1296, 120, 72)
            ' The lower bound is 1 because Zone is 1-based. Zone 0 would become index -1 and give
            ' a negative offset.
            zoneMinConst.SingleValue = 1
            zoneMinConst.Bounds = New Rectangle(36, 1332, 96, 12)
            ' channelNumberBetween takes its high limit from the MaxChannelPerZone tag. With 16,
            ' ChannelNumber 16 passes and ChannelNumber 17 fails. A failure turns AllInputsValid
            ' false and the output null.
            channelNumberBetween.Bounds = New Rectangle(600, 1296, 120, 72)
            ' The lower bound is 1 because ChannelNumber is 1-based. ChannelNumber 0 would produce
            ' the zone's own reserved number.
            channelNumberMinConst.SingleValue = 1
            channelNumberMinConst.Bounds = New Rectangle(408, 1332, 120, 12)
            ' deviceTypeBetween accepts 1 to MaxDeviceType. DeviceType 0 or 3 fails here and the
            ' output is null. The zone offset page still compares such a value with 1 and enables
            ' its first bridge calculator, but that result never reaches Number.
            deviceTypeBetween.Bounds = New Rectangle(600, 1212, 120, 72)
            ' With a lower bound of 1, every accepted DeviceType gives a multiplexer select of 0
            ' or more. DeviceType 0 would give a select of -1, but it fails this check, so
            ' AllInputsValid is false whatever the multiplexer returns for it.
            deviceTypeMinConst.SingleValue = 1
            deviceTypeMinConst.Bounds = New Rectangle(432, 1248, 96, 12)
            ' This value bounds ChannelNumber and is the channel count per channel type in the
            ' arithmetic. 16 gives a channel-type block of 16 and, with 3 types, a zone span of
            ' 48.
            maxChannelPerZoneConst.SingleValue = 16
            maxChannelPerZoneConst.Bounds = New Rectangle(36, 924, 96, 12)
            ' The limits are published as tags, so the multiplexer, the range checks and the
            ' calculator inputs all read the same values.
            maxZonePerLocalDeviceOut.TagName = "MaxZonePerLocalDevice"
            ' Each limit constant is linked only to its own OutgoingTag. Readers on this page use
            ' an IncomingTag with the same name, so each limit has one source and any number of
            ' readers. A TagName spelled differently on a reader would leave that reader without
            ' the limit.
            maxZonePerLocalDeviceOut.Bounds = New Rectangle(204, 876, 144, 12)
            maxZonePerFirstDeviceOut.TagName = "MaxZonePerFirstDevice"
            maxZonePerFirstDeviceOut.Bounds = New Rectangle(204, 900, 144, 12)
            maxChannelPerZoneOut.TagName = "MaxChannelPerZone"
            maxChannelPerZoneOut.Bounds = New Rectangle(204, 924, 144, 12)
            ' channelTypeBetween keeps ChannelType between 1 and MaxChannelType. Without it,
            ' ChannelType 4 with ChannelNumber 1 gives a channel offset of 3 × 16 + 1 = 49. In
            ' local zone 1 that is 1 + 49 = 50, the reserved number of local zone 2.
            channelTypeBetween.Bounds = New Rectangle(204, 1212, 120, 72)
            ' The lower bound is 1 because ChannelType is 1-based. ChannelType 0 would give a
            ' negative channel-type block.
            channelTypeMinConst.SingleValue = 1
            channelTypeMinConst.Bounds = New Rectangle(36, 1248, 96, 12)
            ' This value bounds ChannelType and sets how many channel-type blocks fill each zone
            ' span. With 3 and 16, each zone uses 1 + 3 × 16 = 49 numbers, one of them reserved
            ' for the zone itself.
            maxChannelTypeConst.SingleValue = 3
            maxChannelTypeConst.Bounds = New Rectangle(576, 876, 96, 12)

            'Inputs tags
            channelTypeOut.TagName = "ChannelType"
            ' Each exported input is republished once as a tag. Every reader on the main page
            ' takes the value from this tag by name instead of from a direct link to the port. The
            ' readers are the range checks, the multiplexer select and the calculator inputs.
            channelTypeOut.Bounds = New Rectangle(192, 504, 96, 12)
            ' The DeviceType, Zone and ChannelNumber tags follow ChannelType on rows 24 apart.
            ' These are the same rows as their exported input ports, so each tag sits just right
            ' of the port it republishes.
            deviceTypeOut.TagName = "DeviceType"
            deviceTypeOut.Bounds = New Rectangle(192, 528, 96, 12)
            channelNumberOut.TagName = "ChannelNumber"
            channelNumberOut.Bounds = New Rectangle(192, 576, 96, 12)
            zoneOut.TagName = "Zone"
            zoneOut.Bounds = New Rectangle(192, 552, 96, 12)

            'Inputs validation
            channelTypeValidationIn.TagName = "ChannelType"
            ' The validation IncomingTags read the tags published from the exported inputs, and
            ' each feeds the Input of one Between. ChannelType is tested against 1 and
            ' MaxChannelType, and DeviceType against 1 and MaxDeviceType.
            channelTypeValidationIn.Bounds = New Rectangle(36, 1236, 96, 12)
            deviceTypeValidationIn.TagName = "DeviceType"
            deviceTypeValidationIn.Bounds = New Rectangle(432, 1236, 96, 12)
            channelNumberValidationIn.TagName = "ChannelNumber"
            channelNumberValidationIn.Bounds = New Rectangle(408, 1320, 120, 12)
            maxChannelPerZoneValidationIn.TagName = "MaxChannelPerZone"
            maxChannelPerZoneValidationIn.Bounds = New Rectangle(408, 1344, 120, 12)
            ' This value bounds DeviceType. It must agree with the multiplexer inputs used for
            ' zone limits (Input0 and Input1). It must also agree with the zone offset split,
            ' which sends every DeviceType other than 1 to the first bridge calculation.
            maxDeviceTypeConst.SingleValue = 2
            maxDeviceTypeConst.Bounds = New Rectangle(576, 900, 96, 12)
            zoneValidationIn.TagName = "Zone"
            zoneValidationIn.Bounds = New Rectangle(36, 1320, 96, 12)

            'Effective zone limit
            deviceTypeSelectIn.TagName = "DeviceType"
            ' DeviceType has three readers on this page: this one for choosing the zone limit, the
            ' DeviceType check, and the calculator input. All three read the same tag, so they
            ' always see the same value.
            deviceTypeSelectIn.Bounds = New Rectangle(36, 1056, 96, 12)
            ' deviceTypeZeroBase feeds only the multiplexer Select. The nested calculation never
            ' uses this 0-based value; the zone offset page compares the raw DeviceType with 1 on
            ' its own.
            deviceTypeZeroBase.Bounds = New Rectangle(204, 1032, 96, 60)
            ' Subtracting 1 maps DeviceType 1 and 2 to multiplexer inputs 0 and 1.
            deviceTypeOneConst.SingleValue = 1
            deviceTypeOneConst.Bounds = New Rectangle(36, 1068, 96, 12)
            ' The two zone limits are read back as tags for Input0 and Input1 of the multiplexer.
            ' The constants at the top of the page are therefore the only place in the wiring
            ' where 3 and 8 are set.
            maxZonePerLocalDeviceIn.TagName = "MaxZonePerLocalDevice"
            maxZonePerLocalDeviceIn.Bounds = New Rectangle(348, 1032, 144, 12)
            maxZonePerFirstDeviceIn.TagName = "MaxZonePerFirstDevice"
            maxZonePerFirstDeviceIn.Bounds = New Rectangle(348, 1044, 144, 12)
            ' EffectiveMaxZone joins the multiplexer Output to zoneBetween's HighLimit through a
            ' tag pair rather than a direct link. It has one writer, the multiplexer, and one
            ' reader, effectiveMaxZoneIn.
            effectiveMaxZoneOut.TagName = "EffectiveMaxZone"
            effectiveMaxZoneOut.Bounds = New Rectangle(696, 1032, 144, 12)
            invalidDeviceTypeZoneConst.Bounds = New Rectangle(396, 1056, 96, 12)
            effectiveMaxZoneIn.TagName = "EffectiveMaxZone"
            effectiveMaxZoneIn.Bounds = New Rectangle(36, 1344, 96, 12)

            'Output
            resultSwitch.Bounds = New Rectangle(204, 1800, 96, 72)
            ' allInputsValidAnd combines the four Between outputs. Its Output is linked only to
            ' the AllInputsValid tag, so the switch and the calculator both see the combined
            ' result and never any single check.
            allInputsValidAnd.Bounds = New Rectangle(840, 1416, 96, 84)
            ' AllInputsValid has two readers: the Select of resultSwitch and the Enabled input of
            ' the calculator. Because both read the same tag, the switch passes ComputedNumber
            ' only in the cases where the calculator is enabled.
            allInputsValidOut.TagName = "AllInputsValid"
            allInputsValidOut.Bounds = New Rectangle(996, 1440, 96, 12)
            ' This null constant carries Single.NaN as its value. It feeds the switch's Off input,
            ' so any invalid input yields null instead of a number.
            nullConst.SingleValue = Single.NaN
            nullConst.Bounds = New Rectangle(24, 1836, 108, 12)
            allInputsValidSwitchIn.TagName = "AllInputsValid"
            allInputsValidSwitchIn.Bounds = New Rectangle(24, 1848, 108, 12)

            'Texts
            titleText.CornerStyle = CornerStyle.Square
            ' None of the TextShapes configured from here on is linked to any port. They only
            ' document the diagram on the page, so their text, colours and fonts can be edited
            ' without changing any computed value.
            titleText.Text = "nLight Channel Resource Number Calculator"
            titleText.BorderWidth = 2
            titleText.BorderVisible = True
            titleText.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            titleText.GradientColor = System.Drawing.Color.FromArgb(-9868951)
            titleText.BackColor = System.Drawing.Color.FromArgb(-1)
            ' The FontStyle string "1" parses to Bold and "0" to Regular. The parse runs each time
            ' CreateBlocks runs.
            titleText.Font = New Font("Verdana", 20.25F, CType([Enum].Parse(GetType(FontStyle), "1"), FontStyle))
            titleText.Bounds = New Rectangle(12, 12, 1080, 36)

            inputsHeader.CornerStyle = CornerStyle.Square
            inputsHeader.Text = "inputs"
            inputsHeader.BorderVisible = True
            inputsHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            inputsHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            inputsHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            ' The three section headers at y 456, 780 and 1752 split the main page into inputs,
            ' logic and outputs. The shapes of each section are placed between these heights.
            inputsHeader.Bounds = New Rectangle(12, 456, 1080, 25)

            logicHeader.CornerStyle = CornerStyle.Square
            logicHeader.Text = "logic"
            logicHeader.BorderVisible = True
            logicHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            logicHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            logicHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            logicHeader.Bounds = New Rectangle(12, 780, 1080, 25)

            outputsHeader.CornerStyle = CornerStyle.Square
            outputsHeader.Text = "outputs"
            outputsHeader.BorderVisible = True
            outputsHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            outputsHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            outputsHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            outputsHeader.Bounds = New Rectangle(12, 1752, 1080, 25)

            limitsLabel.CornerStyle = CornerStyle.Square
            limitsLabel.Text = "Limits"
            limitsLabel.Alignment = HorizontalAlignment.Center
            limitsLabel.BorderVisible = True
            limitsLabel.BackColor = System.Drawing.Color.FromArgb(-1)
            limitsLabel.Font = New Font("Calibri", 12.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            limitsLabel.Bounds = New Rectangle(12, 828, 276, 22)

            ' This text repeats the limits (3 channel types, 2 device types, 3 and 8 zones, 16
            ' channels). It is a plain string, not tied to the constants, and must be edited by
            ' hand when they change.
            inputsDescription.Text = "ChannelType: The type of channel." + Environment.NewLine +
                                     "                          1 = Switch" + Environment.NewLine +
                                     "                          2 = Occupancy" + Environment.NewLine +
                                     "                          3 = Photocell" + Environment.NewLine +
                                     Environment.NewLine +
                                     "DeviceType: The type of device the channel is associated to." + Environment.NewLine +
                                     "                       1 = Local interface" + Environment.NewLine +
                                     "                       2 = First Bridge" + Environment.NewLine +
                                     Environment.NewLine +
                                     "Zone: The zone / device port number the channel is associated to." + Environment.NewLine +
                                     "           Supported values by device types:" + Environment.NewLine +
                                     "                Local interface: 1 - 3" + Environment.NewLine +
                                     "                First Bridge: 1 - 8" + Environment.NewLine +
                                     Environment.NewLine +
                                     "Channel Number: The number of the channel." + Environment.NewLine +
                                     "                                  Supprted values: 1 - 16" + Environment.NewLine
            inputsDescription.Font = New Font("Arial", 9.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            inputsDescription.Bounds = New Rectangle(384, 504, 696, 255)

            inputsValidationLabel.CornerStyle = CornerStyle.Square
            inputsValidationLabel.Text = "Inputs Validation"
            inputsValidationLabel.Alignment = HorizontalAlignment.Center
            inputsValidationLabel.BorderVisible = True
            inputsValidationLabel.BackColor = System.Drawing.Color.FromArgb(-1)
            inputsValidationLabel.Font = New Font("Calibri", 12.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            inputsValidationLabel.Bounds = New Rectangle(12, 1164, 276, 22)

            ' The 539 in this text follows from the constants: (3 + 8) × (1 + 3 × 16) = 539. Any
            ' change to the zone, channel type or channel limits changes this bound as well as the
            ' text.
            descriptionText.Text = "Computes a nLight channel resource number from the specified channel info." + Environment.NewLine +
                                   Environment.NewLine +
                                   "Only resource numbers applicable to the reserved nLight BACnet object range can be computed." + Environment.NewLine +
                                   Environment.NewLine +
                                   "The reserved range goes from 1 to 539 (inclusively) and is only applicable to channels associated with the local interface or the first bridge." + Environment.NewLine +
                                   Environment.NewLine +
                                   "The returned value is either the computed number or null if the specified inputs are invalid." + Environment.NewLine +
                                   Environment.NewLine +
                                   "The calculation is based on the following premises:" + Environment.NewLine +
                                   Environment.NewLine +
                                   "1) The reserved range is composed of 2 device types:" + Environment.NewLine +
                                   "     -  The local interface" + Environment.NewLine +
                                   "     -  The first bridge" + Environment.NewLine +
                                   Environment.NewLine +
                                   "2) Each device type range is composed of zones:" + Environment.NewLine +
                                   "     -  The local interface has 3 zones" + Environment.NewLine +
                                   "     -  The first bridge has 8 zones" + Environment.NewLine +
                                   Environment.NewLine +
                                   "3) Each zone range is composed of 3 channel types:" + Environment.NewLine +
                                   "     -  Switch" + Environment.NewLine +
                                   "     -  Occupancy" + Environment.NewLine +
                                   "     -  Photocell" + Environment.NewLine +
                                   Environment.NewLine +
                                   "4) Each channel type range is composed of 16 channels."
            descriptionText.Font = New Font("Arial", 9.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            descriptionText.Bounds = New Rectangle(24, 72, 1044, 360)

            calculationLabel.CornerStyle = CornerStyle.Square
            calculationLabel.Text = "Calculation"
            calculationLabel.Alignment = HorizontalAlignment.Center
            calculationLabel.BorderVisible = True
            calculationLabel.BackColor = System.Drawing.Color.FromArgb(-1)
            calculationLabel.Font = New Font("Calibri", 12.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            calculationLabel.Bounds = New Rectangle(12, 1524, 276, 22)

            ' Notes like this one sit under the shapes they describe and are not linked to
            ' anything. The wiring this note explains is the Subtract and multiplexer just above
            ' it.
            deviceTypeZeroBaseNote.Text = "Convert the Device type to 0 base so" + Environment.NewLine + "it can be used by the Multiplexer."
            deviceTypeZeroBaseNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            deviceTypeZeroBaseNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            deviceTypeZeroBaseNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            deviceTypeZeroBaseNote.Bounds = New Rectangle(48, 1104, 240, 28)

            zoneLimitNote.Text = "Get the zone limit applicable to the device " + Environment.NewLine + "type or 0 if the device type is invalid."
            zoneLimitNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            zoneLimitNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            zoneLimitNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            zoneLimitNote.Bounds = New Rectangle(348, 1104, 288, 28)

            ' ComputedNumber carries the calculator result from the nested block's Number output
            ' to the On input of resultSwitch. Its reader, computedNumberIn, sits in the outputs
            ' section beside the switch.
            computedNumberOut.TagName = "ComputedNumber"
            computedNumberOut.Bounds = New Rectangle(576, 1596, 120, 12)
            computedNumberIn.TagName = "ComputedNumber"
            computedNumberIn.Bounds = New Rectangle(24, 1824, 108, 12)

            switchNote.Text = "If all inputs are valid, return the " + Environment.NewLine + "computed number. Otherwize, return null."
            switchNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            switchNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            switchNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            switchNote.Bounds = New Rectangle(24, 1884, 276, 28)

            ' MaxChannelType and MaxDeviceType are published from the right-hand limits column.
            ' MaxChannelType has two readers: the ChannelType check and the calculator input.
            ' MaxDeviceType has one: the DeviceType check.
            maxChannelTypeOut.TagName = "MaxChannelType"
            maxChannelTypeOut.Bounds = New Rectangle(744, 876, 96, 12)
            maxChannelTypeValidationIn.TagName = "MaxChannelType"
            maxChannelTypeValidationIn.Bounds = New Rectangle(36, 1260, 96, 12)
            maxDeviceTypeOut.TagName = "MaxDeviceType"
            maxDeviceTypeOut.Bounds = New Rectangle(744, 900, 96, 12)
            maxDeviceTypeValidationIn.TagName = "MaxDeviceType"
            maxDeviceTypeValidationIn.Bounds = New Rectangle(432, 1260, 96, 12)

            'Calculation
            resourceNumberCalculator.Bounds = New Rectangle(252, 1572, 252, 132)
            ' This Name is the title given to the nested block. No CreateLink call in this method
            ' looks a block up by it, because the links use the local variables. The other nested
            ' pages are named the same way.
            resourceNumberCalculator.Name = "Resource Number Calculator"
            ' These IncomingTags feed the calculator's exported inputs. They step by 12 in y in
            ' the same order as the calculator's input list, with AllInputsValid placed last, for
            ' the Enabled port.
            allInputsValidCalcIn.TagName = "AllInputsValid"
            allInputsValidCalcIn.Bounds = New Rectangle(36, 1680, 144, 12)
            channelTypeCalcIn.TagName = "ChannelType"
            channelTypeCalcIn.Bounds = New Rectangle(36, 1596, 144, 12)
            deviceTypeCalcIn.TagName = "DeviceType"
            deviceTypeCalcIn.Bounds = New Rectangle(36, 1608, 144, 12)
            zoneCalcIn.TagName = "Zone"
            zoneCalcIn.Bounds = New Rectangle(36, 1620, 144, 12)
            channelNumberCalcIn.TagName = "ChannelNumber"
            channelNumberCalcIn.Bounds = New Rectangle(36, 1632, 144, 12)
            maxChannelTypeCalcIn.TagName = "MaxChannelType"
            maxChannelTypeCalcIn.Bounds = New Rectangle(36, 1644, 144, 12)
            maxChannelPerZoneCalcIn.TagName = "MaxChannelPerZone"
            maxChannelPerZoneCalcIn.Bounds = New Rectangle(36, 1656, 144, 12)
            maxZonePerLocalDeviceCalcIn.TagName = "MaxZonePerLocalDevice"
            ' MaxZonePerLocalDevice is the last data input of the calculator. Together with
            ' MaxChannelType and MaxChannelPerZone it fixes every offset the nested pages compute.
            ' Changing any of the three moves numbers even for inputs that did not change.
            maxZonePerLocalDeviceCalcIn.Bounds = New Rectangle(36, 1668, 144, 12)

            calculatorNote.Text = "Only compute the resource number if all inputs are valid."
            calculatorNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            calculatorNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            calculatorNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            calculatorNote.Bounds = New Rectangle(36, 1716, 468, 14)

            effectiveLimitsLabel.CornerStyle = CornerStyle.Square
            effectiveLimitsLabel.Text = "Effective Limits"
            effectiveLimitsLabel.Alignment = HorizontalAlignment.Center
            effectiveLimitsLabel.BorderVisible = True
            effectiveLimitsLabel.BackColor = System.Drawing.Color.FromArgb(-1)
            effectiveLimitsLabel.Font = New Font("Calibri", 12.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            effectiveLimitsLabel.Bounds = New Rectangle(12, 960, 276, 22)

            'Add the shapes
            Me.Shapes.Add(maxZonePerLocalDeviceConst)
            ' Shapes are added to the main page in declaration order. Every shape that a link
            ' below refers to has been added before the first link is created.
            Me.Shapes.Add(maxZonePerFirstDeviceConst)
            Me.Shapes.Add(zoneLimitMultiplexer)
            Me.Shapes.Add(zoneBetween)
            Me.Shapes.Add(zoneMinConst)
            Me.Shapes.Add(channelNumberBetween)
            Me.Shapes.Add(channelNumberMinConst)
            Me.Shapes.Add(deviceTypeBetween)
            Me.Shapes.Add(deviceTypeMinConst)
            Me.Shapes.Add(maxChannelPerZoneConst)
            Me.Shapes.Add(maxZonePerLocalDeviceOut)
            Me.Shapes.Add(maxZonePerFirstDeviceOut)
            Me.Shapes.Add(maxChannelPerZoneOut)
            Me.Shapes.Add(channelTypeBetween)
            Me.Shapes.Add(channelTypeMinConst)
            Me.Shapes.Add(maxChannelTypeConst)
            Me.Shapes.Add(channelTypeOut)
            Me.Shapes.Add(deviceTypeOut)
            Me.Shapes.Add(channelNumberOut)
            Me.Shapes.Add(zoneOut)
            Me.Shapes.Add(channelTypeValidationIn)
            Me.Shapes.Add(deviceTypeValidationIn)
            Me.Shapes.Add(channelNumberValidationIn)
            Me.Shapes.Add(maxChannelPerZoneValidationIn)
            Me.Shapes.Add(maxDeviceTypeConst)
            Me.Shapes.Add(zoneValidationIn)
            Me.Shapes.Add(deviceTypeSelectIn)
            Me.Shapes.Add(deviceTypeZeroBase)
            Me.Shapes.Add(deviceTypeOneConst)
            Me.Shapes.Add(maxZonePerLocalDeviceIn)
            Me.Shapes.Add(maxZonePerFirstDeviceIn)
            Me.Shapes.Add(effectiveMaxZoneOut)
            Me.Shapes.Add(invalidDeviceTypeZoneConst)
            Me.Shapes.Add(effectiveMaxZoneIn)
            Me.Shapes.Add(resultSwitch)
            Me.Shapes.Add(allInputsValidAnd)
            Me.Shapes.Add(allInputsValidOut)
            Me.Shapes.Add(nullConst)
            Me.Shapes.Add(allInputsValidSwitchIn)
            Me.Shapes.Add(titleText)
            Me.Shapes.Add(inputsHeader)
            Me.Shapes.Add(logicHeader)
            Me.Shapes.Add(outputsHeader)
            Me.Shapes.Add(limitsLabel)
            Me.Shapes.Add(inputsDescription)
            Me.Shapes.Add(inputsValidationLabel)
            Me.Shapes.Add(descriptionText)
            Me.Shapes.Add(calculationLabel)
            Me.Shapes.Add(deviceTypeZeroBaseNote)
            Me.Shapes.Add(zoneLimitNote)
            Me.Shapes.Add(computedNumberOut)
            Me.Shapes.Add(computedNumberIn)
            Me.Shapes.Add(switchNote)
            Me.Shapes.Add(maxChannelTypeOut)
            Me.Shapes.Add(maxChannelTypeValidationIn)
            Me.Shapes.Add(maxDeviceTypeOut)
            Me.Shapes.Add(maxDeviceTypeValidationIn)
            ' Adding resourceNumberCalculator puts the whole nested calculation on the main page
            ' as one shape. Its inner shapes go into resourceNumberCalculator.Shapes later in this
            ' method and stay on that inner page.
            Me.Shapes.Add(resourceNumberCalculator)
            Me.Shapes.Add(allInputsValidCalcIn)
            Me.Shapes.Add(channelTypeCalcIn)
            Me.Shapes.Add(deviceTypeCalcIn)
            Me.Shapes.Add(zoneCalcIn)
            Me.Shapes.Add(channelNumberCalcIn)
            Me.Shapes.Add(maxChannelTypeCalcIn)
            Me.Shapes.Add(maxChannelPerZoneCalcIn)
            Me.Shapes.Add(maxZonePerLocalDeviceCalcIn)
            Me.Shapes.Add(calculatorNote)
            Me.Shapes.Add(effectiveLimitsLabel)

            'Create the links
            Block.CreateLink(maxZonePerLocalDeviceConst.OutputPorts("Output"), maxZonePerLocalDeviceOut.InputPorts("Input"))
            ' Block.CreateLink joins one output port to one input port, each found by name on its
            ' shape. The names used below, such as Output, Input, LowLimit, HighLimit, Select, On,
            ' Off and Input0, are the ports of each shape type.
            Block.CreateLink(maxZonePerFirstDeviceConst.OutputPorts("Output"), maxZonePerFirstDeviceOut.InputPorts("Input"))
            ' The multiplexer Output leaves only through EffectiveMaxZone and never reaches the
            ' calculator. The chosen zone limit therefore decides which zones pass, but it never
            ' shifts a computed number.
            Block.CreateLink(zoneLimitMultiplexer.OutputPorts("Output"), effectiveMaxZoneOut.InputPorts("Input"))
            ' Each Between output goes to its own input of the AND. DeviceType is on Input1,
            ' ChannelNumber on Input2, ChannelType on Input3 and Zone on Input4.
            Block.CreateLink(zoneBetween.OutputPorts("Output"), allInputsValidAnd.InputPorts("Input4"))
            Block.CreateLink(zoneMinConst.OutputPorts("Output"), zoneBetween.InputPorts("LowLimit"))
            Block.CreateLink(channelNumberBetween.OutputPorts("Output"), allInputsValidAnd.InputPorts("Input2"))
            Block.CreateLink(channelNumberMinConst.OutputPorts("Output"), channelNumberBetween.InputPorts("LowLimit"))
            ' The four range checks feed one AND, and any single failure makes AllInputsValid
            ' false. The order of the inputs on the AND has no effect.
            Block.CreateLink(deviceTypeBetween.OutputPorts("Output"), allInputsValidAnd.InputPorts("Input1"))
            Block.CreateLink(deviceTypeMinConst.OutputPorts("Output"), deviceTypeBetween.InputPorts("LowLimit"))
            ' MaxChannelPerZone sets both the ChannelNumber bound and the width of each
            ' channel-type block. Setting the constant to 8 would make each zone 1 + 3 × 8 = 25
            ' numbers wide. Local zone 2 would start at 1 × 24 + 2 = 26, and the top of the range
            ' would become 11 × 25 = 275.
            Block.CreateLink(maxChannelPerZoneConst.OutputPorts("Output"), maxChannelPerZoneOut.InputPorts("Input"))
            Block.CreateLink(channelTypeBetween.OutputPorts("Output"), allInputsValidAnd.InputPorts("Input3"))
            Block.CreateLink(channelTypeMinConst.OutputPorts("Output"), channelTypeBetween.InputPorts("LowLimit"))
            ' MaxChannelType reaches the ChannelType check and both zone offset formulas. Raising
            ' it to 4 widens every zone to 1 + 4 × 16 = 65 numbers, so local zone 2 would start at
            ' 64 + 2 = 66 instead of 50.
            Block.CreateLink(maxChannelTypeConst.OutputPorts("Output"), maxChannelTypeOut.InputPorts("Input"))
            ' Between passes values equal to its bounds. ChannelType 3 and ChannelNumber 16 are
            ' therefore accepted, matching the supported ranges listed in the page text.
            Block.CreateLink(channelTypeValidationIn.OutputPorts("Output"), channelTypeBetween.InputPorts("Input"))
            Block.CreateLink(deviceTypeValidationIn.OutputPorts("Output"), deviceTypeBetween.InputPorts("Input"))
            Block.CreateLink(channelNumberValidationIn.OutputPorts("Output"), channelNumberBetween.InputPorts("Input"))
            ' The tag that bounds ChannelNumber is the same one the calculator uses as the
            ' per-type stride and as a factor of the zone span. Changing its constant changes both
            ' what is accepted and every computed number.
            Block.CreateLink(maxChannelPerZoneValidationIn.OutputPorts("Output"), channelNumberBetween.InputPorts("HighLimit"))
            ' MaxDeviceType is read only by the DeviceType check. Nothing in the calculation uses
            ' it.
            Block.CreateLink(maxDeviceTypeConst.OutputPorts("Output"), maxDeviceTypeOut.InputPorts("Input"))
            Block.CreateLink(zoneValidationIn.OutputPorts("Output"), zoneBetween.InputPorts("Input"))
            ' Subtract computes Input1 - Input2, so DeviceType must go to Input1 and the constant
            ' to Input2. Swapping the two links would give 1 - DeviceType, which is -1 for
            ' DeviceType 2 instead of 1.
            Block.CreateLink(deviceTypeSelectIn.OutputPorts("Output"), deviceTypeZeroBase.InputPorts("Input1"))
            ' The multiplexer select is 0-based. DeviceType 1 selects Input0
            ' (MaxZonePerLocalDevice, 3) and DeviceType 2 selects Input1 (MaxZonePerFirstDevice,
            ' 8). Another device type would need its own multiplexer input in this order as well
            ' as a higher MaxDeviceType.
            Block.CreateLink(deviceTypeZeroBase.OutputPorts("Output"), zoneLimitMultiplexer.InputPorts("Select"))
            Block.CreateLink(deviceTypeOneConst.OutputPorts("Output"), deviceTypeZeroBase.InputPorts("Input2"))
            Block.CreateLink(maxZonePerLocalDeviceIn.OutputPorts("Output"), zoneLimitMultiplexer.InputPorts("Input0"))
            Block.CreateLink(maxZonePerFirstDeviceIn.OutputPorts("Output"), zoneLimitMultiplexer.InputPorts("Input1"))
            ' Input2 is selected only when DeviceType - 1 is 2, that is DeviceType 3. Any such
            ' DeviceType already fails deviceTypeBetween, so AllInputsValid is false and the
            ' output is null whatever zone limit this input supplies.
            Block.CreateLink(invalidDeviceTypeZoneConst.OutputPorts("Output"), zoneLimitMultiplexer.InputPorts("Input2"))
            ' The upper bound for Zone depends on DeviceType. With DeviceType 1, Zone 4 fails
            ' against the limit of 3 and the output is null. With DeviceType 2, zones 1 to 8 pass.
            Block.CreateLink(effectiveMaxZoneIn.OutputPorts("Output"), zoneBetween.InputPorts("HighLimit"))
            ' The block's Number output is fed only by this link. MyBase.OutputPorts returns the
            ' port created by CreateExportedOutput at the top of the method.
            Block.CreateLink(resultSwitch.OutputPorts("Output"), MyBase.OutputPorts("Number"))
            Block.CreateLink(allInputsValidAnd.OutputPorts("Output"), allInputsValidOut.InputPorts("Input"))
            ' When AllInputsValid is false the switch selects Off, so Number is null whatever the
            ' disabled calculator leaves on its port. The output is decided here, not by the
            ' calculator's Enabled input alone.
            Block.CreateLink(nullConst.OutputPorts("Output"), resultSwitch.InputPorts("Off"))
            Block.CreateLink(allInputsValidSwitchIn.OutputPorts("Output"), resultSwitch.InputPorts("Select"))
            ' For DeviceType 1, Zone 1, ChannelType 1 and ChannelNumber 1, ComputedNumber is 1 + 1
            ' = 2. That is the first channel number after local zone 1's reserved number 1, and On
            ' passes it to Number.
            Block.CreateLink(computedNumberIn.OutputPorts("Output"), resultSwitch.InputPorts("On"))
            ' The ChannelType and DeviceType high limits are read from the published tags.
            ' Changing a constant at the top of the page therefore changes the check without
            ' touching these links.
            Block.CreateLink(maxChannelTypeValidationIn.OutputPorts("Output"), channelTypeBetween.InputPorts("HighLimit"))
            Block.CreateLink(maxDeviceTypeValidationIn.OutputPorts("Output"), deviceTypeBetween.InputPorts("HighLimit"))
            ' ComputedNumber reaches the block output only through the switch's On input.
            Block.CreateLink(resourceNumberCalculator.OutputPorts("Number"), computedNumberOut.InputPorts("Input"))
            ' The calculator is enabled only when all four checks pass. Out-of-range values would
            ' otherwise give meaningless offsets. For example, a local Zone 0 gives (0 - 1) × 48 +
            ' 0 = -48.
            Block.CreateLink(allInputsValidCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("Enabled"))
            ' Each calculator input is linked by the name created on resourceNumberCalculator at
            ' the top of this method. From outside, the inputs of a nested block are reached
            ' through InputPorts just like any other shape's.
            Block.CreateLink(channelTypeCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("ChannelType"))
            Block.CreateLink(deviceTypeCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("DeviceType"))
            Block.CreateLink(zoneCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("Zone"))
            Block.CreateLink(channelNumberCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("ChannelNumber"))
            Block.CreateLink(maxChannelTypeCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("MaxChannelType"))
            Block.CreateLink(maxChannelPerZoneCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("MaxChannelPerZone"))
            ' MaxZonePerFirstDevice is not passed to the calculator. First bridge zones come last
            ' in the range, so their count only bounds Zone during validation and never shifts a
            ' computed number.
            Block.CreateLink(maxZonePerLocalDeviceCalcIn.OutputPorts("Output"), resourceNumberCalculator.InputPorts("MaxZonePerLocalDevice"))

            'Link the exported inputs to the input tags
            Block.CreateLink(MyBase.InputPorts("ChannelType"), channelTypeOut.InputPorts("Input"))
            ' These four links connect the outside world to the page. Every IncomingTag on the
            ' main page that reads ChannelType, DeviceType, Zone or ChannelNumber depends on them.
            Block.CreateLink(MyBase.InputPorts("DeviceType"), deviceTypeOut.InputPorts("Input"))
            Block.CreateLink(MyBase.InputPorts("Zone"), zoneOut.InputPorts("Input"))
            Block.CreateLink(MyBase.InputPorts("ChannelNumber"), channelNumberOut.InputPorts("Input"))

            '-------------------------------------------------------------------------------
            ' Resource Number Calculator
            '-------------------------------------------------------------------------------
            Dim zoneOffsetCalculator As New SimpleCompositeBlock()
            Dim zoneOffsetDeviceTypeIn As New IncomingTag()
            Dim zoneOffsetZoneIn As New IncomingTag()
            Dim zoneOffsetMaxChannelTypeIn As New IncomingTag()
            Dim zoneOffsetMaxChannelPerZoneIn As New IncomingTag()
            Dim zoneOffsetMaxZonePerLocalDeviceIn As New IncomingTag()
            ' The two offsets are only added, so each sub-calculation can be edited on its own
            ' page. This holds only while the channel offset stays within 1 to MaxChannelType ×
            ' MaxChannelPerZone. A larger channel offset would reach the next zone's reserved
            ' number.
            Dim offsetAdd As New Add()
            ' The zone and channel offset pages are SimpleCompositeBlocks and get no Enabled link
            ' in this method. Only the outer calculator and the two zone calculators nested
            ' further in are SimpleConditionalBlocks.
            Dim channelOffsetCalculator As New SimpleCompositeBlock()
            Dim channelOffsetChannelTypeIn As New IncomingTag()
            Dim channelOffsetChannelNumberIn As New IncomingTag()
            Dim channelOffsetMaxChannelPerZoneIn As New IncomingTag()
            ' The title, description and headers on this page repeat the style of the main page's
            ' text shapes. None of them is linked.
            Dim calculatorTitle As New TextShape()
            Dim calculatorDescription As New TextShape()
            Dim calculatorInputsHeader As New TextShape()
            ' These OutgoingTags republish the seven exported inputs of the calculator page. The
            ' five zone offset IncomingTags and the three channel offset IncomingTags read them,
            ' and MaxChannelPerZone is read by both groups.
            Dim calculatorChannelTypeOut As New OutgoingTag()
            Dim calculatorDeviceTypeOut As New OutgoingTag()
            Dim calculatorZoneOut As New OutgoingTag()
            Dim calculatorChannelNumberOut As New OutgoingTag()
            Dim calculatorMaxChannelTypeOut As New OutgoingTag()
            Dim calculatorMaxChannelPerZoneOut As New OutgoingTag()
            Dim calculatorMaxZonePerLocalDeviceOut As New OutgoingTag()
            Dim calculatorOutputHeader As New TextShape()

            ' The zone offset needs DeviceType to choose local or first bridge, and
            ' MaxZonePerLocalDevice for the first bridge shift. ChannelType and ChannelNumber are
            ' used only by the channel offset.
            zoneOffsetCalculator.CreateExportedInput("DeviceType", PortType.Digital, New Point(24, 528))
            zoneOffsetCalculator.CreateExportedInput("Zone", PortType.Digital, New Point(24, 552))
            zoneOffsetCalculator.CreateExportedInput("MaxChannelType", PortType.Digital, New Point(24, 576))
            zoneOffsetCalculator.CreateExportedInput("MaxChannelPerZone", PortType.Digital, New Point(24, 600))
            zoneOffsetCalculator.CreateExportedInput("MaxZonePerLocalDevice", PortType.Digital, New Point(24, 624))
            ' The zone offset page's single output is the zone's reserved number. The channel
            ' offset added on top of it lands inside that zone's span for every accepted input.
            zoneOffsetCalculator.CreateExportedOutput("Offset", PortType.Digital, New Point(984, 1248))
            ' The channel offset depends only on ChannelType, ChannelNumber and MaxChannelPerZone.
            ' It is the same for every zone and device type, which is why the zone offset can
            ' simply be added to it.
            channelOffsetCalculator.CreateExportedInput("ChannelType", PortType.Digital, New Point(36, 324))
            channelOffsetCalculator.CreateExportedInput("ChannelNumber", PortType.Digital, New Point(36, 348))
            channelOffsetCalculator.CreateExportedInput("MaxChannelPerZone", PortType.Digital, New Point(36, 372))
            channelOffsetCalculator.CreateExportedOutput("Offset", PortType.Digital, New Point(900, 480))

            zoneOffsetCalculator.Bounds = New Rectangle(228, 384, 228, 96)
            ' Names given to the nested blocks, such as Zone Offset Calculator and Channel Offset
            ' Calculator, are display titles. The CreateLink calls refer to the local variables
            ' and never to these names.
            zoneOffsetCalculator.Name = "Zone Offset Calculator"
            zoneOffsetDeviceTypeIn.TagName = "DeviceType"
            zoneOffsetDeviceTypeIn.Bounds = New Rectangle(24, 408, 132, 12)
            zoneOffsetZoneIn.TagName = "Zone"
            zoneOffsetZoneIn.Bounds = New Rectangle(24, 420, 132, 12)
            zoneOffsetMaxChannelTypeIn.TagName = "MaxChannelType"
            zoneOffsetMaxChannelTypeIn.Bounds = New Rectangle(24, 432, 132, 12)
            zoneOffsetMaxChannelPerZoneIn.TagName = "MaxChannelPerZone"
            zoneOffsetMaxChannelPerZoneIn.Bounds = New Rectangle(24, 444, 132, 12)
            zoneOffsetMaxZonePerLocalDeviceIn.TagName = "MaxZonePerLocalDevice"
            zoneOffsetMaxZonePerLocalDeviceIn.Bounds = New Rectangle(24, 456, 132, 12)
            ' offsetAdd takes the zone offset on Input1 and the channel offset on Input2. The sum
            ' does not depend on the order, so swapping the two links would not change Number.
            offsetAdd.Bounds = New Rectangle(564, 456, 96, 60)
            channelOffsetCalculator.Bounds = New Rectangle(228, 504, 228, 72)
            channelOffsetCalculator.Name = "Channel Offset Calculator"
            channelOffsetChannelTypeIn.TagName = "ChannelType"
            channelOffsetChannelTypeIn.Bounds = New Rectangle(24, 528, 132, 12)
            channelOffsetChannelNumberIn.TagName = "ChannelNumber"
            channelOffsetChannelNumberIn.Bounds = New Rectangle(24, 540, 132, 12)
            channelOffsetMaxChannelPerZoneIn.TagName = "MaxChannelPerZone"
            channelOffsetMaxChannelPerZoneIn.Bounds = New Rectangle(24, 552, 132, 12)

            calculatorTitle.CornerStyle = CornerStyle.Square
            calculatorTitle.Text = "Resource Number Calculator"
            calculatorTitle.BorderWidth = 2
            calculatorTitle.BorderVisible = True
            calculatorTitle.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            calculatorTitle.GradientColor = System.Drawing.Color.FromArgb(-9868951)
            calculatorTitle.BackColor = System.Drawing.Color.FromArgb(-1)
            calculatorTitle.Font = New Font("Verdana", 20.25F, CType([Enum].Parse(GetType(FontStyle), "1"), FontStyle))
            calculatorTitle.Bounds = New Rectangle(12, 12, 1080, 36)

            calculatorDescription.Text = "Computes a nLight channel resource number from the specified channel info."
            calculatorDescription.Font = New Font("Arial", 9.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            calculatorDescription.Bounds = New Rectangle(24, 72, 1044, 15)

            calculatorInputsHeader.CornerStyle = CornerStyle.Square
            calculatorInputsHeader.Text = "inputs"
            calculatorInputsHeader.BorderVisible = True
            calculatorInputsHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            calculatorInputsHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            calculatorInputsHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            calculatorInputsHeader.Bounds = New Rectangle(12, 108, 1080, 25)

            calculatorChannelTypeOut.TagName = "ChannelType"
            calculatorChannelTypeOut.Bounds = New Rectangle(216, 156, 132, 12)
            calculatorDeviceTypeOut.TagName = "DeviceType"
            calculatorDeviceTypeOut.Bounds = New Rectangle(216, 180, 132, 12)
            calculatorZoneOut.TagName = "Zone"
            calculatorZoneOut.Bounds = New Rectangle(216, 204, 132, 12)
            calculatorChannelNumberOut.TagName = "ChannelNumber"
            calculatorChannelNumberOut.Bounds = New Rectangle(216, 228, 132, 12)
            calculatorMaxChannelTypeOut.TagName = "MaxChannelType"
            calculatorMaxChannelTypeOut.Bounds = New Rectangle(216, 252, 132, 12)
            calculatorMaxChannelPerZoneOut.TagName = "MaxChannelPerZone"
            calculatorMaxChannelPerZoneOut.Bounds = New Rectangle(216, 276, 132, 12)
            calculatorMaxZonePerLocalDeviceOut.TagName = "MaxZonePerLocalDevice"
            calculatorMaxZonePerLocalDeviceOut.Bounds = New Rectangle(216, 300, 132, 12)

            calculatorOutputHeader.CornerStyle = CornerStyle.Square
            calculatorOutputHeader.Text = "output"
            calculatorOutputHeader.BorderVisible = True
            calculatorOutputHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            calculatorOutputHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            calculatorOutputHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            calculatorOutputHeader.Bounds = New Rectangle(12, 336, 1080, 25)

            ' Everything added to resourceNumberCalculator.Shapes lives on the calculator page.
            ' The main page sees none of these shapes, only the calculator's exported ports.
            resourceNumberCalculator.Shapes.Add(zoneOffsetCalculator)
            resourceNumberCalculator.Shapes.Add(zoneOffsetDeviceTypeIn)
            resourceNumberCalculator.Shapes.Add(zoneOffsetZoneIn)
            resourceNumberCalculator.Shapes.Add(zoneOffsetMaxChannelTypeIn)
            resourceNumberCalculator.Shapes.Add(zoneOffsetMaxChannelPerZoneIn)
            resourceNumberCalculator.Shapes.Add(zoneOffsetMaxZonePerLocalDeviceIn)
            resourceNumberCalculator.Shapes.Add(offsetAdd)
            resourceNumberCalculator.Shapes.Add(channelOffsetCalculator)
            resourceNumberCalculator.Shapes.Add(channelOffsetChannelTypeIn)
            resourceNumberCalculator.Shapes.Add(channelOffsetChannelNumberIn)
            resourceNumberCalculator.Shapes.Add(channelOffsetMaxChannelPerZoneIn)
            resourceNumberCalculator.Shapes.Add(calculatorTitle)
            resourceNumberCalculator.Shapes.Add(calculatorDescription)
            resourceNumberCalculator.Shapes.Add(calculatorInputsHeader)
            resourceNumberCalculator.Shapes.Add(calculatorChannelTypeOut)
            resourceNumberCalculator.Shapes.Add(calculatorDeviceTypeOut)
            resourceNumberCalculator.Shapes.Add(calculatorZoneOut)
            resourceNumberCalculator.Shapes.Add(calculatorChannelNumberOut)
            resourceNumberCalculator.Shapes.Add(calculatorMaxChannelTypeOut)
            resourceNumberCalculator.Shapes.Add(calculatorMaxChannelPerZoneOut)
            resourceNumberCalculator.Shapes.Add(calculatorMaxZonePerLocalDeviceOut)
            resourceNumberCalculator.Shapes.Add(calculatorOutputHeader)

            ' A traced case: DeviceType 1, Zone 3, ChannelType 2, ChannelNumber 10. The zone
            ' offset 2 × 48 + 3 = 99 arrives on Input1 and the channel offset 1 × 16 + 10 = 26
            ' arrives on Input2, so Number is 125.
            Block.CreateLink(zoneOffsetCalculator.OutputPorts("Offset"), offsetAdd.InputPorts("Input1"))
            ' DeviceType reaches the zone offset page only, where it is compared with 1. The
            ' channel offset page never receives it.
            Block.CreateLink(zoneOffsetDeviceTypeIn.OutputPorts("Output"), zoneOffsetCalculator.InputPorts("DeviceType"))
            Block.CreateLink(zoneOffsetZoneIn.OutputPorts("Output"), zoneOffsetCalculator.InputPorts("Zone"))
            Block.CreateLink(zoneOffsetMaxChannelTypeIn.OutputPorts("Output"), zoneOffsetCalculator.InputPorts("MaxChannelType"))
            Block.CreateLink(zoneOffsetMaxChannelPerZoneIn.OutputPorts("Output"), zoneOffsetCalculator.InputPorts("MaxChannelPerZone"))
            Block.CreateLink(zoneOffsetMaxZonePerLocalDeviceIn.OutputPorts("Output"), zoneOffsetCalculator.InputPorts("MaxZonePerLocalDevice"))
            ' Number = zone offset + channel offset. Example: DeviceType 2, Zone 3, ChannelType 2,
            ' ChannelNumber 5 gives 246 + (1 × 16 + 5) = 267, inside that zone's 246 to 294 range.
            ' Example: DeviceType 1, Zone 2, ChannelType 3, ChannelNumber 16 gives 50 + 48 = 98,
            ' the last number of local zone 2. The largest result is first bridge zone 8,
            ' Photocell channel 16: 491 + 48 = 539.
            Block.CreateLink(offsetAdd.OutputPorts("Output"), resourceNumberCalculator.OutputPorts("Number"))
            Block.CreateLink(channelOffsetCalculator.OutputPorts("Offset"), offsetAdd.InputPorts("Input2"))
            Block.CreateLink(channelOffsetChannelTypeIn.OutputPorts("Output"), channelOffsetCalculator.InputPorts("ChannelType"))
            Block.CreateLink(channelOffsetChannelNumberIn.OutputPorts("Output"), channelOffsetCalculator.InputPorts("ChannelNumber"))
            Block.CreateLink(channelOffsetMaxChannelPerZoneIn.OutputPorts("Output"), channelOffsetCalculator.InputPorts("MaxChannelPerZone"))
            ' Each exported input is republished on the inner page under the same TagName, so the
            ' IncomingTags feeding the nested blocks below can read it.
            Block.CreateLink(resourceNumberCalculator.InputPorts("ChannelType"), calculatorChannelTypeOut.InputPorts("Input"))
            Block.CreateLink(resourceNumberCalculator.InputPorts("DeviceType"), calculatorDeviceTypeOut.InputPorts("Input"))
            Block.CreateLink(resourceNumberCalculator.InputPorts("Zone"), calculatorZoneOut.InputPorts("Input"))
            Block.CreateLink(resourceNumberCalculator.InputPorts("ChannelNumber"), calculatorChannelNumberOut.InputPorts("Input"))
            Block.CreateLink(resourceNumberCalculator.InputPorts("MaxChannelType"), calculatorMaxChannelTypeOut.InputPorts("Input"))
            Block.CreateLink(resourceNumberCalculator.InputPorts("MaxChannelPerZone"), calculatorMaxChannelPerZoneOut.InputPorts("Input"))
            Block.CreateLink(resourceNumberCalculator.InputPorts("MaxZonePerLocalDevice"), calculatorMaxZonePerLocalDeviceOut.InputPorts("Input"))

            '-------------------------------------------------------------------------------
            ' Zone Offset Calculator
            '-------------------------------------------------------------------------------
            Dim zoneOffsetTitle As New TextShape()
            Dim zoneOffsetDescription As New TextShape()
            Dim zoneOffsetInputsHeader As New TextShape()
            Dim zoneOffsetDeviceTypeOut As New OutgoingTag()
            Dim zoneOffsetZoneOut As New OutgoingTag()
            Dim zoneOffsetMaxChannelTypeOut As New OutgoingTag()
            Dim zoneOffsetMaxChannelPerZoneOut As New OutgoingTag()
            Dim zoneOffsetMaxZonePerLocalDeviceOut As New OutgoingTag()
            Dim zoneOffsetLogicHeader As New TextShape()
            ' These three tags read the zone offset page's republished values and feed the three
            ' inputs of the local calculator: Zone, MaxChannelType and MaxChannelPerZone.
            Dim localZoneZoneIn As New IncomingTag()
            ' LocalZoneOffset and FirstZoneOffset are separate tags, so both calculator outputs
            ' reach offsetSwitch in the output section. Only the one picked by ComputeLocalZone
            ' becomes the page's Offset.
            Dim localZoneOffsetOut As New OutgoingTag()
            Dim localZoneMaxChannelTypeIn As New IncomingTag()
            Dim localZoneMaxChannelPerZoneIn As New IncomingTag()
            Dim localZoneNote As New TextShape()
            Dim firstZoneZoneIn As New IncomingTag()
            Dim firstZoneOffsetOut As New OutgoingTag()
            Dim firstZoneMaxChannelTypeIn As New IncomingTag()
            Dim firstZoneMaxChannelPerZoneIn As New IncomingTag()
            Dim firstZoneMaxZonePerLocalDeviceIn As New IncomingTag()
            Dim firstZoneNote As New TextShape()
            Dim zoneOffsetOutputHeader As New TextShape()
            Dim localZoneOffsetIn As New IncomingTag()
            Dim firstZoneOffsetIn As New IncomingTag()
            Dim selectionNote As New TextShape()
            Dim localZoneOffsetCalculator As New SimpleConditionalBlock()
            Dim selectionLabel As New TextShape()
            Dim firstZoneOffsetCalculator As New SimpleConditionalBlock()
            ' ComputeLocalZone is true only when DeviceType equals 1. That one tag drives both
            ' calculators' Enabled inputs and the offset switch.
            Dim isLocalDeviceEqual As New Equal()
            ' selectionDeviceTypeIn is the only reader of DeviceType on the zone offset page. No
            ' other shape there depends on the device type.
            Dim selectionDeviceTypeIn As New IncomingTag()
            Dim localDeviceTypeConst As New InternalConstantNumeric()
            ' This inverts ComputeLocalZone, so the first bridge calculator runs for every
            ' DeviceType other than 1.
            Dim notLocalZone As New [Not]()
            Dim computeLocalZoneOut As New OutgoingTag()
            Dim computeLocalZoneNotIn As New IncomingTag()
            Dim computeLocalZoneEnableIn As New IncomingTag()
            Dim zoneOffsetCalculationLabel As New TextShape()
            Dim calculationNote As New TextShape()
            ' offsetSwitch uses the same On, Off and Select ports as resultSwitch on the main
            ' page. True on Select passes On, and false passes Off.
            Dim offsetSwitch As New Switch()
            Dim computeLocalZoneSwitchIn As New IncomingTag()

            ' The local zone offset needs no zone count, because local zones start the reserved
            ' range.
            localZoneOffsetCalculator.CreateExportedInput("Zone", PortType.Digital, New Point(24, 336))
            localZoneOffsetCalculator.CreateExportedInput("MaxChannelType", PortType.Digital, New Point(24, 360))
            localZoneOffsetCalculator.CreateExportedInput("MaxChannelPerZone", PortType.Digital, New Point(24, 384))
            localZoneOffsetCalculator.CreateExportedOutput("Offset", PortType.Digital, New Point(996, 492))
            ' The first bridge calculator also takes MaxZonePerLocalDevice, so it can place its
            ' zones after every local zone.
            firstZoneOffsetCalculator.CreateExportedInput("Zone", PortType.Digital, New Point(24, 420))
            firstZoneOffsetCalculator.CreateExportedInput("MaxChannelType", PortType.Digital, New Point(24, 444))
            firstZoneOffsetCalculator.CreateExportedInput("MaxChannelPerZone", PortType.Digital, New Point(24, 468))
            firstZoneOffsetCalculator.CreateExportedInput("MaxZonePerLocalDevice", PortType.Digital, New Point(24, 492))
            ' Local zone 3 ends at 99 + 48 = 147 and first bridge zone 1 starts at 148. The two
            ' device types therefore share the reserved range with no gap and no overlap.
            firstZoneOffsetCalculator.CreateExportedOutput("Offset", PortType.Digital, New Point(1056, 600))

            zoneOffsetTitle.CornerStyle = CornerStyle.Square
            zoneOffsetTitle.Text = "Zone Offset Calculator"
            zoneOffsetTitle.BorderWidth = 2
            zoneOffsetTitle.BorderVisible = True
            zoneOffsetTitle.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            zoneOffsetTitle.GradientColor = System.Drawing.Color.FromArgb(-9868951)
            zoneOffsetTitle.BackColor = System.Drawing.Color.FromArgb(-1)
            zoneOffsetTitle.Font = New Font("Verdana", 20.25F, CType([Enum].Parse(GetType(FontStyle), "1"), FontStyle))
            zoneOffsetTitle.Bounds = New Rectangle(12, 12, 1080, 36)

            ' The zone table below is derived from the limits and from the offset formulas on the
            ' nested pages. It is plain text and goes stale if either changes.
            zoneOffsetDescription.Text = "Computes where the range of channels applicable to a given device's zone starts within the reserved nLight ressource number range." + Environment.NewLine +
                                         Environment.NewLine +
                                         "Rules:" + Environment.NewLine +
                                         Environment.NewLine +
                                         "All zones are limited with the same number of channel types." + Environment.NewLine +
                                         "All channel types are limited with the same number of channels. " + Environment.NewLine +
                                         "The first number of each zone is reserved to represent the zone itself.  All subsequent numbers represent the zone's channels." + Environment.NewLine +
                                         "All Local zone are listed before the first bridge zones." + Environment.NewLine +
                                         Environment.NewLine +
                                         "Ex: For a limit of 3 channel types per zone and 16 channels per channel type, and also a limit of 3 local zones, " + Environment.NewLine +
                                         "       the computed value will be as follow:" + Environment.NewLine +
                                         Environment.NewLine +
                                         "Local:" + Environment.NewLine +
                                         "Zone 1 = 1     (Range: 1 - 49)" + Environment.NewLine +
                                         "Zone 2 = 50   (Range: 50 - 98)" + Environment.NewLine +
                                         "Zone 3 = 99   (Range: 99 - 147)" + Environment.NewLine +
                                         Environment.NewLine +
                                         "First Bridge:" + Environment.NewLine +
                                         "Zone 1 = 148   (Range: 148 - 196)" + Environment.NewLine +
                                         "Zone 2 = 197   (Range: 197 - 245)" + Environment.NewLine +
                                         "Zone 3 = 246   (Range: 246 - 294)" + Environment.NewLine +
                                         "Zone 4 = 295   (Range: 295 - 343)" + Environment.NewLine +
                                         "Zone 5 = 344   (Range: 344 - 392)" + Environment.NewLine +
                                         "Zone 6 = 393   (Range: 393 - 441)" + Environment.NewLine +
                                         "Zone 7 = 442   (Range: 442 - 490)" + Environment.NewLine +
                                         "Zone 8 = 491   (Range: 491 - 539)"
            zoneOffsetDescription.Font = New Font("Arial", 9.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            zoneOffsetDescription.Bounds = New Rectangle(24, 72, 1056, 390)

            zoneOffsetInputsHeader.CornerStyle = CornerStyle.Square
            zoneOffsetInputsHeader.Text = "inputs"
            zoneOffsetInputsHeader.BorderVisible = True
            zoneOffsetInputsHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            zoneOffsetInputsHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            zoneOffsetInputsHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            zoneOffsetInputsHeader.Bounds = New Rectangle(12, 480, 1080, 25)

            zoneOffsetDeviceTypeOut.TagName = "DeviceType"
            zoneOffsetDeviceTypeOut.Bounds = New Rectangle(216, 528, 132, 12)
            zoneOffsetZoneOut.TagName = "Zone"
            zoneOffsetZoneOut.Bounds = New Rectangle(216, 552, 132, 12)
            zoneOffsetMaxChannelTypeOut.TagName = "MaxChannelType"
            zoneOffsetMaxChannelTypeOut.Bounds = New Rectangle(216, 576, 132, 12)
            zoneOffsetMaxChannelPerZoneOut.TagName = "MaxChannelPerZone"
            zoneOffsetMaxChannelPerZoneOut.Bounds = New Rectangle(216, 600, 132, 12)
            zoneOffsetMaxZonePerLocalDeviceOut.TagName = "MaxZonePerLocalDevice"
            zoneOffsetMaxZonePerLocalDeviceOut.Bounds = New Rectangle(216, 624, 132, 12)

            zoneOffsetLogicHeader.CornerStyle = CornerStyle.Square
            zoneOffsetLogicHeader.Text = "logic"
            zoneOffsetLogicHeader.BorderVisible = True
            zoneOffsetLogicHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            zoneOffsetLogicHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            zoneOffsetLogicHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            zoneOffsetLogicHeader.Bounds = New Rectangle(12, 660, 1080, 25)

            localZoneZoneIn.TagName = "Zone"
            localZoneZoneIn.Bounds = New Rectangle(408, 948, 120, 12)
            localZoneOffsetOut.TagName = "LocalZoneOffset"
            localZoneOffsetOut.Bounds = New Rectangle(876, 948, 168, 12)
            localZoneMaxChannelTypeIn.TagName = "MaxChannelType"
            localZoneMaxChannelTypeIn.Bounds = New Rectangle(408, 960, 120, 12)
            localZoneMaxChannelPerZoneIn.TagName = "MaxChannelPerZone"
            localZoneMaxChannelPerZoneIn.Bounds = New Rectangle(408, 972, 120, 12)

            localZoneNote.Text = "Compute the offset of a local zone."
            localZoneNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            localZoneNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            localZoneNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            localZoneNote.Bounds = New Rectangle(408, 1020, 396, 14)

            firstZoneZoneIn.TagName = "Zone"
            firstZoneZoneIn.Bounds = New Rectangle(408, 1068, 132, 12)
            firstZoneOffsetOut.TagName = "FirstZoneOffset"
            firstZoneOffsetOut.Bounds = New Rectangle(876, 1068, 168, 12)
            firstZoneMaxChannelTypeIn.TagName = "MaxChannelType"
            firstZoneMaxChannelTypeIn.Bounds = New Rectangle(408, 1080, 132, 12)
            firstZoneMaxChannelPerZoneIn.TagName = "MaxChannelPerZone"
            firstZoneMaxChannelPerZoneIn.Bounds = New Rectangle(408, 1092, 132, 12)
            firstZoneMaxZonePerLocalDeviceIn.TagName = "MaxZonePerLocalDevice"
            firstZoneMaxZonePerLocalDeviceIn.Bounds = New Rectangle(408, 1104, 132, 12)

            firstZoneNote.Text = "Compute the offset of a first bridge zone."
            firstZoneNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            firstZoneNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            firstZoneNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            firstZoneNote.Bounds = New Rectangle(408, 1152, 396, 14)

            zoneOffsetOutputHeader.CornerStyle = CornerStyle.Square
            zoneOffsetOutputHeader.Text = "output"
            zoneOffsetOutputHeader.BorderVisible = True
            zoneOffsetOutputHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            zoneOffsetOutputHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            zoneOffsetOutputHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            zoneOffsetOutputHeader.Bounds = New Rectangle(12, 1176, 1080, 25)

            localZoneOffsetIn.TagName = "LocalZoneOffset"
            localZoneOffsetIn.Bounds = New Rectangle(24, 1248, 120, 12)
            firstZoneOffsetIn.TagName = "FirstZoneOffset"
            firstZoneOffsetIn.Bounds = New Rectangle(24, 1260, 120, 12)

            selectionNote.Text = "Select the computed offset applicable to " + Environment.NewLine + "the device type. "
            selectionNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            selectionNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            selectionNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            selectionNote.Bounds = New Rectangle(24, 1308, 276, 28)

            ' The two zone calculators are placed one above the other in the logic section, local
            ' at y 924 and first bridge at y 1044. Each sits beside its input tags at x 408 and
            ' its output tag at x 876.
            localZoneOffsetCalculator.Bounds = New Rectangle(576, 924, 228, 84)
            localZoneOffsetCalculator.Name = "Local Zone Offset Calculator"

            selectionLabel.CornerStyle = CornerStyle.Square
            selectionLabel.Text = "Selection"
            selectionLabel.Alignment = HorizontalAlignment.Center
            selectionLabel.BorderVisible = True
            selectionLabel.BackColor = System.Drawing.Color.FromArgb(-1)
            selectionLabel.Font = New Font("Calibri", 12.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            selectionLabel.Bounds = New Rectangle(24, 708, 276, 22)

            firstZoneOffsetCalculator.Bounds = New Rectangle(576, 1044, 228, 96)
            firstZoneOffsetCalculator.Name = "First Bridge Zone Offset Calculator"
            isLocalDeviceEqual.Bounds = New Rectangle(216, 744, 120, 60)
            selectionDeviceTypeIn.TagName = "DeviceType"
            selectionDeviceTypeIn.Bounds = New Rectangle(24, 768, 96, 12)
            ' DeviceType 1 is the local interface. Every other value, including ones the
            ' validation rejects, is routed to the first bridge calculator.
            localDeviceTypeConst.SingleValue = 1
            localDeviceTypeConst.Bounds = New Rectangle(24, 780, 96, 12)
            notLocalZone.Bounds = New Rectangle(228, 1092, 96, 48)
            computeLocalZoneOut.TagName = "ComputeLocalZone"
            computeLocalZoneOut.Bounds = New Rectangle(408, 768, 144, 12)
            computeLocalZoneNotIn.TagName = "ComputeLocalZone"
            computeLocalZoneNotIn.Bounds = New Rectangle(24, 1116, 120, 12)
            computeLocalZoneEnableIn.TagName = "ComputeLocalZone"
            computeLocalZoneEnableIn.Bounds = New Rectangle(24, 984, 120, 12)

            zoneOffsetCalculationLabel.CornerStyle = CornerStyle.Square
            zoneOffsetCalculationLabel.Text = "Calculation"
            zoneOffsetCalculationLabel.Alignment = HorizontalAlignment.Center
            zoneOffsetCalculationLabel.BorderVisible = True
            zoneOffsetCalculationLabel.BackColor = System.Drawing.Color.FromArgb(-1)
            zoneOffsetCalculationLabel.Font = New Font("Calibri", 12.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            zoneOffsetCalculationLabel.Bounds = New Rectangle(24, 876, 276, 22)

            calculationNote.Text = "If the device type is the local interface " + Environment.NewLine + "(DeviceType = 1), compute a local zone. " + Environment.NewLine + "Otherwize, compute a first bridge zone."
            calculationNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            calculationNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            calculationNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            calculationNote.Bounds = New Rectangle(24, 816, 312, 42)

            offsetSwitch.Bounds = New Rectangle(204, 1224, 96, 72)
            computeLocalZoneSwitchIn.TagName = "ComputeLocalZone"
            computeLocalZoneSwitchIn.Bounds = New Rectangle(24, 1272, 120, 12)

            ' The zone offset page sits inside the calculator page, which sits inside the main
            ' page. The two zone calculator pages, filled in later, sit one level deeper still.
            zoneOffsetCalculator.Shapes.Add(zoneOffsetTitle)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetDescription)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetInputsHeader)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetDeviceTypeOut)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetZoneOut)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetMaxChannelTypeOut)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetMaxChannelPerZoneOut)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetMaxZonePerLocalDeviceOut)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetLogicHeader)
            zoneOffsetCalculator.Shapes.Add(localZoneZoneIn)
            zoneOffsetCalculator.Shapes.Add(localZoneOffsetOut)
            zoneOffsetCalculator.Shapes.Add(localZoneMaxChannelTypeIn)
            zoneOffsetCalculator.Shapes.Add(localZoneMaxChannelPerZoneIn)
            zoneOffsetCalculator.Shapes.Add(localZoneNote)
            zoneOffsetCalculator.Shapes.Add(firstZoneZoneIn)
            zoneOffsetCalculator.Shapes.Add(firstZoneOffsetOut)
            zoneOffsetCalculator.Shapes.Add(firstZoneMaxChannelTypeIn)
            zoneOffsetCalculator.Shapes.Add(firstZoneMaxChannelPerZoneIn)
            zoneOffsetCalculator.Shapes.Add(firstZoneMaxZonePerLocalDeviceIn)
            zoneOffsetCalculator.Shapes.Add(firstZoneNote)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetOutputHeader)
            zoneOffsetCalculator.Shapes.Add(localZoneOffsetIn)
            zoneOffsetCalculator.Shapes.Add(firstZoneOffsetIn)
            zoneOffsetCalculator.Shapes.Add(selectionNote)
            zoneOffsetCalculator.Shapes.Add(localZoneOffsetCalculator)
            zoneOffsetCalculator.Shapes.Add(selectionLabel)
            zoneOffsetCalculator.Shapes.Add(firstZoneOffsetCalculator)
            zoneOffsetCalculator.Shapes.Add(isLocalDeviceEqual)
            zoneOffsetCalculator.Shapes.Add(selectionDeviceTypeIn)
            zoneOffsetCalculator.Shapes.Add(localDeviceTypeConst)
            zoneOffsetCalculator.Shapes.Add(notLocalZone)
            zoneOffsetCalculator.Shapes.Add(computeLocalZoneOut)
            zoneOffsetCalculator.Shapes.Add(computeLocalZoneNotIn)
            zoneOffsetCalculator.Shapes.Add(computeLocalZoneEnableIn)
            zoneOffsetCalculator.Shapes.Add(zoneOffsetCalculationLabel)
            zoneOffsetCalculator.Shapes.Add(calculationNote)
            zoneOffsetCalculator.Shapes.Add(offsetSwitch)
            zoneOffsetCalculator.Shapes.Add(computeLocalZoneSwitchIn)

            ' The local calculator's inputs are linked by the names created on it above. Inside,
            ' the local page reads them back through its own republished tags.
            Block.CreateLink(localZoneZoneIn.OutputPorts("Output"), localZoneOffsetCalculator.InputPorts("Zone"))
            Block.CreateLink(localZoneMaxChannelTypeIn.OutputPorts("Output"), localZoneOffsetCalculator.InputPorts("MaxChannelType"))
            Block.CreateLink(localZoneMaxChannelPerZoneIn.OutputPorts("Output"), localZoneOffsetCalculator.InputPorts("MaxChannelPerZone"))
            Block.CreateLink(firstZoneZoneIn.OutputPorts("Output"), firstZoneOffsetCalculator.InputPorts("Zone"))
            Block.CreateLink(firstZoneMaxChannelTypeIn.OutputPorts("Output"), firstZoneOffsetCalculator.InputPorts("MaxChannelType"))
            Block.CreateLink(firstZoneMaxChannelPerZoneIn.OutputPorts("Output"), firstZoneOffsetCalculator.InputPorts("MaxChannelPerZone"))
            Block.CreateLink(firstZoneMaxZonePerLocalDeviceIn.OutputPorts("Output"), firstZoneOffsetCalculator.InputPorts("MaxZonePerLocalDevice"))
            ' On carries the local offset and Off the first bridge offset. Swapping them would
            ' give local channels first bridge numbers and the reverse.
            Block.CreateLink(localZoneOffsetIn.OutputPorts("Output"), offsetSwitch.InputPorts("On"))
            ' For DeviceType 2, Select is false and Off passes FirstZoneOffset. With Zone 3 that
            ' is (3 - 1 + 3) × 48 + 3 + 3 = 246, the start listed for first bridge zone 3.
            Block.CreateLink(firstZoneOffsetIn.OutputPorts("Output"), offsetSwitch.InputPorts("Off"))
            Block.CreateLink(localZoneOffsetCalculator.OutputPorts("Offset"), localZoneOffsetOut.InputPorts("Input"))
            Block.CreateLink(firstZoneOffsetCalculator.OutputPorts("Offset"), firstZoneOffsetOut.InputPorts("Input"))
            Block.CreateLink(isLocalDeviceEqual.OutputPorts("Output"), computeLocalZoneOut.InputPorts("Input"))
            ' Equal takes DeviceType on Input1 and the constant 1 on Input2. Equality gives the
            ' same result either way round, so these two links could be swapped.
            Block.CreateLink(selectionDeviceTypeIn.OutputPorts("Output"), isLocalDeviceEqual.InputPorts("Input1"))
            Block.CreateLink(localDeviceTypeConst.OutputPorts("Output"), isLocalDeviceEqual.InputPorts("Input2"))
            ' The two zone calculators are enabled by opposite values of ComputeLocalZone, so
            ' exactly one of them runs for any DeviceType.
            Block.CreateLink(notLocalZone.OutputPorts("Output"), firstZoneOffsetCalculator.InputPorts("Enabled"))
            ' Not feeds the first bridge Enabled. DeviceType 1 makes ComputeLocalZone true and
            ' this output false; DeviceType 2 makes ComputeLocalZone false and this output true.
            Block.CreateLink(computeLocalZoneNotIn.OutputPorts("Output"), notLocalZone.InputPorts("Input"))
            Block.CreateLink(computeLocalZoneEnableIn.OutputPorts("Output"), localZoneOffsetCalculator.InputPorts("Enabled"))
            ' offsetSwitch is the only link into the page's Offset output. Only the offset chosen
            ' by ComputeLocalZone reaches offsetAdd on the calculator page.
            Block.CreateLink(offsetSwitch.OutputPorts("Output"), zoneOffsetCalculator.OutputPorts("Offset"))
            ' This switch is driven by the same ComputeLocalZone flag that enables the matching
            ' calculator, so it always reads the output of the calculator that ran.
            Block.CreateLink(computeLocalZoneSwitchIn.OutputPorts("Output"), offsetSwitch.InputPorts("Select"))
            ' The zone offset page republishes its inputs the same way. Its local and first bridge
            ' tags read Zone and the limits by these names.
            Block.CreateLink(zoneOffsetCalculator.InputPorts("DeviceType"), zoneOffsetDeviceTypeOut.InputPorts("Input"))
            Block.CreateLink(zoneOffsetCalculator.InputPorts("Zone"), zoneOffsetZoneOut.InputPorts("Input"))
            Block.CreateLink(zoneOffsetCalculator.InputPorts("MaxChannelType"), zoneOffsetMaxChannelTypeOut.InputPorts("Input"))
            Block.CreateLink(zoneOffsetCalculator.InputPorts("MaxChannelPerZone"), zoneOffsetMaxChannelPerZoneOut.InputPorts("Input"))
            Block.CreateLink(zoneOffsetCalculator.InputPorts("MaxZonePerLocalDevice"), zoneOffsetMaxZonePerLocalDeviceOut.InputPorts("Input"))

            '-------------------------------------------------------------------------------
            ' Local Zone Offset Calculator
            '-------------------------------------------------------------------------------
            Dim localTitle As New TextShape()
            Dim localDescription As New TextShape()
            Dim localInputsHeader As New TextShape()
            Dim localZoneOut As New OutgoingTag()
            Dim localMaxChannelTypeOut As New OutgoingTag()
            Dim localMaxChannelPerZoneOut As New OutgoingTag()
            Dim localOutputHeader As New TextShape()
            ' The local zone offset is (Zone - 1) × MaxChannelType × MaxChannelPerZone + Zone. The
            ' 0-based factor spaces zones one channel span apart. Adding Zone back counts one
            ' reserved number for each zone up to and including this one. With 3 and 16, Zone 2
            ' gives 1 × 48 + 2 = 50 and Zone 3 gives 2 × 48 + 3 = 99.
            Dim localZoneZeroBase As New Subtract()
            ' localChannelTypesSpace multiplies the zone index by MaxChannelType, giving the
            ' number of channel-type blocks used by earlier zones. For Zone 3 that is 2 × 3 = 6.
            Dim localChannelTypesSpace As New Multiply()
            ' localChannelsSpace multiplies those blocks by MaxChannelPerZone, giving the channel
            ' numbers used by earlier zones. For Zone 3 that is 6 × 16 = 96.
            Dim localChannelsSpace As New Multiply()
            ' localOffsetAdd adds the raw Zone to the product. For Zone 3 that is 96 + 3 = 99, the
            ' start listed in the page text.
            Dim localOffsetAdd As New Add()
            Dim localZoneIn As New IncomingTag()
            Dim localOneConst As New InternalConstantNumeric()
            Dim localMaxChannelTypeIn As New IncomingTag()
            Dim localMaxChannelPerZoneIn As New IncomingTag()
            Dim localZoneReservedIn As New IncomingTag()
            Dim localZeroBaseNote As New TextShape()
            Dim localSpaceNote As New TextShape()
            Dim localReservedNote As New TextShape()

            localTitle.CornerStyle = CornerStyle.Square
            localTitle.Text = "Local Zone Offset Calculator"
            localTitle.BorderWidth = 2
            localTitle.BorderVisible = True
            localTitle.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            localTitle.GradientColor = System.Drawing.Color.FromArgb(-9868951)
            localTitle.BackColor = System.Drawing.Color.FromArgb(-1)
            localTitle.Font = New Font("Verdana", 20.25F, CType([Enum].Parse(GetType(FontStyle), "1"), FontStyle))
            localTitle.Bounds = New Rectangle(12, 12, 1080, 36)

            ' The listed starts follow (Zone - 1) × 48 + Zone: 1, 50 and 99.
            localDescription.Text = "Computes where the range of channels applicable to a given local zone starts within the reserved nLight ressource number range." + Environment.NewLine +
                                    Environment.NewLine +
                                    "Rules: " + Environment.NewLine +
                                    Environment.NewLine +
                                    "All zones are limited with the same number of channel type." + Environment.NewLine +
                                    "All channel types are limited with the same number of channels. " + Environment.NewLine +
                                    "The first number of each zone is reserved to represent the zone itself.  All subsequent numbers represent the zone's channels." + Environment.NewLine +
                                    Environment.NewLine +
                                    "Ex: For a limit of 3 channel types per zone and 16 channels per channel type, the computed value will be as follow:" + Environment.NewLine +
                                    Environment.NewLine +
                                    "Zone 1 = 1      (Range: 1 - 49)" + Environment.NewLine +
                                    "Zone 2 = 50    (Range: 50 - 98)" + Environment.NewLine +
                                    "Zone 3 = 99    (Range: 99 - 147)"
            localDescription.Font = New Font("Arial", 9.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            localDescription.Bounds = New Rectangle(24, 72, 1056, 195)

            localInputsHeader.CornerStyle = CornerStyle.Square
            localInputsHeader.Text = "inputs"
            localInputsHeader.BorderVisible = True
            localInputsHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            localInputsHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            localInputsHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            localInputsHeader.Bounds = New Rectangle(12, 288, 1080, 25)

            localZoneOut.TagName = "Zone"
            localZoneOut.Bounds = New Rectangle(192, 336, 120, 12)
            localMaxChannelTypeOut.TagName = "MaxChannelType"
            localMaxChannelTypeOut.Bounds = New Rectangle(192, 360, 120, 12)
            localMaxChannelPerZoneOut.TagName = "MaxChannelPerZone"
            localMaxChannelPerZoneOut.Bounds = New Rectangle(192, 384, 120, 12)

            localOutputHeader.CornerStyle = CornerStyle.Square
            localOutputHeader.Text = "output"
            localOutputHeader.BorderVisible = True
            localOutputHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            localOutputHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            localOutputHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            localOutputHeader.Bounds = New Rectangle(12, 420, 1080, 25)

            localZoneZeroBase.Bounds = New Rectangle(192, 468, 96, 60)
            localChannelTypesSpace.Bounds = New Rectangle(408, 468, 96, 60)
            localChannelsSpace.Bounds = New Rectangle(648, 468, 96, 60)
            localOffsetAdd.Bounds = New Rectangle(864, 468, 96, 60)
            localZoneIn.TagName = "Zone"
            localZoneIn.Bounds = New Rectangle(24, 492, 96, 12)
            ' Subtracting 1 maps zone 1 to index 0, so the first local zone range starts right at
            ' the bottom of the range.
            localOneConst.SingleValue = 1
            localOneConst.Bounds = New Rectangle(24, 504, 96, 12)
            localMaxChannelTypeIn.TagName = "MaxChannelType"
            localMaxChannelTypeIn.Bounds = New Rectangle(300, 504, 96, 12)
            localMaxChannelPerZoneIn.TagName = "MaxChannelPerZone"
            localMaxChannelPerZoneIn.Bounds = New Rectangle(516, 504, 120, 12)
            ' Zone is read a second time here. This reading counts reserved numbers, not the zone
            ' index.
            localZoneReservedIn.TagName = "Zone"
            localZoneReservedIn.Bounds = New Rectangle(756, 504, 96, 12)

            localZeroBaseNote.Text = "Convert the zone to 0 base so the first " + Environment.NewLine + "computed zone range starts at 0."
            localZeroBaseNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            localZeroBaseNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            localZeroBaseNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            localZeroBaseNote.Bounds = New Rectangle(24, 540, 264, 28)

            localSpaceNote.Text = "Compute the space required to represent all channels " + Environment.NewLine + "of all channel types for one zone."
            localSpaceNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            localSpaceNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            localSpaceNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            localSpaceNote.Bounds = New Rectangle(300, 540, 444, 28)

            localReservedNote.Text = "Compute the sapce required to " + Environment.NewLine + "reserve one number per zone " + Environment.NewLine + "to represent themselves."
            localReservedNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            localReservedNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            localReservedNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            localReservedNote.Bounds = New Rectangle(756, 540, 252, 42)

            localZoneOffsetCalculator.Shapes.Add(localTitle)
            localZoneOffsetCalculator.Shapes.Add(localDescription)
            localZoneOffsetCalculator.Shapes.Add(localInputsHeader)
            localZoneOffsetCalculator.Shapes.Add(localZoneOut)
            localZoneOffsetCalculator.Shapes.Add(localMaxChannelTypeOut)
            localZoneOffsetCalculator.Shapes.Add(localMaxChannelPerZoneOut)
            localZoneOffsetCalculator.Shapes.Add(localOutputHeader)
            localZoneOffsetCalculator.Shapes.Add(localZoneZeroBase)
            localZoneOffsetCalculator.Shapes.Add(localChannelTypesSpace)
            localZoneOffsetCalculator.Shapes.Add(localChannelsSpace)
            localZoneOffsetCalculator.Shapes.Add(localOffsetAdd)
            localZoneOffsetCalculator.Shapes.Add(localZoneIn)
            localZoneOffsetCalculator.Shapes.Add(localOneConst)
            localZoneOffsetCalculator.Shapes.Add(localMaxChannelTypeIn)
            localZoneOffsetCalculator.Shapes.Add(localMaxChannelPerZoneIn)
            localZoneOffsetCalculator.Shapes.Add(localZoneReservedIn)
            localZoneOffsetCalculator.Shapes.Add(localZeroBaseNote)
            localZoneOffsetCalculator.Shapes.Add(localSpaceNote)
            localZoneOffsetCalculator.Shapes.Add(localReservedNote)

            ' The chained product zoneIndex × MaxChannelType × MaxChannelPerZone is the channel
            ' space used by all earlier zones, 48 per zone with the page limits. The order of the
            ' two multiplications does not change the result.
            Block.CreateLink(localZoneZeroBase.OutputPorts("Output"), localChannelTypesSpace.InputPorts("Input1"))
            ' The chain runs Subtract, then Multiply by MaxChannelType, then Multiply by
            ' MaxChannelPerZone, then Add. Each step's Output feeds Input1 of the next, and each
            ' second operand comes from its own tag or constant on Input2.
            Block.CreateLink(localChannelTypesSpace.OutputPorts("Output"), localChannelsSpace.InputPorts("Input1"))
            Block.CreateLink(localChannelsSpace.OutputPorts("Output"), localOffsetAdd.InputPorts("Input1"))
            ' The Add result is the local page's Offset. One level up it becomes the
            ' LocalZoneOffset tag and reaches offsetSwitch's On input.
            Block.CreateLink(localOffsetAdd.OutputPorts("Output"), localZoneOffsetCalculator.OutputPorts("Offset"))
            Block.CreateLink(localZoneIn.OutputPorts("Output"), localZoneZeroBase.InputPorts("Input1"))
            Block.CreateLink(localOneConst.OutputPorts("Output"), localZoneZeroBase.InputPorts("Input2"))
            Block.CreateLink(localMaxChannelTypeIn.OutputPorts("Output"), localChannelTypesSpace.InputPorts("Input2"))
            Block.CreateLink(localMaxChannelPerZoneIn.OutputPorts("Output"), localChannelsSpace.InputPorts("Input2"))
            ' Zone is added here, not Zone - 1. It supplies the reserved numbers of the earlier
            ' zones plus this zone's own, and it makes zone 1 start at 1 rather than 0. Zone 1
            ' gives 0 × 48 + 1 = 1, the bottom of the reserved range.
            Block.CreateLink(localZoneReservedIn.OutputPorts("Output"), localOffsetAdd.InputPorts("Input2"))
            ' As on the other pages, the local page's three exported inputs are republished as
            ' tags named Zone, MaxChannelType and MaxChannelPerZone. The IncomingTags above read
            ' them by those names.
            Block.CreateLink(localZoneOffsetCalculator.InputPorts("Zone"), localZoneOut.InputPorts("Input"))
            Block.CreateLink(localZoneOffsetCalculator.InputPorts("MaxChannelType"), localMaxChannelTypeOut.InputPorts("Input"))
            Block.CreateLink(localZoneOffsetCalculator.InputPorts("MaxChannelPerZone"), localMaxChannelPerZoneOut.InputPorts("Input"))

            '-------------------------------------------------------------------------------
            ' First Bridge Zone Offset Calculator
            '-------------------------------------------------------------------------------
            Dim firstTitle As New TextShape()
            Dim firstDescription As New TextShape()
            Dim firstInputsHeader As New TextShape()
            Dim firstZoneOut As New OutgoingTag()
            Dim firstMaxChannelTypeOut As New OutgoingTag()
            Dim firstMaxChannelPerZoneOut As New OutgoingTag()
            Dim firstMaxZonePerLocalDeviceOut As New OutgoingTag()
            Dim firstOutputHeader As New TextShape()
            ' The first bridge zone index is Zone - 1 + MaxZonePerLocalDevice. It is built as one
            ' three-input Add with a -1 constant instead of a Subtract, so the local zone count
            ' can be added in the same step. With the page limits, Zone 1 gives 1 - 1 + 3 = 3.
            ' That is the slot right after local zones 0 to 2, so no first bridge zone can share a
            ' range with a local zone.
            Dim firstZoneZeroBase As New Add()
            ' firstChannelTypesSpace multiplies the shifted zone index by MaxChannelType. For Zone
            ' 2 the index is 2 - 1 + 3 = 4 and the product is 12.
            Dim firstChannelTypesSpace As New Multiply()
            ' firstChannelsSpace multiplies by MaxChannelPerZone. For Zone 2 that is 12 × 16 =
            ' 192, the channel numbers used by every local zone and by first bridge zone 1.
            Dim firstChannelsSpace As New Multiply()
            ' firstOffsetAdd has three inputs: the channel space, Zone and MaxZonePerLocalDevice.
            ' For Zone 2 that is 192 + 2 + 3 = 197, the start listed in the page text.
            Dim firstOffsetAdd As New Add()
            Dim firstZoneIn As New IncomingTag()
            Dim firstMinusOneConst As New InternalConstantNumeric()
            Dim firstMaxChannelTypeIn As New IncomingTag()
            Dim firstMaxChannelPerZoneIn As New IncomingTag()
            Dim firstZoneReservedIn As New IncomingTag()
            Dim firstLocalZonesIn As New IncomingTag()
            Dim firstLocalZonesReservedIn As New IncomingTag()
            Dim firstZeroBaseNote As New TextShape()
            Dim firstSpaceNote As New TextShape()
            Dim firstReservedNote As New TextShape()

            firstTitle.CornerStyle = CornerStyle.Square
            firstTitle.Text = "First Bridge Zone Offset Calculator"
            firstTitle.BorderWidth = 2
            firstTitle.BorderVisible = True
            firstTitle.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            firstTitle.GradientColor = System.Drawing.Color.FromArgb(-9868951)
            firstTitle.BackColor = System.Drawing.Color.FromArgb(-1)
            firstTitle.Font = New Font("Verdana", 20.25F, CType([Enum].Parse(GetType(FontStyle), "1"), FontStyle))
            firstTitle.Bounds = New Rectangle(12, 12, 1080, 36)

            ' The listed starts follow (Zone - 1 + 3) × 48 + Zone + 3: Zone 1 gives 148 and Zone 8
            ' gives 491.
            firstDescription.Text = "Computes where the range of channels applicable to a given first bridge zone starts within the reserved nLight ressource number range." + Environment.NewLine +
                                    Environment.NewLine +
                                    "Rules: " + Environment.NewLine +
                                    Environment.NewLine +
                                    "All zones are limited with the same number of channel types." + Environment.NewLine +
                                    "All channel types are limited with the same number of channels. " + Environment.NewLine +
                                    "The first number of each zone is reserved to represent the zone itself.  All subsequent numbers represent the zone's channels." + Environment.NewLine +
                                    "First bridge zones must be offsetted to prevent collisions with local zones." + Environment.NewLine +
                                    Environment.NewLine +
                                    "Ex: For a limit of 3 channel types per zone and 16 channels per channel type, and also a limit of 3 local zone, " + Environment.NewLine +
                                    "       the computed value will be as follow:" + Environment.NewLine +
                                    Environment.NewLine +
                                    "Zone 1 = 148   (Range: 148 - 196)" + Environment.NewLine +
                                    "Zone 2 = 197   (Range: 197 - 245)" + Environment.NewLine +
                                    "Zone 3 = 246   (Range: 246 - 294)" + Environment.NewLine +
                                    "Zone 4 = 295   (Range: 295 - 343)" + Environment.NewLine +
                                    "Zone 5 = 344   (Range: 344 - 392)" + Environment.NewLine +
                                    "Zone 6 = 393   (Range: 393 - 441)" + Environment.NewLine +
                                    "Zone 7 = 442   (Range: 442 - 490)" + Environment.NewLine +
                                    "Zone 8 = 491   (Range: 491 - 539)"
            firstDescription.Font = New Font("Arial", 9.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            firstDescription.Bounds = New Rectangle(24, 60, 1056, 300)

            firstInputsHeader.CornerStyle = CornerStyle.Square
            firstInputsHeader.Text = "inputs"
            firstInputsHeader.BorderVisible = True
            firstInputsHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            firstInputsHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            firstInputsHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            firstInputsHeader.Bounds = New Rectangle(12, 372, 1080, 25)

            firstZoneOut.TagName = "Zone"
            firstZoneOut.Bounds = New Rectangle(192, 420, 144, 12)
            firstMaxChannelTypeOut.TagName = "MaxChannelType"
            firstMaxChannelTypeOut.Bounds = New Rectangle(192, 444, 144, 12)
            firstMaxChannelPerZoneOut.TagName = "MaxChannelPerZone"
            firstMaxChannelPerZoneOut.Bounds = New Rectangle(192, 468, 144, 12)
            firstMaxZonePerLocalDeviceOut.TagName = "MaxZonePerLocalDevice"
            firstMaxZonePerLocalDeviceOut.Bounds = New Rectangle(192, 492, 144, 12)

            firstOutputHeader.CornerStyle = CornerStyle.Square
            firstOutputHeader.Text = "output"
            firstOutputHeader.BorderVisible = True
            firstOutputHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            firstOutputHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            firstOutputHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            firstOutputHeader.Bounds = New Rectangle(12, 528, 1080, 25)

            firstZoneZeroBase.Bounds = New Rectangle(180, 576, 96, 72)
            firstChannelTypesSpace.Bounds = New Rectangle(408, 576, 96, 60)
            firstChannelsSpace.Bounds = New Rectangle(648, 576, 96, 60)
            firstOffsetAdd.Bounds = New Rectangle(924, 576, 96, 72)
            firstZoneIn.TagName = "Zone"
            firstZoneIn.Bounds = New Rectangle(12, 600, 132, 12)
            ' Together with Input3, this -1 turns the 1-based Zone into a 0-based index before the
            ' local zone count is added. Changing it to 0 would leave a gap of one whole zone span
            ' before the first bridge zones.
            firstMinusOneConst.SingleValue = -1
            firstMinusOneConst.Bounds = New Rectangle(12, 612, 132, 12)
            firstMaxChannelTypeIn.TagName = "MaxChannelType"
            firstMaxChannelTypeIn.Bounds = New Rectangle(300, 612, 96, 12)
            firstMaxChannelPerZoneIn.TagName = "MaxChannelPerZone"
            firstMaxChannelPerZoneIn.Bounds = New Rectangle(516, 612, 108, 12)
            ' Zone is read a second time here. This reading counts reserved numbers, not the zone
            ' index.
            firstZoneReservedIn.TagName = "Zone"
            firstZoneReservedIn.Bounds = New Rectangle(768, 612, 132, 12)
            ' The local zone count enters twice. This copy shifts the zone index; the copy below
            ' adds the local zones' reserved numbers.
            firstLocalZonesIn.TagName = "MaxZonePerLocalDevice"
            firstLocalZonesIn.Bounds = New Rectangle(12, 624, 132, 12)
            firstLocalZonesReservedIn.TagName = "MaxZonePerLocalDevice"
            firstLocalZonesReservedIn.Bounds = New Rectangle(768, 624, 132, 12)

            firstZeroBaseNote.Text = "Convert the zone to 0 base so the first " + Environment.NewLine +
                                     "computed zone range starts at 0." + Environment.NewLine +
                                     Environment.NewLine +
                                     "To prevent overlapping between local" + Environment.NewLine +
                                     "zones and first bridge zones, offset" + Environment.NewLine +
                                     "the zone number by the maximum number of" + Environment.NewLine +
                                     "possible local zones. " + Environment.NewLine +
                                     Environment.NewLine +
                                     "N.B.: Local zones are represented" + Environment.NewLine +
                                     "      before the first bridge zones."
            firstZeroBaseNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            firstZeroBaseNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            firstZeroBaseNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            firstZeroBaseNote.Bounds = New Rectangle(12, 660, 264, 140)

            firstSpaceNote.Text = "Compute the space required to represent all channels " + Environment.NewLine + "of all channel types for one zone."
            firstSpaceNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            firstSpaceNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            firstSpaceNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            firstSpaceNote.Bounds = New Rectangle(300, 660, 444, 28)

            firstReservedNote.Text = "Compute the sapce required to reserve " + Environment.NewLine + "one number per zone to represent" + Environment.NewLine + "themselves."
            firstReservedNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            firstReservedNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            firstReservedNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            firstReservedNote.Bounds = New Rectangle(768, 660, 252, 42)

            firstZoneOffsetCalculator.Shapes.Add(firstTitle)
            firstZoneOffsetCalculator.Shapes.Add(firstDescription)
            firstZoneOffsetCalculator.Shapes.Add(firstInputsHeader)
            firstZoneOffsetCalculator.Shapes.Add(firstZoneOut)
            firstZoneOffsetCalculator.Shapes.Add(firstMaxChannelTypeOut)
            firstZoneOffsetCalculator.Shapes.Add(firstMaxChannelPerZoneOut)
            firstZoneOffsetCalculator.Shapes.Add(firstMaxZonePerLocalDeviceOut)
            firstZoneOffsetCalculator.Shapes.Add(firstOutputHeader)
            firstZoneOffsetCalculator.Shapes.Add(firstZoneZeroBase)
            firstZoneOffsetCalculator.Shapes.Add(firstChannelTypesSpace)
            firstZoneOffsetCalculator.Shapes.Add(firstChannelsSpace)
            firstZoneOffsetCalculator.Shapes.Add(firstOffsetAdd)
            firstZoneOffsetCalculator.Shapes.Add(firstZoneIn)
            firstZoneOffsetCalculator.Shapes.Add(firstMinusOneConst)
            firstZoneOffsetCalculator.Shapes.Add(firstMaxChannelTypeIn)
            firstZoneOffsetCalculator.Shapes.Add(firstMaxChannelPerZoneIn)
            firstZoneOffsetCalculator.Shapes.Add(firstZoneReservedIn)
            firstZoneOffsetCalculator.Shapes.Add(firstLocalZonesIn)
            firstZoneOffsetCalculator.Shapes.Add(firstLocalZonesReservedIn)
            firstZoneOffsetCalculator.Shapes.Add(firstZeroBaseNote)
            firstZoneOffsetCalculator.Shapes.Add(firstSpaceNote)
            firstZoneOffsetCalculator.Shapes.Add(firstReservedNote)

            ' Apart from the first step and the third input of the final Add, this chain is linked
            ' like the local page's. Each Output goes to Input1 of the next shape, and the
            ' multipliers come in on Input2.
            Block.CreateLink(firstZoneZeroBase.OutputPorts("Output"), firstChannelTypesSpace.InputPorts("Input1"))
            Block.CreateLink(firstChannelTypesSpace.OutputPorts("Output"), firstChannelsSpace.InputPorts("Input1"))
            Block.CreateLink(firstChannelsSpace.OutputPorts("Output"), firstOffsetAdd.InputPorts("Input1"))
            ' The final Add becomes this page's Offset. One level up it is published as
            ' FirstZoneOffset and reaches offsetSwitch's Off input.
            Block.CreateLink(firstOffsetAdd.OutputPorts("Output"), firstZoneOffsetCalculator.OutputPorts("Offset"))
            ' Zone enters the index Add on Input1 and the -1 on Input2. Because the Add does not
            ' depend on order, these links could be swapped, unlike the Subtract on the local
            ' page.
            Block.CreateLink(firstZoneIn.OutputPorts("Output"), firstZoneZeroBase.InputPorts("Input1"))
            Block.CreateLink(firstMinusOneConst.OutputPorts("Output"), firstZoneZeroBase.InputPorts("Input2"))
            Block.CreateLink(firstMaxChannelTypeIn.OutputPorts("Output"), firstChannelTypesSpace.InputPorts("Input2"))
            Block.CreateLink(firstMaxChannelPerZoneIn.OutputPorts("Output"), firstChannelsSpace.InputPorts("Input2"))
            ' This Zone counts the reserved numbers of first bridge zones up to and including this
            ' one. Zone 1 adds 1 and Zone 8 adds 8.
            Block.CreateLink(firstZoneReservedIn.OutputPorts("Output"), firstOffsetAdd.InputPorts("Input2"))
            ' Adding the local zone count here moves the first bridge zones past every possible
            ' local zone, not just the ones a project uses. Raising MaxZonePerLocalDevice
            ' therefore shifts every first bridge number, even for channels whose own inputs did
            ' not change.
            Block.CreateLink(firstLocalZonesIn.OutputPorts("Output"), firstZoneZeroBase.InputPorts("Input3"))
            ' Each zone's own reserved number is counted once per local zone and once per first
            ' bridge zone up to and including this one. The offset is therefore index × span +
            ' Zone + MaxZonePerLocalDevice. With a span of 3 × 16 = 48, Zone 1 gives 3 × 48 + 1 +
            ' 3 = 148 and Zone 8 gives 10 × 48 + 8 + 3 = 491, which match the table on this page.
            Block.CreateLink(firstLocalZonesReservedIn.OutputPorts("Output"), firstOffsetAdd.InputPorts("Input3"))
            Block.CreateLink(firstZoneOffsetCalculator.InputPorts("Zone"), firstZoneOut.InputPorts("Input"))
            Block.CreateLink(firstZoneOffsetCalculator.InputPorts("MaxChannelType"), firstMaxChannelTypeOut.InputPorts("Input"))
            Block.CreateLink(firstZoneOffsetCalculator.InputPorts("MaxChannelPerZone"), firstMaxChannelPerZoneOut.InputPorts("Input"))
            ' The first bridge page republishes four inputs, one more than the local page, because
            ' it reads MaxZonePerLocalDevice in two places.
            Block.CreateLink(firstZoneOffsetCalculator.InputPorts("MaxZonePerLocalDevice"), firstMaxZonePerLocalDeviceOut.InputPorts("Input"))

            '-------------------------------------------------------------------------------
            ' Channel Offset Calculator
            '-------------------------------------------------------------------------------
            Dim channelTitle As New TextShape()
            Dim channelDescription As New TextShape()
            Dim channelInputsHeader As New TextShape()
            Dim channelChannelTypeOut As New OutgoingTag()
            Dim channelChannelNumberOut As New OutgoingTag()
            Dim channelMaxChannelPerZoneOut As New OutgoingTag()
            Dim channelOutputHeader As New TextShape()
            ' The channel offset is (ChannelType - 1) × MaxChannelPerZone + ChannelNumber, so each
            ' channel type owns a block of MaxChannelPerZone numbers inside a zone. With 16 per
            ' type, Switch channel 1 gives 0 × 16 + 1 = 1, Occupancy channel 1 gives 1 × 16 + 1 =
            ' 17, and Photocell channel 16 gives 2 × 16 + 16 = 48.
            Dim channelTypeZeroBase As New Subtract()
            ' channelTypeBaseOffset multiplies the 0-based channel type by MaxChannelPerZone.
            ' ChannelType 3 gives 2 × 16 = 32.
            Dim channelTypeBaseOffset As New Multiply()
            ' channelNumberAdd adds ChannelNumber to that base. ChannelType 3 with ChannelNumber 5
            ' gives 32 + 5 = 37, the fifth Photocell channel of a zone.
            Dim channelNumberAdd As New Add()
            Dim channelChannelTypeIn As New IncomingTag()
            Dim channelOneConst As New InternalConstantNumeric()
            ' MaxChannelPerZone is the only limit read on this page. MaxChannelType is not needed
            ' here, because the channel type only chooses a block, and the main page's range check
            ' already limits it.
            Dim channelMaxChannelPerZoneIn As New IncomingTag()
            Dim channelChannelNumberIn As New IncomingTag()
            Dim channelZeroBaseNote As New TextShape()
            Dim channelBaseOffsetNote As New TextShape()
            Dim channelNumberNote As New TextShape()

            channelTitle.CornerStyle = CornerStyle.Square
            channelTitle.Text = "Channel Offset Calculator"
            channelTitle.BorderWidth = 2
            channelTitle.BorderVisible = True
            channelTitle.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            channelTitle.GradientColor = System.Drawing.Color.FromArgb(-9868951)
            channelTitle.BackColor = System.Drawing.Color.FromArgb(-1)
            channelTitle.Font = New Font("Verdana", 20.25F, CType([Enum].Parse(GetType(FontStyle), "1"), FontStyle))
            channelTitle.Bounds = New Rectangle(12, 12, 1080, 36)

            ' The listed ranges follow (ChannelType - 1) × 16 + ChannelNumber: 1 to 16, 17 to 32
            ' and 33 to 48.
            channelDescription.Text = "Computes the channel number offset part of a nLight ressource number." + Environment.NewLine +
                                      Environment.NewLine +
                                      "This offset represents the channel number within its channel type range." + Environment.NewLine +
                                      Environment.NewLine +
                                      "Each channel types have a limited number of channel numbers. " + Environment.NewLine +
                                      Environment.NewLine +
                                      "Ex: For a limit of 16 channels per channel type, the computed offset will be as follow" + Environment.NewLine +
                                      "       for each channel types." + Environment.NewLine +
                                      Environment.NewLine +
                                      "Switch: 1 - 16" + Environment.NewLine +
                                      "Occupancy: 17 - 32" + Environment.NewLine +
                                      "Photocell: 33 - 48"
            channelDescription.Font = New Font("Arial", 9.0F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            channelDescription.Bounds = New Rectangle(24, 72, 696, 180)

            channelInputsHeader.CornerStyle = CornerStyle.Square
            channelInputsHeader.Text = "inputs"
            channelInputsHeader.BorderVisible = True
            channelInputsHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            channelInputsHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            channelInputsHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            channelInputsHeader.Bounds = New Rectangle(12, 276, 1080, 25)

            channelChannelTypeOut.TagName = "ChannelType"
            channelChannelTypeOut.Bounds = New Rectangle(216, 324, 120, 12)
            channelChannelNumberOut.TagName = "ChannelNumber"
            channelChannelNumberOut.Bounds = New Rectangle(216, 348, 120, 12)
            channelMaxChannelPerZoneOut.TagName = "MaxChannelPerZone"
            channelMaxChannelPerZoneOut.Bounds = New Rectangle(216, 372, 120, 12)

            channelOutputHeader.CornerStyle = CornerStyle.Square
            channelOutputHeader.Text = "output"
            channelOutputHeader.BorderVisible = True
            channelOutputHeader.ForeColor = System.Drawing.Color.FromArgb(-16777011)
            channelOutputHeader.BackColor = System.Drawing.Color.FromArgb(-5658199)
            channelOutputHeader.Font = New Font("Verdana", 14.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            channelOutputHeader.Bounds = New Rectangle(12, 408, 1080, 25)

            channelTypeZeroBase.Bounds = New Rectangle(204, 456, 96, 60)
            channelTypeBaseOffset.Bounds = New Rectangle(480, 456, 96, 60)
            channelNumberAdd.Bounds = New Rectangle(732, 456, 96, 60)
            channelChannelTypeIn.TagName = "ChannelType"
            channelChannelTypeIn.Bounds = New Rectangle(36, 480, 96, 12)
            ' Subtracting 1 maps ChannelType 1 (Switch) to block 0, so Switch channels come first
            ' in each zone.
            channelOneConst.SingleValue = 1
            channelOneConst.Bounds = New Rectangle(36, 492, 96, 12)
            channelMaxChannelPerZoneIn.TagName = "MaxChannelPerZone"
            channelMaxChannelPerZoneIn.Bounds = New Rectangle(336, 492, 96, 12)
            ' ChannelNumber is added as read, with no shift to 0-based. Only ChannelType is
            ' shifted on this page.
            channelChannelNumberIn.TagName = "ChannelNumber"
            channelChannelNumberIn.Bounds = New Rectangle(612, 492, 96, 12)

            channelZeroBaseNote.Text = "Convert the channel type to 0 base" + Environment.NewLine + "so the first computed range starts" + Environment.NewLine + "at 0."
            channelZeroBaseNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            channelZeroBaseNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            channelZeroBaseNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            channelZeroBaseNote.Bounds = New Rectangle(36, 540, 264, 42)

            channelBaseOffsetNote.Text = "Compute the base offset applicable " + Environment.NewLine + "to the channel type."
            channelBaseOffsetNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            channelBaseOffsetNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            channelBaseOffsetNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            channelBaseOffsetNote.Bounds = New Rectangle(336, 540, 240, 28)

            channelNumberNote.Text = "Add the channel number."
            channelNumberNote.ForeColor = System.Drawing.Color.FromArgb(-14513374)
            channelNumberNote.BackColor = System.Drawing.Color.FromArgb(-2894893)
            channelNumberNote.Font = New Font("Consolas", 8.25F, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
            channelNumberNote.Bounds = New Rectangle(612, 540, 216, 14)

            channelOffsetCalculator.Shapes.Add(channelTitle)
            channelOffsetCalculator.Shapes.Add(channelDescription)
            channelOffsetCalculator.Shapes.Add(channelInputsHeader)
            channelOffsetCalculator.Shapes.Add(channelChannelTypeOut)
            channelOffsetCalculator.Shapes.Add(channelChannelNumberOut)
            channelOffsetCalculator.Shapes.Add(channelMaxChannelPerZoneOut)
            channelOffsetCalculator.Shapes.Add(channelOutputHeader)
            channelOffsetCalculator.Shapes.Add(channelTypeZeroBase)
            channelOffsetCalculator.Shapes.Add(channelTypeBaseOffset)
            channelOffsetCalculator.Shapes.Add(channelNumberAdd)
            channelOffsetCalculator.Shapes.Add(channelChannelTypeIn)
            channelOffsetCalculator.Shapes.Add(channelOneConst)
            channelOffsetCalculator.Shapes.Add(channelMaxChannelPerZoneIn)
            channelOffsetCalculator.Shapes.Add(channelChannelNumberIn)
            channelOffsetCalculator.Shapes.Add(channelZeroBaseNote)
            channelOffsetCalculator.Shapes.Add(channelBaseOffsetNote)
            channelOffsetCalculator.Shapes.Add(channelNumberNote)

            ' Subtract, Multiply and Add run as a chain, each Output into Input1 of the next, with
            ' the second operand of each step on Input2.
            Block.CreateLink(channelTypeZeroBase.OutputPorts("Output"), channelTypeBaseOffset.InputPorts("Input1"))
            Block.CreateLink(channelTypeBaseOffset.OutputPorts("Output"), channelNumberAdd.InputPorts("Input1"))
            ' The Add result is this page's Offset, which offsetAdd on the calculator page adds to
            ' the zone offset.
            Block.CreateLink(channelNumberAdd.OutputPorts("Output"), channelOffsetCalculator.OutputPorts("Offset"))
            Block.CreateLink(channelChannelTypeIn.OutputPorts("Output"), channelTypeZeroBase.InputPorts("Input1"))
            ' Input2 of the Subtract is the constant 1. Without that subtraction, Switch channels
            ' would take 17 to 32 and Photocell channels 49 to 64, past the 48 numbers a zone
            ' holds for its channels.
            Block.CreateLink(channelOneConst.OutputPorts("Output"), channelTypeZeroBase.InputPorts("Input2"))
            Block.CreateLink(channelMaxChannelPerZoneIn.OutputPorts("Output"), channelTypeBaseOffset.InputPorts("Input2"))
            ' ChannelNumber is added as a 1-based value, so the smallest channel offset is 1.
            ' Added to a zone offset, channels occupy zone start + 1 through zone start + 48 and
            ' never take the zone's own reserved number.
            Block.CreateLink(channelChannelNumberIn.OutputPorts("Output"), channelNumberAdd.InputPorts("Input2"))
            Block.CreateLink(channelOffsetCalculator.InputPorts("ChannelType"), channelChannelTypeOut.InputPorts("Input"))
            Block.CreateLink(channelOffsetCalculator.InputPorts("ChannelNumber"), channelChannelNumberOut.InputPorts("Input"))
            Block.CreateLink(channelOffsetCalculator.InputPorts("MaxChannelPerZone"), channelMaxChannelPerZoneOut.InputPorts("Input"))

        End Sub

        ''' <summary>
        ''' Returns a copy of the calculator block.
        ''' </summary>
        ''' 
        ''' <returns>A copy of the calculator block.</returns>
        Public Overloads Overrides Function Clone() As Shape
            ' The new instance builds its own inner diagram in its constructor. Only the shape
            ' properties are handled through CopyShapeProperties.
            Dim calculator As New nLightChannelResourceNumberCalculator
            CopyShapeProperties(calculator)
            ' The copy is returned as Shape, the type the override declares. Callers that need the
            ' calculator type must convert it themselves.
            Return calculator
        End Function

#End Region

    End Class

End Namespace
