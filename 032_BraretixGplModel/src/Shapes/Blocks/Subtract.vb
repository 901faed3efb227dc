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
      ' * This class represents the subtract function block
      ' * 
      ' * Resources used by this function block:
      ' * REG : Optimized, uses only one register for Lon-Pro configuration.
      ' * PIN : Optimized, uses only one PIN for Lon-Pro configuration.
    <ContextualHelp(158)>
  <Serializable()> _
  Public Class Subtract : Inherits Block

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
        Return "Subtract"
      End Get
    End Property


   Protected Overrides Function InternalGetImage() As Image
    Return GetBlockImage("Subtract")
  End Function

  '''<summary>
  '''Gets the shape category for the current element
  ''' </summary>
  Public Overrides ReadOnly Property Category() As BlockCategory
    Get
      Return BlockCategory.Math
    End Get
    End Property

  Public Sub New()
    ' Subtract does not turn off input priority auto-assignment, unlike Add.
    CreatePorts()
  End Sub

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    ' Ports are rebuilt in code on both construction paths, so their order comes from CreatePorts.
    CreatePorts()
  End Sub

  Private Sub CreatePorts()
    ' The trailing numbers are reversed against creation order: Input1 gets 2 and Input2 gets 1.
    ' Keep each number with its port when editing.
    InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True, 2))
    InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True, 1))
    OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
  End Sub

  Public Overrides Function Clone() As Shape
    ' The public constructor recreates both inputs before the properties are copied.
    Dim x As New Subtract()
    CopyShapeProperties(x)
    Return x
  End Function

End Class
End Namespace
