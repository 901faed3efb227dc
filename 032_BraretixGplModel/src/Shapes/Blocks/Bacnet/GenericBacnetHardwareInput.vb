' Defines a BACnet hardware input block on GenericMemoryElementBlock, carrying the extra platform
' requirement "Template:HardwareInput". CreatePorts binds two inputs and six outputs to memory
' elements and hides every port except Output. The typed properties then fetch those ports by
' name. The parameterless constructor creates the ports before setting width and formats, while
' the serialization constructor only recreates the ports. After a resource is assigned, AlarmValue
' and InAlarm become program-only on a platform lacking "Alarms".
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet.Attributes
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace Shapes.Blocks.Bacnet

    <Serializable(), [SinglePlatformRequirement]("Bacnet"), SinglePlatformRequirement("Template:HardwareInput")> _
        <ContextualHelp(968)> _
    Public Class GenericBacnetHardwareInput
        Inherits GenericMemoryElementBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Hardware Input"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("HardwareInput")
        End Function

#Region "Ports"

        <Browsable(False)> _
        Public ReadOnly Property ClrPulseInput() As ExportedInputPort
            Get
                ' This accessor and every one below it use the same lookup: the string key must
                ' equal the name passed in CreatePorts.
                Return CType(Me.InputPorts("ClrPulse"), ExportedInputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property AlarmValue() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("AlarmValue"), ExportedInputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutputOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Output"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OverrideOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Override"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutOfServiceOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("OutOfService"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FaultOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Fault"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ReliabilityOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Reliability"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property InAlarm() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("InAlarm"), ExportedOutputPort)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Reports False to the base class; unlike the value blocks, CreatePorts creates no
        ''' Priority output here.
        ''' </summary>
        Protected Overrides ReadOnly Property UsePriority As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' CreatePorts must run before the format assignments, which reach the ports through the
        ''' name-based accessors.
        ''' </summary>
        Public Sub New()
            CreatePorts()
            Me.Width = 156

            Me.OverrideOutput.Format = New BooleanFormat()
            Me.OutOfServiceOutput.Format = New BooleanFormat()
            Me.FaultOutput.Format = New BooleanFormat()
            ' Reliability is shown through the "Bacnet.Standard.Reliability" enumeration format,
            ' while the other four extra outputs are Boolean.
            Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
            Me.InAlarm.Format = New BooleanFormat()
        End Sub

        ''' <summary>
        ''' Only recreates the ports for a deserialized block; this constructor does not set Width
        ''' or any format.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub


        Private Sub CreatePorts()
            ' ClrPulse and Output receive the same element argument, &HC.
            Me.CreateMemoryElementInput("ClrPulse", &HC, True)
            Me.CreateMemoryElementInput("AlarmValue", &H71, False)

            ' AlarmValue is hidden right after it is created, before the outputs exist; the
            ' remaining ports are hidden after the primary assignment.
            Me.AlarmValue.Visible = False

            Me.CreateMemoryElementOutput("Output", &HC)
            Me.CreateMemoryElementOutput("Override", &HD)
            ' OutOfService, Fault and InAlarm share the first argument &HE and are told apart by
            ' the second: &H3, &H1 and &H0.
            Me.CreateMemoryElementOutput("OutOfService", &HE, &H3)
            Me.CreateMemoryElementOutput("Fault", &HE, &H1)

            Me.CreateMemoryElementOutput("Reliability", &H10)
            Me.CreateMemoryElementOutput("InAlarm", &HE, &H0)

            ' Output is the sole primary port and the only one left visible.
            Me.OutputOutput.SetIsPrimary(True)

            Me.ClrPulseInput.Visible = False
            Me.OverrideOutput.Visible = False
            Me.OutOfServiceOutput.Visible = False
            Me.FaultOutput.Visible = False
            Me.ReliabilityOutput.Visible = False
            Me.InAlarm.Visible = False
        End Sub

        ''' <summary>
        ''' Builds a fresh instance through the parameterless constructor, so ports, width and
        ''' formats exist before CopyShapeProperties copies this shape onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim store As New GenericBacnetHardwareInput()
            CopyShapeProperties(store)
            Return store
        End Function

        Protected Overrides Sub OnResourceAssigned()
            MyBase.OnResourceAssigned()

            ' Skipped entirely when the project has no device platform, leaving both ports as they
            ' were.
            If Me.Project.DevicePlatform IsNot Nothing Then
                Me.AlarmValue.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))
                Me.InAlarm.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))
            End If
        End Sub

        ''' <summary>
        ''' Pairs this generic block with BacnetHardwareInput.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(BacnetHardwareInput)
        End Function
    End Class

End Namespace
