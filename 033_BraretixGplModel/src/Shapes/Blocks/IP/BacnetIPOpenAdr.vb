' Models a diagram block with no inputs and five numeric outputs, of which only Output is shown
' and primary after construction. It binds to no resource, so every instance has the constant
' programmatic name "OpenADR". The public constructor builds the ports and then gives each one its
' display format, while the deserialization constructor only rebuilds the ports so the named
' accessors work on a loaded block.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Info

Namespace Shapes.Blocks.IP

  <Serializable, SinglePlatformRequirement("IP.Bacnet")>
  Public Class BacnetIPOpenAdr

    Inherits CollapsibleBlock


#Region " Properties "

    ' Returns the name that will be used to name the global variable.

    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        Return "OpenADR"
      End Get
    End Property

#End Region ' Properties

#Region " InternalGetImage() "

    Protected Overrides Function InternalGetImage() As Image
      Return Shape.GetBlockImage("OpenADR")
    End Function

#End Region ' InternalGetImage()

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.General
      End Get
    End Property

    ''' <summary>
    ''' Each accessor finds its port by the name used in CreatePorts and is kept out of the property
    ''' grid. A renamed port needs both strings changed.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property OutOutput As OutputPort
      Get
        Return Me.OutputPorts("Output")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutOfServiceOutput As OutputPort
      Get
        Return Me.OutputPorts("OutOfService")
      End Get
    End Property


    <Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
      Get
        Return Me.OutputPorts("Fault")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return Me.OutputPorts("Reliability")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property UpdateOutput As OutputPort
      Get
        Return Me.OutputPorts("Update")
      End Get
    End Property

#Region " New() "

    ''' <summary>
    ''' Ports are created before the formats are set, because each accessor finds its port by name.
    ''' Output uses the event-level enumeration, Reliability uses the standard reliability
    ''' enumeration, and the other three use Boolean formats.
    ''' </summary>
    Public Sub New()

      CreatePorts()
      Me.Width = 144

      OutOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("OpenADR.EventLevel")
      Me.OutOfServiceOutput.Format = New BooleanFormat
      Me.FaultOutput.Format = New BooleanFormat
      Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      UpdateOutput.Format = New BooleanFormat
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                      ByVal context As System.Runtime.Serialization.StreamingContext)

      MyBase.New(info, context)

      CreatePorts()

    End Sub

#End Region

#Region " CreatePorts() "

    ''' <summary>
    ''' Only Output stays visible after this, and it is marked primary. The other four outputs start
    ''' hidden.
    ''' </summary>
    Private Sub CreatePorts()
      'Outputs:
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))

      OutOutput.SetIsPrimary(True)
      OutOfServiceOutput.Visible = False
      FaultOutput.Visible = False
      ReliabilityOutput.Visible = False
      UpdateOutput.Visible = False
    End Sub

#End Region

    ''' <summary>
    ''' Goes through the public constructor, so the copy already has its ports and formats before
    ''' CopyShapeProperties copies the shape properties.
    ''' </summary>
    Public Overrides Function Clone() As Shape

      Dim clonedShape As New BacnetIPOpenAdr
      CopyShapeProperties(clonedShape)

      Return clonedShape
    End Function

  End Class

End Namespace
