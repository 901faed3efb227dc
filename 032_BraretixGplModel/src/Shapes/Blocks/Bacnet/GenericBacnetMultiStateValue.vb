' Defines a BACnet multi-state value block on GenericMemoryElementBlock with one input and six
' outputs. Each port is bound to a memory element in CreatePorts and later fetched by name through
' the typed accessors. The parameterless constructor sets the width, creates the ports and
' attaches Boolean and priority-enumeration formats, while the serialization constructor only
' recreates the ports. When a resource is assigned, Fault and InAlarm become program-only on a
' platform lacking "Alarms".
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet.Attributes
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.Bacnet

    <Serializable(), [SinglePlatformRequirement]("Bacnet")> _
        <ContextualHelp(989)> _
    Public Class GenericBacnetMultiStateValue
        Inherits GenericMemoryElementBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Multi State Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("MultiStateValue")
        End Function

#Region "Ports"

        <Browsable(False)> _
        Public ReadOnly Property InputInput() As ExportedInputPort
            Get
                ' As with every accessor in this region, the key must equal the name passed in
                ' CreatePorts.
                Return CType(Me.InputPorts("Input"), ExportedInputPort)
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

        <Browsable(False)> _
        Public ReadOnly Property Fault() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Fault"), ExportedOutputPort)
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Format assignments follow CreatePorts because the accessors can only find ports it has
        ''' created.
        ''' </summary>
        Public Sub New()
            Me.Width = 156

            CreatePorts()
            Me.OutOfServiceOutput.Format = New BooleanFormat()
            Me.Fault.Format = New BooleanFormat()

            Me.InAlarm.Format = New BooleanFormat()

            Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
        End Sub

        ''' <summary>
        ''' Recreates the ports for a deserialized block without setting Width or any format.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Input and Output receive the same element argument, 8; unlike the binary value
            ' block, this block creates no AlarmValue input.
            Me.CreateMemoryElementInput("Input", 8, True)

            Me.CreateMemoryElementOutput("Output", 8)
            Me.CreateMemoryElementOutput("OutOfService", &H9, &H3)
            Me.CreateMemoryElementOutput("Priority", &H56)
            Me.CreateMemoryElementOutput("Update", &H61)
            ' Decimal 9 equals &H9, so Fault shares its first argument with OutOfService and
            ' InAlarm and differs only in the second: &H1, against &H3 and &H0.
            Me.CreateMemoryElementOutput("Fault", 9, &H1)
            Me.CreateMemoryElementOutput("InAlarm", &H9, &H0)

            ' Output is primary and stays visible together with Input; every other output is
            ' hidden.
            Me.OutputOutput.SetIsPrimary(True)
            Me.OutOfServiceOutput.Visible = False
            Me.PriorityOutput.Visible = False
            Me.Update.Visible = False

            Me.Fault.Visible = False
            Me.InAlarm.Visible = False
        End Sub

        ''' <summary>
        ''' The parameterless constructor provides ports, width and formats before
        ''' CopyShapeProperties copies this shape onto the new instance.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim store As New GenericBacnetMultiStateValue()
            CopyShapeProperties(store)
            Return store
        End Function

        Protected Overrides Sub OnResourceAssigned()
            MyBase.OnResourceAssigned()

            If Me.Project.DevicePlatform IsNot Nothing Then
                ' Fault is gated on the "Alarms" requirement here, the same test used for InAlarm.
                Me.Fault.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))
                Me.InAlarm.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))
            End If
        End Sub

        ''' <summary>
        ''' Pairs this generic block with BacnetMultiStateValue.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(BacnetMultiStateValue)
        End Function
    End Class

End Namespace
