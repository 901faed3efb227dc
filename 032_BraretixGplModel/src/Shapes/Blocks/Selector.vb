' Builds a composite Logic block whose inner diagram joins a numeric Input, a Default value and a
' Select value to ten outputs, one stage per output, each gated by comparing Select with that
' output's index. CreateBlocks, called by both constructors, exports the three inputs, passes them
' to the stages through outgoing and incoming tags of matching names, and adds ten identical
' stages of Switch, Equal, tags and a constant. Because the deserialization constructor also calls
' CreateBlocks, the inner diagram is rebuilt in code on every load, and Clone relies on the
' constructor for it.
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

  <Serializable()>
  <ContextualHelp(2196)>
  Public Class Selector
      Inherits CompositeBlock

#Region "Overriden properties"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Selector"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      ' This uses a literal instead of ProgrammaticName. Both give "Selector" today, so if one
      ' changes, the other must change with it.
      Return GetBlockImage("Selector")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Logic
      End Get
    End Property

    ''' <summary>
    ''' A new block gets its inner diagram and then a width of 160.
    ''' </summary>
    Public Sub New()
      Call CreateBlocks()
      Me.Width = 160
    End Sub

    ''' <summary>
    ''' Loading runs the base deserialization first, then builds the inner diagram on the restored
    ''' instance. Width is not set here.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      Call MyBase.New(info, context)
      Call CreateBlocks()
    End Sub

    ''' <summary>
    ''' The body is empty and does not call MyBase, so no base-class implementation runs for this
    ''' block.
    ''' </summary>
    Protected Overrides Sub CreateProperties()
      'No properties
    End Sub

    ''' <summary>
    ''' Public, yet each constructor already calls it once. The order is: declare every inner shape,
    ''' create the exported ports, set layout and values, add the shapes to Me.Shapes, and finally
    ''' create the links between them.
    ''' </summary>
    Public Sub CreateBlocks()
      ' The page is 1100 wide to hold shapes out to x=1092 (the title spans 12+1080). It is 1260
      ' high to hold the last constant, which ends at y=1224+12=1236.
      Me.PageSize = New Size(1100, 1260)

      ' These four text shapes are labels only; none of them is linked below.
      Dim titleTextShape As New TextShape
      Dim documentationTitleTextShape As New TextShape
      Dim documentationTextShape As New TextShape
      Dim inputsTitleTextShape As New TextShape
      ' There is one outgoing tag per exported input. Each is linked from the matching exported
      ' port at the end of this method.
      Dim outgoingTagInput As New OutgoingTag
      Dim outgoingTagSelect As New OutgoingTag
      Dim outgoingTagDefault As New OutgoingTag
      Dim logicTitleTextShape As New TextShape
      ' This is the stage for Output0: switch98, equal99, incomingTag100 to 102 and
      ' internalConstantNumeric6. The next nine groups declare the same six shapes under higher
      ' numbers, one group per output, ending with switch145 for Output9.
      Dim switch98 As New Switch
      Dim equal99 As New Equal
      Dim incomingTag100 As New IncomingTag
      Dim incomingTag101 As New IncomingTag
      Dim incomingTag102 As New IncomingTag
      ' This constant is never given a SingleValue below, so stage 0 compares against the type's
      ' default value. Stages 1 to 9 are set to 1.0 through 9.0.
      Dim internalConstantNumeric6 As New InternalConstantNumeric
      Dim switch105 As New Switch
      Dim equal106 As New Equal
      Dim incomingTag107 As New IncomingTag
      Dim incomingTag108 As New IncomingTag
      Dim incomingTag109 As New IncomingTag
      Dim internalConstantNumeric7 As New InternalConstantNumeric
      Dim switch110 As New Switch
      Dim equal111 As New Equal
      Dim incomingTag112 As New IncomingTag
      Dim incomingTag113 As New IncomingTag
      Dim incomingTag114 As New IncomingTag
      Dim internalConstantNumeric8 As New InternalConstantNumeric
      Dim switch115 As New Switch
      Dim equal116 As New Equal
      Dim incomingTag117 As New IncomingTag
      Dim incomingTag118 As New IncomingTag
      Dim incomingTag119 As New IncomingTag
      Dim internalConstantNumeric9 As New InternalConstantNumeric
      Dim switch120 As New Switch
      Dim equal121 As New Equal
      Dim incomingTag122 As New IncomingTag
      Dim incomingTag123 As New IncomingTag
      Dim incomingTag124 As New IncomingTag
      Dim internalConstantNumeric10 As New InternalConstantNumeric
      Dim switch125 As New Switch
      Dim equal126 As New Equal
      Dim incomingTag127 As New IncomingTag
      Dim incomingTag128 As New IncomingTag
      Dim incomingTag129 As New IncomingTag
      Dim internalConstantNumeric11 As New InternalConstantNumeric
      Dim switch130 As New Switch
      Dim equal131 As New Equal
      Dim incomingTag132 As New IncomingTag
      Dim incomingTag133 As New IncomingTag
      Dim incomingTag134 As New IncomingTag
      Dim internalConstantNumeric12 As New InternalConstantNumeric
      Dim switch135 As New Switch
      Dim equal136 As New Equal
      Dim incomingTag137 As New IncomingTag
      Dim incomingTag138 As New IncomingTag
      Dim incomingTag139 As New IncomingTag
      Dim internalConstantNumeric13 As New InternalConstantNumeric
      Dim switch140 As New Switch
      Dim equal141 As New Equal
      Dim incomingTag142 As New IncomingTag
      Dim incomingTag143 As New IncomingTag
      Dim incomingTag144 As New IncomingTag
      Dim internalConstantNumeric14 As New InternalConstantNumeric
      Dim switch145 As New Switch
      Dim equal146 As New Equal
      Dim incomingTag147 As New IncomingTag
      Dim incomingTag148 As New IncomingTag
      Dim incomingTag149 As New IncomingTag
      Dim internalConstantNumeric15 As New InternalConstantNumeric

      ' Input is optional and falls back to OptionalValue 0.0F. The DirectCast throws
      ' InvalidCastException if the port stored under "Input" is not an ExportedInputPort.
      Me.CreateExportedInput("Input", PortType.Numeric, New Point(12, 216))
      DirectCast(Me.InputPorts("Input"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
      DirectCast(Me.InputPorts("Input"), ExportedInputPort).OptionalValue = 0.0F
      Me.CreateExportedInput("Default", PortType.Numeric, New Point(12, 240))
      DirectCast(Me.InputPorts("Default"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Optional
      ' Default falls back to Single.NaN rather than 0, so an unconnected Default cannot be
      ' mistaken for a real zero reaching the Off ports.
      DirectCast(Me.InputPorts("Default"), ExportedInputPort).OptionalValue = Single.NaN
      ' Select sits at x=384, apart from Input and Default at x=12, on the same row as Input
      ' (y=216).
      Me.CreateExportedInput("Select", PortType.Numeric, New Point(384, 216))
      ' Select is the only mandatory exported input. Its OptionalValue is still set to 0.0F, the
      ' same as Input's.
      DirectCast(Me.InputPorts("Select"), ExportedInputPort).ConnectionType = ExportedInputConnectionType.Mandatory
      DirectCast(Me.InputPorts("Select"), ExportedInputPort).OptionalValue = 0.0F
      ' Outputs are spaced 96 apart vertically to match the stages, so Outputk is at y=324+96k.
      ' For example, Output9 is at 324+864=1188, the same y as equal146 in its stage.
      Me.CreateExportedOutput("Output0", PortType.Numeric, New Point(996, 324))
      Me.CreateExportedOutput("Output1", PortType.Numeric, New Point(996, 420))
      Me.CreateExportedOutput("Output2", PortType.Numeric, New Point(996, 516))
      Me.CreateExportedOutput("Output3", PortType.Numeric, New Point(996, 612))
      Me.CreateExportedOutput("Output4", PortType.Numeric, New Point(996, 708))
      Me.CreateExportedOutput("Output5", PortType.Numeric, New Point(996, 804))
      Me.CreateExportedOutput("Output6", PortType.Numeric, New Point(996, 900))
      Me.CreateExportedOutput("Output7", PortType.Numeric, New Point(996, 996))
      Me.CreateExportedOutput("Output8", PortType.Numeric, New Point(996, 1092))
      Me.CreateExportedOutput("Output9", PortType.Numeric, New Point(996, 1188))
      ' The title shows "SelectableSwitch", a display string separate from ProgrammaticName;
      ' changing one does not change the other.
      titleTextShape.Text = "SelectableSwitch"
      titleTextShape.BorderVisible = True
      titleTextShape.ForeColor = Color.FromArgb(255, 255, 255, 255)
      titleTextShape.BackColor = Color.FromArgb(255, 128, 128, 128)
      ' Parsing "0" as a FontStyle yields FontStyle.Regular, the enum's zero value. The same
      ' pattern is used for every label font below.
      titleTextShape.Font = New Font("Arial", 20.25!, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
      titleTextShape.Bounds = New Rectangle(12, 12, 1080, 34)
      documentationTitleTextShape.Text = "Documentation"
      documentationTitleTextShape.BorderVisible = True
      documentationTitleTextShape.ForeColor = Color.FromArgb(255, 255, 255, 255)
      documentationTitleTextShape.BackColor = Color.FromArgb(255, 169, 169, 169)
      documentationTitleTextShape.Font = New Font("Arial", 14.25!, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
      documentationTitleTextShape.Bounds = New Rectangle(12, 60, 1080, 24)
      ' The documentation text is one display string joined with Environment.NewLine. Nothing in
      ' the logic reads it.
      documentationTextShape.Text = "SelectableSwitch" & Environment.NewLine & "Created : 2017-03-03" & Environment.NewLine & System.Environment.NewLine & "This block acts as a big switch and allows to write at a desired location according to the position selected.  " & System.Environment.NewLine & "Both input and default values are parameted, and have default values of 0 and null for unlinked usage" & System.Environment.NewLine
      documentationTextShape.Font = New Font("Arial", 9.0!, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
      documentationTextShape.Bounds = New Rectangle(12, 84, 1080, 90)
      inputsTitleTextShape.Text = "Inputs"
      inputsTitleTextShape.BorderVisible = True
      inputsTitleTextShape.ForeColor = Color.FromArgb(255, 255, 255, 255)
      inputsTitleTextShape.BackColor = Color.FromArgb(255, 169, 169, 169)
      inputsTitleTextShape.Font = New Font("Arial", 14.25!, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
      inputsTitleTextShape.Bounds = New Rectangle(12, 180, 1080, 24)
      ' The outgoing tags sit in the Inputs band at y=216 and y=240, level with the exported input
      ' ports that feed them.
      outgoingTagInput.TagName = "Input"
      outgoingTagInput.Bounds = New Rectangle(180, 216, 96, 12)
      outgoingTagSelect.TagName = "Select"
      outgoingTagSelect.Bounds = New Rectangle(552, 216, 96, 12)
      outgoingTagDefault.TagName = "Default"
      outgoingTagDefault.Bounds = New Rectangle(180, 240, 96, 12)
      logicTitleTextShape.Text = "Logic"
      logicTitleTextShape.BorderVisible = True
      logicTitleTextShape.ForeColor = Color.FromArgb(255, 255, 255, 255)
      logicTitleTextShape.BackColor = Color.FromArgb(255, 169, 169, 169)
      logicTitleTextShape.Font = New Font("Arial", 14.25!, CType([Enum].Parse(GetType(FontStyle), "0"), FontStyle))
      logicTitleTextShape.Bounds = New Rectangle(12, 264, 1080, 24)
      ' Stage 0 layout: the Switch is at x=660, the Equal at x=264, the Input and Default tags at
      ' x=468, and the Select tag and constant at x=12. Each later stage repeats these x positions
      ' 96 lower.
      switch98.Bounds = New Rectangle(660, 300, 96, 72)
      equal99.Bounds = New Rectangle(264, 324, 120, 60)
      ' Incoming tag names must equal the outgoing TagName strings above ("Input", "Default",
      ' "Select"). The stages have no other link to the exported inputs.
      incomingTag100.TagName = "Input"
      incomingTag100.Bounds = New Rectangle(468, 324, 96, 12)
      incomingTag101.TagName = "Default"
      incomingTag101.Bounds = New Rectangle(468, 336, 96, 12)
      incomingTag102.TagName = "Select"
      incomingTag102.Bounds = New Rectangle(12, 348, 96, 12)
      ' Only Bounds is set on this constant; see its declaration for why stage 0 differs from the
      ' others.
      internalConstantNumeric6.Bounds = New Rectangle(12, 360, 96, 12)
      switch105.Bounds = New Rectangle(660, 396, 96, 72)
      equal106.Bounds = New Rectangle(264, 420, 120, 60)
      incomingTag107.TagName = "Input"
      incomingTag107.Bounds = New Rectangle(468, 420, 96, 12)
      incomingTag108.TagName = "Default"
      incomingTag108.Bounds = New Rectangle(468, 432, 96, 12)
      incomingTag109.TagName = "Select"
      incomingTag109.Bounds = New Rectangle(12, 444, 96, 12)
      ' Stage k's constant is k: 1.0 here for Output1, rising by 1.0 per stage up to 9.0 for
      ' Output9.
      internalConstantNumeric7.SingleValue = 1.0F
      internalConstantNumeric7.Bounds = New Rectangle(12, 456, 96, 12)
      switch110.Bounds = New Rectangle(660, 492, 96, 72)
      equal111.Bounds = New Rectangle(264, 516, 120, 60)
      incomingTag112.TagName = "Input"
      incomingTag112.Bounds = New Rectangle(468, 516, 96, 12)
      incomingTag113.TagName = "Default"
      incomingTag113.Bounds = New Rectangle(468, 528, 96, 12)
      incomingTag114.TagName = "Select"
      incomingTag114.Bounds = New Rectangle(12, 540, 96, 12)
      internalConstantNumeric8.SingleValue = 2.0F
      internalConstantNumeric8.Bounds = New Rectangle(12, 552, 96, 12)
      switch115.Bounds = New Rectangle(660, 588, 96, 72)
      equal116.Bounds = New Rectangle(264, 612, 120, 60)
      incomingTag117.TagName = "Input"
      incomingTag117.Bounds = New Rectangle(468, 612, 96, 12)
      incomingTag118.TagName = "Default"
      incomingTag118.Bounds = New Rectangle(468, 624, 96, 12)
      incomingTag119.TagName = "Select"
      incomingTag119.Bounds = New Rectangle(12, 636, 96, 12)
      internalConstantNumeric9.SingleValue = 3.0F
      internalConstantNumeric9.Bounds = New Rectangle(12, 648, 96, 12)
      switch120.Bounds = New Rectangle(660, 684, 96, 72)
      equal121.Bounds = New Rectangle(264, 708, 120, 60)
      incomingTag122.TagName = "Input"
      incomingTag122.Bounds = New Rectangle(468, 708, 96, 12)
      incomingTag123.TagName = "Default"
      incomingTag123.Bounds = New Rectangle(468, 720, 96, 12)
      incomingTag124.TagName = "Select"
      incomingTag124.Bounds = New Rectangle(12, 732, 96, 12)
      internalConstantNumeric10.SingleValue = 4.0F
      internalConstantNumeric10.Bounds = New Rectangle(12, 744, 96, 12)
      switch125.Bounds = New Rectangle(660, 780, 96, 72)
      equal126.Bounds = New Rectangle(264, 804, 120, 60)
      incomingTag127.TagName = "Input"
      incomingTag127.Bounds = New Rectangle(468, 804, 96, 12)
      incomingTag128.TagName = "Default"
      incomingTag128.Bounds = New Rectangle(468, 816, 96, 12)
      incomingTag129.TagName = "Select"
      incomingTag129.Bounds = New Rectangle(12, 828, 96, 12)
      internalConstantNumeric11.SingleValue = 5.0F
      internalConstantNumeric11.Bounds = New Rectangle(12, 840, 96, 12)
      switch130.Bounds = New Rectangle(660, 876, 96, 72)
      equal131.Bounds = New Rectangle(264, 900, 120, 60)
      incomingTag132.TagName = "Input"
      incomingTag132.Bounds = New Rectangle(468, 900, 96, 12)
      incomingTag133.TagName = "Default"
      incomingTag133.Bounds = New Rectangle(468, 912, 96, 12)
      incomingTag134.TagName = "Select"
      incomingTag134.Bounds = New Rectangle(12, 924, 96, 12)
      internalConstantNumeric12.SingleValue = 6.0F
      internalConstantNumeric12.Bounds = New Rectangle(12, 936, 96, 12)
      switch135.Bounds = New Rectangle(660, 972, 96, 72)
      equal136.Bounds = New Rectangle(264, 996, 120, 60)
      incomingTag137.TagName = "Input"
      incomingTag137.Bounds = New Rectangle(468, 996, 96, 12)
      incomingTag138.TagName = "Default"
      incomingTag138.Bounds = New Rectangle(468, 1008, 96, 12)
      incomingTag139.TagName = "Select"
      incomingTag139.Bounds = New Rectangle(12, 1020, 96, 12)
      internalConstantNumeric13.SingleValue = 7.0F
      internalConstantNumeric13.Bounds = New Rectangle(12, 1032, 96, 12)
      switch140.Bounds = New Rectangle(660, 1068, 96, 72)
      equal141.Bounds = New Rectangle(264, 1092, 120, 60)
      incomingTag142.TagName = "Input"
      incomingTag142.Bounds = New Rectangle(468, 1092, 96, 12)
      incomingTag143.TagName = "Default"
      incomingTag143.Bounds = New Rectangle(468, 1104, 96, 12)
      incomingTag144.TagName = "Select"
      incomingTag144.Bounds = New Rectangle(12, 1116, 96, 12)
      internalConstantNumeric14.SingleValue = 8.0F
      internalConstantNumeric14.Bounds = New Rectangle(12, 1128, 96, 12)
      switch145.Bounds = New Rectangle(660, 1164, 96, 72)
      equal146.Bounds = New Rectangle(264, 1188, 120, 60)
      incomingTag147.TagName = "Input"
      incomingTag147.Bounds = New Rectangle(468, 1188, 96, 12)
      incomingTag148.TagName = "Default"
      incomingTag148.Bounds = New Rectangle(468, 1200, 96, 12)
      incomingTag149.TagName = "Select"
      incomingTag149.Bounds = New Rectangle(12, 1212, 96, 12)
      ' This is the last stage's constant, 9.0, which pairs with Output9. The bounds end at
      ' y=1236, inside the 1260 page height.
      internalConstantNumeric15.SingleValue = 9.0F
      internalConstantNumeric15.Bounds = New Rectangle(12, 1224, 96, 12)
      ' All 68 shapes declared above (8 labels and tags, plus 6 per stage for 10 stages) are added
      ' exactly once, in declaration order, before any link is made.
      Me.Shapes.Add(titleTextShape)
      Me.Shapes.Add(documentationTitleTextShape)
      Me.Shapes.Add(documentationTextShape)
      Me.Shapes.Add(inputsTitleTextShape)
      Me.Shapes.Add(outgoingTagInput)
      Me.Shapes.Add(outgoingTagSelect)
      Me.Shapes.Add(outgoingTagDefault)
      Me.Shapes.Add(logicTitleTextShape)
      ' From here on, each stage adds its six shapes in a fixed order: switch, equal, Input tag,
      ' Default tag, Select tag, constant.
      Me.Shapes.Add(switch98)
      Me.Shapes.Add(equal99)
      Me.Shapes.Add(incomingTag100)
      Me.Shapes.Add(incomingTag101)
      Me.Shapes.Add(incomingTag102)
      Me.Shapes.Add(internalConstantNumeric6)
      Me.Shapes.Add(switch105)
      Me.Shapes.Add(equal106)
      Me.Shapes.Add(incomingTag107)
      Me.Shapes.Add(incomingTag108)
      Me.Shapes.Add(incomingTag109)
      Me.Shapes.Add(internalConstantNumeric7)
      Me.Shapes.Add(switch110)
      Me.Shapes.Add(equal111)
      Me.Shapes.Add(incomingTag112)
      Me.Shapes.Add(incomingTag113)
      Me.Shapes.Add(incomingTag114)
      Me.Shapes.Add(internalConstantNumeric8)
      Me.Shapes.Add(switch115)
      Me.Shapes.Add(equal116)
      Me.Shapes.Add(incomingTag117)
      Me.Shapes.Add(incomingTag118)
      Me.Shapes.Add(incomingTag119)
      Me.Shapes.Add(internalConstantNumeric9)
      Me.Shapes.Add(switch120)
      Me.Shapes.Add(equal121)
      Me.Shapes.Add(incomingTag122)
      Me.Shapes.Add(incomingTag123)
      Me.Shapes.Add(incomingTag124)
      Me.Shapes.Add(internalConstantNumeric10)
      Me.Shapes.Add(switch125)
      Me.Shapes.Add(equal126)
      Me.Shapes.Add(incomingTag127)
      Me.Shapes.Add(incomingTag128)
      Me.Shapes.Add(incomingTag129)
      Me.Shapes.Add(internalConstantNumeric11)
      Me.Shapes.Add(switch130)
      Me.Shapes.Add(equal131)
      Me.Shapes.Add(incomingTag132)
      Me.Shapes.Add(incomingTag133)
      Me.Shapes.Add(incomingTag134)
      Me.Shapes.Add(internalConstantNumeric12)
      Me.Shapes.Add(switch135)
      Me.Shapes.Add(equal136)
      Me.Shapes.Add(incomingTag137)
      Me.Shapes.Add(incomingTag138)
      Me.Shapes.Add(incomingTag139)
      Me.Shapes.Add(internalConstantNumeric13)
      Me.Shapes.Add(switch140)
      Me.Shapes.Add(equal141)
      Me.Shapes.Add(incomingTag142)
      Me.Shapes.Add(incomingTag143)
      Me.Shapes.Add(incomingTag144)
      Me.Shapes.Add(internalConstantNumeric14)
      Me.Shapes.Add(switch145)
      Me.Shapes.Add(equal146)
      Me.Shapes.Add(incomingTag147)
      Me.Shapes.Add(incomingTag148)
      Me.Shapes.Add(incomingTag149)
      Me.Shapes.Add(internalConstantNumeric15)
      ' Stage 0 wiring, repeated for every stage: the switch output drives the exported Output0,
      ' and the Equal result drives the switch's Select port. The Input tag feeds On and the
      ' Default tag feeds Off, while Equal takes the Select tag on Input1 and the stage constant
      ' on Input2.
      Block.CreateLink(switch98.OutputPorts("Output"), Me.OutputPorts("Output0"))
      Block.CreateLink(equal99.OutputPorts("Output"), switch98.InputPorts("Select"))
      Block.CreateLink(incomingTag100.OutputPorts("Output"), switch98.InputPorts("On"))
      Block.CreateLink(incomingTag101.OutputPorts("Output"), switch98.InputPorts("Off"))
      Block.CreateLink(incomingTag102.OutputPorts("Output"), equal99.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric6.OutputPorts("Output"), equal99.InputPorts("Input2"))
      ' Stage 1 follows the same pattern with switch105, equal106 and constant 1.0, targeting
      ' Output1. The groups below continue up to Output9.
      Block.CreateLink(switch105.OutputPorts("Output"), Me.OutputPorts("Output1"))
      Block.CreateLink(equal106.OutputPorts("Output"), switch105.InputPorts("Select"))
      Block.CreateLink(incomingTag107.OutputPorts("Output"), switch105.InputPorts("On"))
      Block.CreateLink(incomingTag108.OutputPorts("Output"), switch105.InputPorts("Off"))
      Block.CreateLink(incomingTag109.OutputPorts("Output"), equal106.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric7.OutputPorts("Output"), equal106.InputPorts("Input2"))
      Block.CreateLink(switch110.OutputPorts("Output"), Me.OutputPorts("Output2"))
      Block.CreateLink(equal111.OutputPorts("Output"), switch110.InputPorts("Select"))
      Block.CreateLink(incomingTag112.OutputPorts("Output"), switch110.InputPorts("On"))
      Block.CreateLink(incomingTag113.OutputPorts("Output"), switch110.InputPorts("Off"))
      Block.CreateLink(incomingTag114.OutputPorts("Output"), equal111.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric8.OutputPorts("Output"), equal111.InputPorts("Input2"))
      Block.CreateLink(switch115.OutputPorts("Output"), Me.OutputPorts("Output3"))
      ' Example with Select = 3: every Equal receives 3, but only equal116 is paired with constant
      ' 3.0. That Equal drives switch115, whose output is Output3.
      Block.CreateLink(equal116.OutputPorts("Output"), switch115.InputPorts("Select"))
      Block.CreateLink(incomingTag117.OutputPorts("Output"), switch115.InputPorts("On"))
      Block.CreateLink(incomingTag118.OutputPorts("Output"), switch115.InputPorts("Off"))
      Block.CreateLink(incomingTag119.OutputPorts("Output"), equal116.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric9.OutputPorts("Output"), equal116.InputPorts("Input2"))
      Block.CreateLink(switch120.OutputPorts("Output"), Me.OutputPorts("Output4"))
      Block.CreateLink(equal121.OutputPorts("Output"), switch120.InputPorts("Select"))
      Block.CreateLink(incomingTag122.OutputPorts("Output"), switch120.InputPorts("On"))
      Block.CreateLink(incomingTag123.OutputPorts("Output"), switch120.InputPorts("Off"))
      Block.CreateLink(incomingTag124.OutputPorts("Output"), equal121.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric10.OutputPorts("Output"), equal121.InputPorts("Input2"))
      Block.CreateLink(switch125.OutputPorts("Output"), Me.OutputPorts("Output5"))
      Block.CreateLink(equal126.OutputPorts("Output"), switch125.InputPorts("Select"))
      Block.CreateLink(incomingTag127.OutputPorts("Output"), switch125.InputPorts("On"))
      Block.CreateLink(incomingTag128.OutputPorts("Output"), switch125.InputPorts("Off"))
      Block.CreateLink(incomingTag129.OutputPorts("Output"), equal126.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric11.OutputPorts("Output"), equal126.InputPorts("Input2"))
      Block.CreateLink(switch130.OutputPorts("Output"), Me.OutputPorts("Output6"))
      Block.CreateLink(equal131.OutputPorts("Output"), switch130.InputPorts("Select"))
      Block.CreateLink(incomingTag132.OutputPorts("Output"), switch130.InputPorts("On"))
      Block.CreateLink(incomingTag133.OutputPorts("Output"), switch130.InputPorts("Off"))
      Block.CreateLink(incomingTag134.OutputPorts("Output"), equal131.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric12.OutputPorts("Output"), equal131.InputPorts("Input2"))
      Block.CreateLink(switch135.OutputPorts("Output"), Me.OutputPorts("Output7"))
      Block.CreateLink(equal136.OutputPorts("Output"), switch135.InputPorts("Select"))
      Block.CreateLink(incomingTag137.OutputPorts("Output"), switch135.InputPorts("On"))
      Block.CreateLink(incomingTag138.OutputPorts("Output"), switch135.InputPorts("Off"))
      Block.CreateLink(incomingTag139.OutputPorts("Output"), equal136.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric13.OutputPorts("Output"), equal136.InputPorts("Input2"))
      Block.CreateLink(switch140.OutputPorts("Output"), Me.OutputPorts("Output8"))
      Block.CreateLink(equal141.OutputPorts("Output"), switch140.InputPorts("Select"))
      Block.CreateLink(incomingTag142.OutputPorts("Output"), switch140.InputPorts("On"))
      Block.CreateLink(incomingTag143.OutputPorts("Output"), switch140.InputPorts("Off"))
      Block.CreateLink(incomingTag144.OutputPorts("Output"), equal141.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric14.OutputPorts("Output"), equal141.InputPorts("Input2"))
      ' The last stage is Output9, fed by switch145 and gated by comparing Select with 9.0.
      Block.CreateLink(switch145.OutputPorts("Output"), Me.OutputPorts("Output9"))
      Block.CreateLink(equal146.OutputPorts("Output"), switch145.InputPorts("Select"))
      Block.CreateLink(incomingTag147.OutputPorts("Output"), switch145.InputPorts("On"))
      Block.CreateLink(incomingTag148.OutputPorts("Output"), switch145.InputPorts("Off"))
      Block.CreateLink(incomingTag149.OutputPorts("Output"), equal146.InputPorts("Input1"))
      Block.CreateLink(internalConstantNumeric15.OutputPorts("Output"), equal146.InputPorts("Input2"))
      ' These three links are the only ones leaving the exported inputs. The stages receive the
      ' values through the incoming tags of the same names.
      Block.CreateLink(Me.InputPorts("Input"), outgoingTagInput.InputPorts("Input"))
      Block.CreateLink(Me.InputPorts("Default"), outgoingTagDefault.InputPorts("Input"))
      Block.CreateLink(Me.InputPorts("Select"), outgoingTagSelect.InputPorts("Input"))
      ' Default is hidden after it is linked, but the port still exists. Its value still reaches
      ' every stage's Off input through the Default tags.
      Me.InputPorts("Default").Visible = False
    End Sub

    ''' <summary>
    ''' A new Selector already has the full inner diagram and a width of 160 from its constructor.
    ''' CopyShapeProperties then copies this instance's shape properties onto it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim retval As New Selector
      Call CopyShapeProperties(retval)
      Return retval
    End Function

#End Region 'Overriden properties
  End Class

End Namespace
