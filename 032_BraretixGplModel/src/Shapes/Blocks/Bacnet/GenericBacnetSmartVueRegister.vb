' Defines a designer block with an "Input"/"Output" value pair plus an "Update" output, linked to
' BacnetSmartVueModule through GetPrimeBlockType. CreatePorts runs in both constructors and fixes
' the three names that the typed accessors cast back out of InputPorts and OutputPorts. Clone
' builds its copy with the parameterless constructor, so a copy starts with Width 156 and a
' BooleanFormat on Update before CopyShapeProperties runs.
Namespace Shapes.Blocks.Bacnet

  ''' <summary>
  ''' A generic value block bound to BacnetSmartVueModule. It adds an "Update" output to the value
  ''' ports.
  ''' </summary>
  <Serializable()> _
  <ContextualHelp(974)> _
  Public Class GenericBacnetSmartVueRegister
    Inherits GenericMemoryElementBlock

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Generic ComSensor Value"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("SmartSensorInput")
    End Function

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property InputInput() As ExportedInputPort
      Get
        Return CType(InputPorts("Input"), ExportedInputPort)
      End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutputOutput() As ExportedOutputPort
      Get
        Return CType(OutputPorts("Output"), ExportedOutputPort)
      End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property UpdateOutput() As ExportedOutputPort
      Get
        ' Reads the third port; CType raises InvalidCastException if the entry named "Update" is
        ' not an ExportedOutputPort.
        Return CType(OutputPorts("Update"), ExportedOutputPort)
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
      ' CreatePorts must come before the UpdateOutput lookup below, which needs the "Update" port
      ' to exist.
      CreatePorts()
      Width = 156

      ' Update is boolean. The format is set only in the parameterless constructor; the
      ' serialization constructor does not repeat it.
      UpdateOutput.Format = New BooleanFormat

    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' VB runs MyBase.New(info, context) first, so the ports are added only after the base class
      ' has handled the serialized data.
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      ' The value ports use NumberOfWords, while Update uses ResetCount.
      CreateMemoryElementInput("Input", Braretix.Network.Data.MeasurementUnits.NumberOfWords, False)
      CreateMemoryElementOutput("Output", Braretix.Network.Data.MeasurementUnits.NumberOfWords)
      ' Update is made as an output only; it has no matching input port.
      CreateMemoryElementOutput("Update", Braretix.Network.Data.MeasurementUnits.ResetCount)
    End Sub

    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
      Dim block As New GenericBacnetSmartVueRegister
      CopyShapeProperties(block)
      Return block
    End Function

    Public Overrides Function GetPrimeBlockType() As System.Type
      Return GetType(BacnetSmartVueModule)
    End Function

  End Class

End Namespace
