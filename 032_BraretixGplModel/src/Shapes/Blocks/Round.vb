' Declares a Math-category numeric block with a main Input, a Decimals input and one Output.
' CreatePorts builds all three in both constructors and gives Decimals a default of 0.0. The three
' read-only port properties fetch the ports back by the same string names that CreatePorts used.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Namespace Shapes.Blocks
  ''' <summary>
  ''' Rounds the input to a given number of digits
  ''' </summary>
  <Serializable>
  <SinglePlatformRequirement("IP2")> 
  <ContextualHelp(2212)>
  Public Class Round
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Round"
      End Get

    End Property
    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage(ProgrammaticName)
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Math
      End Get
    End Property

#Region "IO Definitions"

    ''' <summary>
    ''' Hidden from the property grid. It looks the port up by the name given in CreatePorts, so the
    ''' two strings must change together.
    ''' </summary>
    <Browsable(False)> Public Overridable ReadOnly Property InputInput As InputPort
      Get
        Return Me.InputPorts("Input")
      End Get
    End Property

    <Browsable(False)> Public Overridable ReadOnly Property DecimalsInput As InputPort
      Get
        Return Me.InputPorts("Decimals")
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property OutputOutput As OutputPort
      Get
        Return Me.OutputPorts("Output")
      End Get
    End Property

#End Region

    Public Sub New()
      Call CreatePorts()
      ' Width is set only for a new block; the deserialization constructor leaves it alone.
      Me.Width = 108
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
      Call CreatePorts()
    End Sub

    Private Sub CreatePorts()
      Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 2))
      Me.InputPorts.Add(New InputPort(Me, "Decimals", PortType.Numeric, False, 1))

      Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

      ' This must run after the Decimals port is added, because DecimalsInput finds the port by
      ' looking it up in InputPorts.
      Me.DecimalsInput.DefaultValue = New DefaultValueInfo(0.0)
    End Sub

    Public Overrides Function Clone() As Shape
      Dim retval As New Round
      CopyShapeProperties(retval)
      Return retval
    End Function
  End Class

End Namespace
