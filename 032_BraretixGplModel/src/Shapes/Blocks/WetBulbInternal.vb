' Declares a numeric Hvac block with Humidity and Temp inputs and one Output, with no image
' override of its own. Both the normal and the deserialization constructor call CreatePorts, so a
' loaded instance has the same ports as a new one.
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

  <Serializable()>
  <SinglePlatformRequirement("Debug")>
  <ContextualHelp(127)>
  Public Class WetBulbInternal
    Inherits Block

    '---------------------------------------------------------------------------
    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Wet Bulb Internal"
      End Get
    End Property

    '---------------------------------------------------------------------------
    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Hvac
      End Get
    End Property

    '---------------------------------------------------------------------------
    Public Sub New()
      MyBase.new()

      CreatePorts()
    End Sub

    '---------------------------------------------------------------------------
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.new(info, context)

      CreatePorts()
    End Sub

    '---------------------------------------------------------------------------
    Private Sub CreatePorts()
      ' The inputs carry the trailing arguments 1 and 2 and are added in that order, before the
      ' Output.
      Dim humidityPort As New InputPort(Me, "Humidity", PortType.Numeric, True, 1)
      Dim temperaturePort As New InputPort(Me, "Temp", PortType.Numeric, True, 2)
      Dim resultOutput As New OutputPort(Me, "Output", PortType.Numeric, True)

      InputPorts.Add(humidityPort)
      InputPorts.Add(temperaturePort)
      OutputPorts.Add(resultOutput)
    End Sub

    '---------------------------------------------------------------------------
    Public Overrides Function Clone() As Shape
      ' The copy's ports come from its own constructor, and CopyShapeProperties carries over the
      ' remaining settings.
      Dim shape As New WetBulbInternal

      CopyShapeProperties(shape)

      Return shape
    End Function

  End Class

End Namespace
