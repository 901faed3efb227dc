' Builds a count-down block out of smaller logic blocks. It detects edges on Input, subtracts one
' from a fed-back count on each chosen edge, and reloads StartPoint on Reset or when the count
' drops to a threshold, signalling UnderFlow at that point. CreateBlocks wires the whole diagram
' and keeps references to two internal constants. AssignConstantValues sets those constants from
' CountType, both at build time and whenever that property changes. The switch output is tied to
' the persistent-value resource, so Persist decides whether the count is kept.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Interfaces

Namespace Shapes.Blocks
  <Serializable()>
  <ContextualHelp(103)>
  Public Class CountDown
    Inherits CompositeBlock
    Implements ISelfResourceManageable
    Implements IPersistentValue

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Count Down"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("CountDown")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.General
      End Get
    End Property

    ''' <summary>
    ''' Persistence is stored as the Enabled flag of the PersistentValueIndex resource property, not
    ''' in a field of its own.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DefaultValue(False)> <CompilationTrigger()> _
    Public Property Persist() As Boolean Implements IPersistentValue.Persist
      Get
        Return PersistentValueIndexProperty.Enabled
      End Get
      Set(ByVal value As Boolean)
        PersistentValueIndexProperty.Enabled = value
      End Set
    End Property

    ''' <summary>
    ''' Marked NonSerialized, so a deserialized instance does not carry this value from the stream.
    ''' </summary>
    <System.NonSerialized()> _
    Private m_ResourceManagementEnabled As Boolean = True
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty
      Get
        Return CType(Me.Properties("PersistentValueIndex"), LimitedResourceProperty)
      End Get
    End Property
    ''' <summary>
    ''' Reads the resource index that CreateBlocks links to the switch output for persistence.
    ''' </summary>
    Private ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
      Get
        Return CInt(Me.PersistentValueIndexProperty.Value)
      End Get
    End Property
    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return Me.m_ResourceManagementEnabled
      End Get
      Set(ByVal Value As Boolean)
        Me.m_ResourceManagementEnabled = Value
      End Set
    End Property

    ''' <summary>
    ''' Stored as an integer in CountTypeProperty and cast back to the enum on read, so any integer
    ''' in the property maps to a CountTypes value.
    ''' </summary>
    <DCDescription("CountDown_CountType_DescriptionAttribute"),  _
    DCCategory("General_CategoryAttribute_Design"), System.ComponentModel.DefaultValue(GetType(CountTypes), "RisingEdge")> _
    Public Property CountType As CountTypes
      Get
        Return CType(Me.CountTypeProperty.Value, CountTypes)
      End Get
      Set(ByVal Value As CountTypes)
        CountTypeProperty.Value = CInt(Value)
      End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CountTypeProperty() As IntegerProperty
      Get
        Return CType(Me.Properties("CountType"), IntegerProperty)
      End Get
    End Property

    ''' <summary>
    ''' Builds the inner diagram on every construction, including deserialization, because the
    ''' constant references it keeps are NonSerialized and must be rebuilt.
    ''' </summary>
    Public Sub CreateBlocks()
      Me.PageSize = New System.Drawing.Size(1100, 850)
      Dim s As New SimpleCompositeBlock
      Dim and3 As New [And]()
      Dim const_count_type_1 As New InternalConstantNumeric
      m_InternalConstant = const_count_type_1
      Dim or6 As New [Or]()
      Dim xor1 As New [Xor]
      Dim const_count_type_2 As New InternalConstantNumeric
      m_InternalConstant1 = const_count_type_2
      Dim switch3 As New Switch
      ' The switch output is the running count, so this is the value the persistent resource
      ' keeps.
      Me.PersistentValueIndexProperty.LinkToPortForPersistence(switch3.OutputPorts(0))
      Dim const_75 As New InternalConstantNumeric()
      Dim or8 As New [Or]()
      Dim less_or_equal1 As New LessOrEqual()
      Dim sub5 As New [Subtract]()
      Dim And1 As New [And]()
      Dim not2 As New [Not]()
      Dim s2 As New SimpleCompositeBlock
      Dim text_9 As New TextShape()

      ' Exported ports of this block: Input is counted, StartPoint is the reload value, and Reset
      ' forces a reload.
      CreateExportedInput("Input", PortType.Numeric, New Drawing.Point(24, 276))
      CreateExportedInput("StartPoint", PortType.Numeric, New Drawing.Point(24, 204))
      CreateExportedInput("Reset", PortType.Numeric, New Drawing.Point(24, 444))
      CreateExportedOutput("Output", PortType.Numeric, New Drawing.Point(1008, 204))
      CreateExportedOutput("UnderFlow", PortType.Numeric, New Drawing.Point(1008, 540))

      ' s is an edge detector: Next feeds Input back into LastIn, and an inner Xor compares the
      ' two.
      s.CreateExportedInput("Input", PortType.Numeric, New Drawing.Point(144, 216))
      s.CreateExportedInput("LastIn", PortType.Numeric, New Drawing.Point(144, 228))
      s.CreateExportedOutput("Output", PortType.Numeric, New Drawing.Point(396, 216))
      s.CreateExportedOutput("Next", PortType.Numeric, New Drawing.Point(252, 264))

      ' s2 makes a one-time startup flag through the FbOut to FbIn feedback loop built further
      ' down.
      s2.CreateExportedInput("FbIn", PortType.Numeric, New Drawing.Point(12, 72))
      s2.CreateExportedOutput("Output", PortType.Numeric, New Drawing.Point(204, 72))
      s2.CreateExportedOutput("FbOut", PortType.Numeric, New Drawing.Point(204, 120))

      Block.CreateLink(s.OutputPorts("Next"), s.InputPorts("LastIn"))
      Block.CreateLink(s.OutputPorts("Output"), and3.InputPorts("Input2"))
      ' Each detected edge (and3 = 1) is subtracted from the current count in sub5. For example, a
      ' count of 5 with an edge gives 4, and without an edge it stays 5.
      Block.CreateLink(and3.OutputPorts("Output"), sub5.InputPorts("Input2"))
      ' Edge selection: xor1 gives Input itself when const_count_type_2 is 0 and the inverse of
      ' Input when it is 1, so it is 1 when Input sits at the level being counted. or6 lets
      ' const_count_type_1 = 1 pass every change, which is how both edges are counted.
      Block.CreateLink(const_count_type_1.OutputPorts("Output"), or6.InputPorts("Input2"))
      Block.CreateLink(or6.OutputPorts("Output"), and3.InputPorts("Input1"))
      Block.CreateLink(xor1.OutputPorts("Output"), or6.InputPorts("Input1"))
      Block.CreateLink(const_count_type_2.OutputPorts("Output"), xor1.InputPorts("Input1"))
      Block.CreateLink(switch3.OutputPorts("Output"), OutputPorts("Output"))
      ' The switch output feeds sub5, and sub5 feeds the switch's Off input, closing the loop that
      ' holds the count from one pass to the next.
      Block.CreateLink(switch3.OutputPorts("Output"), sub5.InputPorts("Input1"))
      Block.CreateLink(const_75.OutputPorts("Output"), less_or_equal1.InputPorts("Input2"))
      ' The switch loads StartPoint when Reset is on or when the decremented value is at or below
      ' const_75. Otherwise it takes the decremented value.
      Block.CreateLink(or8.OutputPorts("Output"), switch3.InputPorts("Select"))
      Block.CreateLink(less_or_equal1.OutputPorts("Output"), or8.InputPorts("Input2"))
      Block.CreateLink(less_or_equal1.OutputPorts("Output"), And1.InputPorts("Input1"))
      Block.CreateLink(sub5.OutputPorts("Output"), less_or_equal1.InputPorts("Input1"))
      Block.CreateLink(sub5.OutputPorts("Output"), switch3.InputPorts("Off"))
      ' UnderFlow is the threshold comparison gated by the startup flag, so it cannot turn on
      ' during the first pass.
      Block.CreateLink(And1.OutputPorts("Output"), OutputPorts("UnderFlow"))
      Block.CreateLink(not2.OutputPorts("Output"), And1.InputPorts("Input2"))
      Block.CreateLink(s2.OutputPorts("FbOut"), s2.InputPorts("FbIn"))
      Block.CreateLink(s2.OutputPorts("Output"), not2.InputPorts("Input"))
      Block.CreateLink(InputPorts("Input"), s.InputPorts("Input"))
      Block.CreateLink(InputPorts("Input"), xor1.InputPorts("Input2"))
      Block.CreateLink(InputPorts("StartPoint"), switch3.InputPorts("On"))
      Block.CreateLink(InputPorts("Reset"), or8.InputPorts("Input1"))


      s.PageSize = New Drawing.Size(1100, 850)
      s.Bounds = New Drawing.Rectangle(120, 348, 132, 60)
      and3.Bounds = New Drawing.Rectangle(408, 336, 84, 60)
      ' Starts at 0 and is reassigned from CountType by AssignConstantValues at the end of
      ' CreateBlocks.
      const_count_type_1.SingleValue = 0.0R
      ' Property metadata kept on the constant. Its condition sets the value to 1 only for the
      ' Both count type, matching AssignConstantValues.
      const_count_type_1.Description = _
      ("Prop:Name=CountType;" & Environment.NewLine & _
        "DefaultValue=RisingEdge;" & Environment.NewLine & _
          "Description=Selection on whether to count on rising edge, falling edge, or both.;" & Environment.NewLine & _
            "Browsable=True;" & Environment.NewLine & _
             "DataType=Enum:CountTypes(RisingEdge:0, FallingEdge:1, BothEdge:2);" & Environment.NewLine & _
              "LinkType=Conditional;" & Environment.NewLine & "Condition=" & Environment.NewLine & _
              "If Me.CountType = CountTypes.Both Then" & Environment.NewLine & _
              "<varName>.Value = 1" & Environment.NewLine & "Else" & Environment.NewLine & _
              "<varName>.Value = 0" & Environment.NewLine & "End If")
      const_count_type_1.Bounds = New Drawing.Rectangle(204, 312, 48, 12)
      or6.Bounds = New Drawing.Rectangle(288, 240, 84, 60)
      xor1.Bounds = New Drawing.Rectangle(168, 240, 84, 60)
      ' The same metadata pattern as above, with a condition that sets 1 for falling-edge
      ' counting.
      const_count_type_2.Description = _
      ("Prop:Name=CountType;" & Environment.NewLine & _
        "DefaultValue=RisingEdge;" & Environment.NewLine & _
          "Description=Selection on whether to count on rising edge, falling edge, or both.;" & Environment.NewLine & _
            "Browsable=True;" & Environment.NewLine & _
             "DataType=Enum:CountTypes(RisingEdge:0, FallingEdge:1, BothEdge:2);" & Environment.NewLine & _
              "LinkType=Conditional;" & Environment.NewLine & "Condition=" & Environment.NewLine & _
              "If Me.CountEdge = CountTypes.FallingEdge Then" & Environment.NewLine & _
              "<varName>.Value = 1" & Environment.NewLine & "Else" & Environment.NewLine & _
              "<varName>.Value = 0" & Environment.NewLine & "End If")
      const_count_type_2.Bounds = New Drawing.Rectangle(96, 264, 48, 12)
      switch3.Bounds = New Drawing.Rectangle(900, 180, 84, 72)
      const_75.Bounds = New Drawing.Rectangle(576, 552, 48, 12)
      or8.Bounds = New Drawing.Rectangle(780, 420, 84, 60)
      less_or_equal1.Bounds = New Drawing.Rectangle(648, 516, 96, 60)
      sub5.Bounds = New Drawing.Rectangle(528, 216, 84, 60)
      And1.Bounds = New Drawing.Rectangle(780, 516, 84, 60)
      not2.Bounds = New Drawing.Rectangle(648, 612, 96, 48)
      s2.PageSize = New Drawing.Size(1100, 850)
      s2.Bounds = New Drawing.Rectangle(492, 612, 96, 60)
      text_9.Text = "Prevent the UnderFlow to be ON at startup." & Environment.NewLine & _
       "The Startup block is not used because if the" & Environment.NewLine & _
       "block is used inside a conditional block," & Environment.NewLine & _
       "the startup block will always output 0 the the " & Environment.NewLine & "conditional block is not called on the first loop."
      text_9.Bounds = New Drawing.Rectangle(252, 612, 216, 60)

      Me.Shapes.Add(s)
      Me.Shapes.Add(and3)
      Me.Shapes.Add(const_count_type_1)
      Me.Shapes.Add(or6)
      Me.Shapes.Add(xor1)
      Me.Shapes.Add(const_count_type_2)
      Me.Shapes.Add(switch3)
      Me.Shapes.Add(const_75)
      Me.Shapes.Add(or8)
      Me.Shapes.Add(less_or_equal1)
      Me.Shapes.Add(sub5)
      Me.Shapes.Add(And1)
      Me.Shapes.Add(not2)
      Me.Shapes.Add(s2)
      Me.Shapes.Add(text_9)

      ' Inside s, xor3 gives 1 whenever Input differs from the value fed back through LastIn, so
      ' s.Output flags any change of Input.
      Dim xor3 As New [Xor]
      Block.CreateLink(xor3.OutputPorts("Output"), s.OutputPorts("Output"))
      Block.CreateLink(s.InputPorts("Input"), xor3.InputPorts("Input1"))
      Block.CreateLink(s.InputPorts("Input"), s.OutputPorts("Next"))
      Block.CreateLink(s.InputPorts("LastIn"), xor3.InputPorts("Input2"))
      xor3.Bounds = New Drawing.Rectangle(252, 192, 96, 60)
      s.Shapes.Add(xor3)


      ' Inside s2, the constant 1 goes out on FbOut and returns on FbIn, and Not1 inverts it.
      ' According to the diagram's note, this yields a flag that differs only on the first loop,
      ' unlike a Startup block inside a conditional block.
      Dim const_19 As New InternalConstantNumeric()
      Dim Not1 As New [Not]()
      Block.CreateLink(const_19.OutputPorts("Output"), s2.OutputPorts("FbOut"))
      Block.CreateLink(Not1.OutputPorts("Output"), s2.OutputPorts("Output"))
      Block.CreateLink(s2.InputPorts("FbIn"), Not1.InputPorts("Input"))


      const_19.SingleValue = 1.0R
      const_19.Bounds = New Drawing.Rectangle(132, 120, 48, 12)
      Not1.Bounds = New Drawing.Rectangle(84, 48, 96, 48)
      s2.Shapes.Add(const_19)
      s2.Shapes.Add(Not1)

      ' Must run after both constants exist, because the field assignments above are what it
      ' reads.
      AssignConstantValues()

    End Sub

    ''' <summary>
    ''' Builds the diagram and then sets the width.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      CreateBlocks()
      Me.Width = 120
    End Sub
    ''' <summary>
    ''' Deserialization restores the base state and then rebuilds the inner blocks. The width is not
    ''' set here.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      CreateBlocks()
    End Sub

    ''' <summary>
    ''' Registers the two properties that the accessors above look up by name. A different name
    ''' would make those casts return Nothing.
    ''' </summary>
    Protected Overrides Sub CreateProperties()
      Me.Properties.Add(New IntegerProperty("CountType", 1, 1))
      Me.Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(Configuration.PersistentValueResource), False, True))
    End Sub

    <System.NonSerialized()> _
    Private m_InternalConstant As InternalConstantNumeric
    <System.NonSerialized()> _
    Private m_InternalConstant1 As InternalConstantNumeric
    ''' <summary>
    ''' Sets the two edge-selection constants from CountType. RisingEdge leaves both at 0, so only
    ''' rises are counted. FallingEdge sets the second to 1, inverting the level test. Both sets the
    ''' first to 1, so any change counts.
    ''' </summary>
    Private Sub AssignConstantValues()
      ' Returns early when CreateBlocks has not yet stored the constants, for example when a
      ' property change arrives before the diagram exists.
      If Me.m_InternalConstant Is Nothing Then Exit Sub
      If Me.CountType = CountTypes.Both Then
        Me.m_InternalConstant.SingleValue = 1.0
      Else
        Me.m_InternalConstant.SingleValue = 0.0
      End If

      If Me.CountType = CountTypes.FallingEdge Then
        Me.m_InternalConstant1.SingleValue = 1.0
      Else
        Me.m_InternalConstant1.SingleValue = 0.0
      End If

    End Sub
    ''' <summary>
    ''' The new instance builds its own diagram in its constructor. Shape properties are then copied
    ''' over it, and Persist is copied separately.
    ''' </summary>
    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
      Dim clonedShape As New CountDown()
      Me.CopyShapeProperties(clonedShape)
      clonedShape.Persist = Me.Persist
      Return clonedShape
    End Function
    ''' <summary>
    ''' Any change to CountType re-derives the inner constants before the base class handles the
    ''' change, so the diagram follows the property.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
      If Object.ReferenceEquals(prop, Me.CountTypeProperty) Then
        Me.AssignConstantValues()
      End If
      MyBase.OnPropertyChanged(prop, oldValue, newValue)
    End Sub
  End Class
End Namespace
