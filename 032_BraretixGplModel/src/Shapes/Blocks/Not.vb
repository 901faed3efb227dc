Imports System.ComponentModel
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Basic
Imports Braretix.Gpl.Model.Configuration.Pro
Imports Braretix.Gpl.Model.Configuration.Pro2
Imports Braretix.Network.Data
Imports System
Imports System.Xml.Linq
Imports System.Drawing
Imports System.Net.Sockets

Namespace Shapes.Blocks
      ' * This class represents the not function block
      ' * 
      ' * Resources used by this function block:
      ' * PIN : Optimized, uses only one PIN for Lon-Pro configuration.
    <ContextualHelp(143)>
  <Serializable()> _
  Public Class [Not] : Inherits Block

    '''<summary>
    '''Gets a unique identifier for this shape which is independent
    '''from the shape caption. This programmatic name should be unique
    '''for each type of shape. Shapes derived from the ShapeAliases
    '''should return the same programmatic name for all their incarnations
    '''since it represents their true value in the execution context.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' This string is the block's identity in the execution context, so keep it exactly as
        ' written.
        Return "Not"
      End Get
    End Property

   Protected Overrides Function InternalGetImage() As Image
    Return GetBlockImage("LogicalNot")
  End Function


  '''<summary>
  '''Gets the shape category for the current element
  ''' </summary>
  Public Overrides ReadOnly Property Category() As BlockCategory
    Get
      Return BlockCategory.Logic
    End Get
  End Property

  Public Sub New()
    CreatePorts()
    ' Only the parameterless constructor sets the Boolean output format; the deserialization
    ' constructor leaves it alone.
    CType(OutputPorts(0), OutputPort).Format = New BooleanFormat()
  End Sub

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    ' Ports are rebuilt in code on every construction path, so the single input and output always
    ' exist after loading.
    CreatePorts()
  End Sub

  Private Sub CreatePorts()
    InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
    OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
  End Sub

  Public Overrides Function Clone() As Shape
    ' Going through the public constructor recreates the ports and the Boolean format before the
    ' properties are copied.
    Dim x As New [Not]()
    CopyShapeProperties(x)
    Return x
  End Function

End Class
End Namespace
