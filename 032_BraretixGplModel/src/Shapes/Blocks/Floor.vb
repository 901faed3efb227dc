' Declares a Math-category numeric block with a single input and a single output port, both added
' by CreatePorts. Each constructor calls CreatePorts, the deserialization one after the base
' restore, so new and loaded blocks end up with identical ports. Clone relies on that: it builds a
' new Floor and then copies this shape's properties onto it.
Imports System.Runtime.Serialization
Namespace Shapes.Blocks

  ''' <summary>
  ''' Floor block class
  ''' </summary>
  <Serializable, SinglePlatformRequirement("IP2")> 
  <ContextualHelp(2211)>
  Public Class Floor
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Floor"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Drawing.Image
      Return GetBlockImage(ProgrammaticName)
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Math
      End Get
    End Property

    Public Sub New()
      Call CreatePorts()
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      Call MyBase.new(info, context)
      Call CreatePorts()
    End Sub
    Private Sub CreatePorts()
      Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
      Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
      Dim retval As New Floor
      Call CopyShapeProperties(retval)
      Return retval
    End Function

  End Class
End Namespace
