' Defines a Math-category block with one numeric input and one numeric output. It holds the
' settings for a unit conversion: a multiplier, a divider, an offset and an OffsetProcessing
' choice. Each public setting is a typed wrapper over a named entry in Properties, and
' CreateProperties creates those entries with defaults matching the DefaultValue attributes. The
' Browsable(False) accessors expose the raw property objects. Both constructors rebuild the ports,
' but only new instances get a designer width.
Imports System.ComponentModel

Imports Braretix.Shared

Namespace Shapes.Blocks
  <Serializable()> _
  <SinglePlatformRequirement("Debug")> _
  Public Class Conversion
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "Unit Conversion"
      End Get
    End Property

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Math
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property MultiplierProperty() As SingleProperty
      Get
        Return DirectCast(Properties("Multiplier"), SingleProperty)
      End Get
    End Property

    <DCDescription("Conversion_Multiplier_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <DefaultValue(1.0)> _
    Public Property Multiplier() As Double
      Get
        Return MultiplierProperty.Value
      End Get
      Set(ByVal value As Double)
        MultiplierProperty.Value = value
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property DividerProperty() As SingleProperty
      Get
        Return DirectCast(Properties("Divider"), SingleProperty)
      End Get
    End Property

    <DCDescription("Conversion_Divider_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <DefaultValue(1.0)> _
    Public Property Divider() As Double
      Get
        Return DividerProperty.Value
      End Get
      Set(ByVal value As Double)
        ' Only an exact zero is rejected. The exception is thrown before the store, so the
        ' previous divider stays in place. Any nonzero value, including a negative or very small
        ' one, is accepted.
        If value = 0 Then
          Throw New ArgumentException(My.Resources.Model_Strings.Conversion_Divider_DifferentThanZero)
        End If
        DividerProperty.Value = value
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OffsetProperty() As SingleProperty
      Get
        Return DirectCast(Properties("Offset"), SingleProperty)
      End Get
    End Property

    <DCDescription("Conversion_Offset_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <DefaultValue(0.0)> _
    Public Property Offset() As Double
      Get
        Return OffsetProperty.Value
      End Get
      Set(ByVal value As Double)
        OffsetProperty.Value = value
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OffsetProcessingProperty() As IntegerProperty
      Get
        Return DirectCast(Properties("OffsetProcessing"), IntegerProperty)
      End Get
    End Property

    <DCDescription("Conversion_OffsetProcessing_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <DefaultValue(GetType(OffsetProcessing), "After")> _
    Public Property OffsetProcessing() As OffsetProcessing
      Get
        ' Round trip with the setter: the enum is stored as its integer value and cast back here.
        Return CType(OffsetProcessingProperty.Value, OffsetProcessing)
      End Get
      Set(ByVal value As OffsetProcessing)
        OffsetProcessingProperty.Value = CInt(value)
      End Set
    End Property

    Sub New()
      CreatePorts()
      Me.Width = 96
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' Ports are recreated after MyBase.New, mirroring the default constructor, so a deserialized
      ' block has the same Input and Output ports.
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Protected Overrides Sub CreateProperties()
      Properties.Add(New SingleProperty("Multiplier", 1.0, 1.0))
      ' The divider starts at 1, matching its DefaultValue and keeping clear of the zero that the
      ' Divider setter refuses.
      Properties.Add(New SingleProperty("Divider", 1.0, 1.0))
      Properties.Add(New SingleProperty("Offset", 0.0, 0.0))
      ' The integer default here pairs with the "After" DefaultValue attribute on
      ' OffsetProcessing; both must change together.
      Properties.Add(New IntegerProperty("OffsetProcessing", 2, 2))
    End Sub

    Public Overrides Function Clone() As Shape
      ' Starts from a fully constructed instance (ports and width), then CopyShapeProperties is
      ' applied to it.
      Dim clonedShape As New Conversion
      CopyShapeProperties(clonedShape)
      Return clonedShape
    End Function

  End Class

End Namespace
