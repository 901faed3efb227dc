' Defines a Math-category block with no settings, three numeric inputs (Input, Multiplier,
' Divider) and one numeric Output. It is offered when either of the two listed platform
' requirements is met.
Imports Braretix.Shared

Namespace Shapes.Blocks
  <Serializable()> _
  <GroupPlatformRequirement(PlatformRequirementGroupType.Or, New String() {"Lon;3.20", "AdvancedMath"})> _
  <ContextualHelp(311)> _
  Public Class MulDiv
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "MulDiv"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Drawing.Image
      Return GetBlockImage("MulDiv")
    End Function

    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Math
      End Get
    End Property

    Public Sub New()
      CreatePorts()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' Recreates the ports exactly as the default constructor does, so both paths have the same
      ' three inputs in the same order.
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 3))
      InputPorts.Add(New InputPort(Me, "Multiplier", PortType.Numeric, True, 2))
      InputPorts.Add(New InputPort(Me, "Divider", PortType.Numeric, True, 1))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
      ' Built through the default constructor so the clone has its own ports before
      ' CopyShapeProperties is applied.
      Dim clonedShape As New [MulDiv]
      CopyShapeProperties(clonedShape)
      Return clonedShape
    End Function

  End Class

End Namespace
