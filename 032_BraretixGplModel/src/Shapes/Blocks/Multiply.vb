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
    '''<summary>
    ''' This class represents the multiply function block
    ''' 
    ''' Resources used by this function block:
    ''' REG : Optimized, uses only one register for Lon-Pro configuration.
    ''' PIN : Optimized, uses only one PIN for Lon-Pro configuration.
    ''' </summary>
    <ContextualHelp(156)>
    <Serializable()>
Public Class Multiply : Inherits Block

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
        Return "Multiply"
      End Get
    End Property


    Protected Overrides Function InternalGetImage() As Image
    Return GetBlockImage("Multiply")
  End Function

  '''<summary>
  '''Gets the shape category for the current element
  ''' </summary>
  Public Overrides ReadOnly Property Category() As BlockCategory
    Get
      Return BlockCategory.Math
    End Get
  End Property

  ''' <summary>
  ''' Auto-assignment of input port priority is off, and the inputs carry no explicit priority
  ''' number.
  ''' </summary>
  Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Sub New()
    ' No output format is set, so the product stays numeric.
    CreatePorts()
  End Sub

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    ' Ports are rebuilt in code on both construction paths, so their order comes from CreatePorts.
    CreatePorts()
  End Sub

  Private Sub CreatePorts()
    ' Unlike Divide and Subtract, neither input passes a trailing number.
    InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True))
    InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True))
    OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
  End Sub

  Public Overrides Function Clone() As Shape
    ' The public constructor recreates both inputs before the properties are copied.
    Dim x As New Multiply()
    CopyShapeProperties(x)
    Return x
  End Function

End Class
End Namespace
