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
Imports System.Diagnostics
Imports System.Net.Sockets

Namespace Shapes.Blocks
      ' * Switch function block
      ' * 
      ' * Resources used by this function block:
      ' * PIN : Optimized, uses only onw PIN for Lon-Pro configuration.
    <ContextualHelp(145)>
  <Serializable()> _
  Public Class Switch : Inherits Block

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
        Return "Switch"
      End Get
    End Property

   

  
  Protected Overrides Function InternalGetImage() As Image
    Return GetBlockImage("Switch")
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
  ''' Index 2 is the third port created, "Select". Reordering CreatePorts silently changes what this
  ''' returns.
  ''' </summary>
  <Browsable(False)> _
  Public ReadOnly Property SelectPort() As InputPort
    Get
      Return CType(InputPorts(2), InputPort)
    End Get
  End Property

  Public Sub New()
    ' Unlike the logic gates, no output format is set, so the output carries whichever input is
    ' selected.
    CreatePorts()
  End Sub

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    CreatePorts()
  End Sub

  Private Sub CreatePorts()
    ' Each input gets an explicit trailing number, from 1 for On to 3 for Select. CountUp links
    ' "On", "Off", "Select" and "Output" by name.
    InputPorts.Add(New InputPort(Me, "On", PortType.Numeric, True, 1))
    InputPorts.Add(New InputPort(Me, "Off", PortType.Numeric, True, 2))
    InputPorts.Add(New InputPort(Me, "Select", PortType.Numeric, True, 3))
    OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
  End Sub

  Public Overrides Function Clone() As Shape
    Dim x As New Switch()
    CopyShapeProperties(x)
    Return x
  End Function

End Class
End Namespace
