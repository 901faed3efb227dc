' Defines a BACnet binary value block on GenericMemoryElementBlock. CreatePorts binds each port to
' a memory element, and the typed accessor properties then fetch those ports by name. Both
' constructors run CreatePorts, but only the parameterless one sets the width and the port
' formats, so Clone builds through it before copying shape properties. Once a resource is
' assigned, the alarm-related ports become program-only when the project's platform does not
' support the "Alarms" requirement.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet.Attributes
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.Bacnet

    <Serializable(), [SinglePlatformRequirement]("Bacnet")> _
        <ContextualHelp(916)> _
    Public Class GenericBacnetBinaryValue
        Inherits GenericMemoryElementBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Binary Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("BinaryValue")
        End Function

#Region "Ports"

        <Browsable(False)> _
        Public ReadOnly Property InputInput() As ExportedInputPort
            Get
                ' The key must match a name given in CreatePorts, and CType throws
                ' InvalidCastException if the stored port is not an ExportedInputPort.
                Return CType(Me.InputPorts("Input"), ExportedInputPort)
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
        Public ReadOnly Property OutOfServiceOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("OutOfService"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property PriorityOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Priority"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
       Public ReadOnly Property Update() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Update"), ExportedOutputPort)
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
        ''' Formats are assigned after CreatePorts because the accessors look up ports that only
        ''' exist once it has run.
        ''' </summary>
        Public Sub New()
            Me.Width = 132
            CreatePorts()

            Me.OutOfServiceOutput.Format = New BooleanFormat()

            Me.InAlarm.Format = New BooleanFormat()

            ' Priority is shown through the shared "Bacnet.Standard.Priority" enumeration format
            ' rather than as a plain number.
            Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
        End Sub

        ''' <summary>
        ''' Rebuilds the ports for a deserialized block; unlike the parameterless constructor it
        ''' sets neither Width nor any port format.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.CreateMemoryElementInput("Input", 4, True)
            Me.CreateMemoryElementInput("AlarmValue", &H74, False)
            ' Input and Output are given the same element argument, 4.
            Me.CreateMemoryElementOutput("Output", 4)
            ' OutOfService and InAlarm share the first argument &H5 and differ only in the second,
            ' &H3 versus &H0.
            Me.CreateMemoryElementOutput("OutOfService", &H5, &H3)
            Me.CreateMemoryElementOutput("Priority", &H57)
            Me.CreateMemoryElementOutput("Update", &H60)
            Me.CreateMemoryElementOutput("InAlarm", &H5, &H0)

            ' Output is the only port marked primary; the ports hidden below still exist and
            ' remain reachable through their accessors.
            Me.OutputOutput.SetIsPrimary(True)

            Me.AlarmValue.Visible = False

            Me.OutOfServiceOutput.Visible = False
            Me.PriorityOutput.Visible = False
            Me.Update.Visible = False

            Me.InAlarm.Visible = False
        End Sub

        ''' <summary>
        ''' The parameterless constructor supplies ports, width and formats, then
        ''' CopyShapeProperties copies this shape's properties onto the new instance.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim store As New GenericBacnetBinaryValue()
            CopyShapeProperties(store)
            Return store
        End Function

        Protected Overrides Sub OnResourceAssigned()
            MyBase.OnResourceAssigned()

            ' With no device platform, the program-only flags are left untouched.
            If Me.Project.DevicePlatform IsNot Nothing Then
                Me.AlarmValue.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))
                Me.InAlarm.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))
            End If
        End Sub

        ''' <summary>
        ''' Pairs this generic block with BacnetBinaryValue as its prime block type.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(BacnetBinaryValue)
        End Function
    End Class

End Namespace
