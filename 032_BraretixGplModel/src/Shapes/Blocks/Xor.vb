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
      ' * This class represents the xor function block
      ' * 
      ' * Resources used by this function block:
      ' * PIN : Optimized, uses only onw PIN for Lon-Pro configuration.
    <ContextualHelp(146)>
  <Serializable()> _
  Public Class [Xor] : Inherits Block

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
        ' written even if the caption changes.
        Return "Xor"
      End Get
    End Property

   Protected Overrides Function InternalGetImage() As Image
    Return GetBlockImage("LogicalXor")
  End Function


  '''<summary>
  '''Gets the shape category for the current element
  ''' </summary>
  Public Overrides ReadOnly Property Category() As BlockCategory
    Get
      Return BlockCategory.Logic
    End Get
  End Property

  ''' <summary>
  ''' Auto-assignment of input port priority is off for this block, and its inputs are created
  ''' without an explicit priority number.
  ''' </summary>
  Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Sub New()
    CreatePorts()
    ' Only the parameterless constructor sets the Boolean output format; the deserialization
    ' constructor does not set it here.
    CType(OutputPorts(0), OutputPort).Format = New BooleanFormat()
  End Sub

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    ' Both constructors build the ports in code. CountUp wires this block by the names "Input1",
    ' "Input2" and "Output", so keep those names.
    CreatePorts()
  End Sub

  Private Sub CreatePorts()
    ' Only Input1 and Input2 pass True; Input3 to Input10 pass False, and those are the ports
    ' hidden below.
    InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True))
    InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True))
    InputPorts.Add(New InputPort(Me, "Input3", PortType.Numeric, False))
    InputPorts.Add(New InputPort(Me, "Input4", PortType.Numeric, False))
    InputPorts.Add(New InputPort(Me, "Input5", PortType.Numeric, False))
    InputPorts.Add(New InputPort(Me, "Input6", PortType.Numeric, False))
    InputPorts.Add(New InputPort(Me, "Input7", PortType.Numeric, False))
    InputPorts.Add(New InputPort(Me, "Input8", PortType.Numeric, False))
    InputPorts.Add(New InputPort(Me, "Input9", PortType.Numeric, False))
    InputPorts.Add(New InputPort(Me, "Input10", PortType.Numeric, False))

    ' Zero-based indices 2 to 9 are Input3 to Input10. This range must change if ports are added
    ' or reordered.
    For i = 2 To 9
      InputPorts(i).Visible = False 'Hide optional ports by default.
    Next

    OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
  End Sub

  Public Overrides Function Clone() As Shape
    ' Going through the public constructor recreates the ports and the Boolean output format
    ' before the shape properties are copied.
    Dim x As New [Xor]()
    CopyShapeProperties(x)
    Return x
  End Function

End Class
End Namespace
