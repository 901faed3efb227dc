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
      ' * This class represents the linear function block
      ' * 
      ' * Resources used by this function block:
      ' * PIN : Optimized, uses only 2 pins for LON-PRO configuration.
    <ContextualHelp(111)>
  <Serializable()> _
  Public Class Linear : Inherits Block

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
        Return "Linear"
      End Get
    End Property

  
  Protected Overrides Function InternalGetImage() As Image
    Return GetBlockImage("Linear")
  End Function

  '''<summary>
  '''Gets the shape category for the current element
  ''' </summary>
  Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.General
      End Get
    End Property

  Public Sub New()
    ' Linear does not override AllowInputPortPriorityAutoAssignation. Its inputs each carry an
    ' explicit trailing number instead.
    CreatePorts()
  End Sub

  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    ' Ports are rebuilt in code on both construction paths, so names and order come from
    ' CreatePorts, not from stored data.
    CreatePorts()
  End Sub

  Private Sub CreatePorts()
    ' The trailing numbers run 5, 4, 2, 3, 1 and do not follow creation order. Moving a line
    ' changes the port order but not its number.
    InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 5))
    InputPorts.Add(New InputPort(Me, "X1", PortType.Numeric, True, 4))
    InputPorts.Add(New InputPort(Me, "Y1", PortType.Numeric, True, 2))
    InputPorts.Add(New InputPort(Me, "X2", PortType.Numeric, True, 3))
    InputPorts.Add(New InputPort(Me, "Y2", PortType.Numeric, True, 1))
    OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
  End Sub

  Public Overrides Function Clone() As Shape
    ' The public constructor recreates the five inputs before the properties are copied.
    Dim x As New Linear()
    CopyShapeProperties(x)
    Return x
  End Function

End Class
End Namespace
