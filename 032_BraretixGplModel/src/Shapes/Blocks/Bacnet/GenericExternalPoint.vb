' Defines a Bacnet network-value block built on the generic memory-element base, with Input and
' Trigger inputs and Output, Status and Update outputs. CreatePorts asks the base to create the
' ports by name, and the typed accessors read them back and cast them to exported port types. The
' parameterless constructor then assigns an enumeration format and a Boolean format, which
' requires the ports to exist first.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks.Basic
Imports Braretix.Gpl.Model.Shapes.Ports

Namespace Shapes.Blocks.Bacnet

  <Serializable()>
  <SinglePlatformRequirement("Bacnet")>
  <ContextualHelp(992)>
  Public Class GenericExternalPoint
    Inherits GenericMemoryElementBlock

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "Generic Network Value"
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
      Return GetBlockImage("NetworkValue")
    End Function

#Region "Inputs"
    <Browsable(False)> Public ReadOnly Property InputInput() As ExportedInputPort
      Get
        ' The accessors cast to exported port types, so the ports created under these names must
        ' be ExportedInputPort or ExportedOutputPort objects, or the cast fails.
        Return CType(InputPorts("Input"), ExportedInputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property TriggerInput() As ExportedInputPort
      Get
        Return CType(InputPorts("Trigger"), ExportedInputPort)
      End Get
    End Property

#End Region

#Region "Outputs"
    <Browsable(False)> Public ReadOnly Property OutputOutput() As ExportedOutputPort
      Get
        Return CType(OutputPorts("Output"), ExportedOutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property StatusOutput() As ExportedOutputPort
      Get
        Return CType(OutputPorts("Status"), ExportedOutputPort)
      End Get
    End Property

    <Browsable(False)> Public ReadOnly Property UpdateOutput() As ExportedOutputPort
      Get
        Return CType(OutputPorts("Update"), ExportedOutputPort)
      End Get
    End Property
#End Region

    Protected Overrides ReadOnly Property UsePriority As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub New()
      CreatePorts()
      Me.Width = 144
      ' Formats are set only for a new block, after CreatePorts has run; the deserialization
      ' constructor does not set them.
      StatusOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.NetworkValueStatus")
      UpdateOutput.Format = New BooleanFormat()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Private Sub CreatePorts()
      CreateMemoryElementInput("Input", 45, True)
      CreateMemoryElementInput("Trigger", 93, False)
      CreateMemoryElementOutput("Output", 45)
      CreateMemoryElementOutput("Status", 92)
      CreateMemoryElementOutput("Update", 94)
    End Sub

    Public Overrides Function Clone() As Shape
      Dim shape = New GenericExternalPoint()
      CopyShapeProperties(shape)
      Return shape
    End Function

    Public Overrides Function GetPrimeBlockType() As Type
      ' Reports ExternalPoint as the prime block type, not this class.
      Return GetType(ExternalPoint)
    End Function
  End Class
End Namespace
