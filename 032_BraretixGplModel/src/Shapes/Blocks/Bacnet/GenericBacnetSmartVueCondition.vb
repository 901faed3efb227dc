' Defines a designer block with one input and one output port, both built with
' MeasurementUnits.Disabled, and links it to BacnetSmartVueModule through GetPrimeBlockType. Both
' constructors call CreatePorts, and the typed accessors cast the ports back out of InputPorts and
' OutputPorts by the same names, so those names must stay in step. Clone rebuilds the block
' through the parameterless constructor before copying shape properties onto it.
Namespace Shapes.Blocks.Bacnet

  ''' <summary>
  ''' A generic condition block bound to BacnetSmartVueModule through GetPrimeBlockType. It uses a
  ''' module but no priority.
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(909)> _
  Public Class GenericBacnetSmartVueCondition
    Inherits GenericMemoryElementBlock

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Generic ComSensor Condition"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("SmartSensorInput")
    End Function

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property InputInput() As ExportedInputPort
      Get
        ' CType raises InvalidCastException if the port stored under "Input" is not an
        ' ExportedInputPort.
        Return CType(InputPorts("Input"), ExportedInputPort)
      End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutputOutput() As ExportedOutputPort
      Get
        Return CType(OutputPorts("Output"), ExportedOutputPort)
      End Get
    End Property

    Protected Overrides ReadOnly Property UsePriority As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides ReadOnly Property UseModule As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub New()
      CreatePorts()
      ' Width is set only for new instances; the deserialization constructor does not set it.
      Width = 180
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' Ports are rebuilt in both constructors so that the accessors find "Input" and "Output"
      ' after loading.
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      ' Input and output both use MeasurementUnits.Disabled.
      CreateMemoryElementInput("Input", Braretix.Network.Data.MeasurementUnits.Disabled, False)
      CreateMemoryElementOutput("Output", Braretix.Network.Data.MeasurementUnits.Disabled)
    End Sub

    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
      ' The copy gets fresh ports and Width 180 from this constructor before CopyShapeProperties
      ' is applied to it.
      Dim block As New GenericBacnetSmartVueCondition
      CopyShapeProperties(block)
      Return block
    End Function

    Public Overrides Function GetPrimeBlockType() As System.Type
      Return GetType(BacnetSmartVueModule)
    End Function

  End Class

End Namespace
