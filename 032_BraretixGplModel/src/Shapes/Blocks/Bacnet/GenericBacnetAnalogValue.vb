' Models a BACnet analog value block built on the generic memory-element base. It shows one input
' and one primary output and keeps its alarm and status ports hidden. Both constructors create the
' same named ports through the base class helpers, and the typed properties read those ports back
' by name. Once a resource is assigned, the alarm ports become program-only on platforms that lack
' "Alarms". The block reports BacnetAnalogValue as its prime block type.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.Bacnet

    ''' <summary>
    ''' The GenericBacnetAnalogValue block
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("Bacnet"), ContextualHelp(928)>
    Public Class GenericBacnetAnalogValue
        Inherits GenericMemoryElementBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' The name is a fixed string and does not depend on any resource, unlike
                ' ExternalPoint's name.
                Return "Generic Analog Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("AnalogValue")
        End Function

        ''' <summary>
        ''' Get the Input input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InputInput As ExportedInputPort
            Get
                ' Each accessor's key must match a name passed to the Create helpers in
                ' CreatePorts.
                Return InputPorts("Input")
            End Get
        End Property

        ''' <summary>
        ''' Get the AlarmSetpoint input port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property AlarmSetpoint As ExportedInputPort
            Get
                Return InputPorts("AlarmSetpoint")
            End Get
        End Property

        ''' <summary>
        ''' Get the Output output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutputOutput As ExportedOutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        ''' <summary>
        ''' Get the OutOfService output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutOfServiceOutput As ExportedOutputPort
            Get
                Return OutputPorts("OutOfService")
            End Get
        End Property

        ''' <summary>
        ''' Get the PriorityOutput output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property PriorityOutput As ExportedOutputPort
            Get
                Return OutputPorts("Priority")
            End Get
        End Property

        ''' <summary>
        ''' Get the Update output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property Update As ExportedOutputPort
            Get
                Return OutputPorts("Update")
            End Get
        End Property

        ''' <summary>
        ''' Get the InAlarm output port.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property InAlarm As ExportedOutputPort
            Get
                Return OutputPorts("InAlarm")
            End Get
        End Property

        ''' <summary>
        ''' Default Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Unlike the other blocks, this one creates its ports before setting the width.
            Me.CreatePorts()
            Me.Width = 132

            ' The status and alarm outputs are boolean, and Priority uses the shared BACnet
            ' priority enumeration. These formats are set only by the default constructor.
            Me.OutOfServiceOutput.Format = New BooleanFormat()
            Me.InAlarm.Format = New BooleanFormat()
            Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
        End Sub

        ''' <summary>
        ''' Deserialization Constructor
        ''' </summary>
        ''' <param name="info">Serialization information</param>
        ''' <param name="context">Streaming context</param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' After the base constructor restores the state, the ports are rebuilt under the same
            ' names. No formats are assigned on this path.
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' The numeric arguments are passed to the base helpers as given. OutOfService and
            ' InAlarm share the same second value and differ only in their third argument.
            Me.CreateMemoryElementInput("Input", 0, True)
            Me.CreateMemoryElementInput("AlarmSetpoint", 117, False)
            Me.CreateMemoryElementOutput("Output", 0)
            Me.CreateMemoryElementOutput("OutOfService", 1, 3)
            Me.CreateMemoryElementOutput("Priority", 85)
            Me.CreateMemoryElementOutput("Update", 95)
            Me.CreateMemoryElementOutput("InAlarm", 1, 0)

            ' Only Input and the primary Output stay visible. Every other port starts hidden, and
            ' OnResourceAssigned changes only the program-only state of the alarm ports, never
            ' their visibility.
            Me.AlarmSetpoint.Visible = False
            Me.OutputOutput.SetIsPrimary(True)
            Me.OutOfServiceOutput.Visible = False
            Me.PriorityOutput.Visible = False
            Me.Update.Visible = False
            Me.InAlarm.Visible = False
        End Sub

        ''' <summary>
        ''' Create a copy of the shape.
        ''' </summary>
        ''' <returns>Return the shape clone.</returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            ' The default constructor supplies the ports and formats before the shape properties
            ' are copied onto the clone.
            Dim newClone As GenericBacnetAnalogValue = New GenericBacnetAnalogValue()
            Me.CopyShapeProperties(newClone)
            Return newClone
        End Function

        Protected Overrides Sub OnResourceAssigned()
            MyBase.OnResourceAssigned()
            ' This assumes the block already belongs to a project, because Project is dereferenced
            ' without a check. Without a device platform, the alarm ports keep their current
            ' program-only state.
            If Me.Project.DevicePlatform IsNot Nothing Then
                AlarmSetpoint.SetProgramOnly(Not Project.DevicePlatform.SupportsRequirement("Alarms"))
                InAlarm.SetProgramOnly(Not Project.DevicePlatform.SupportsRequirement("Alarms"))
            End If
        End Sub

        Public Overrides Function GetPrimeBlockType() As Type
            ' The generic block names BacnetAnalogValue as the type it relates to.
            Return GetType(BacnetAnalogValue)
        End Function

    End Class

End Namespace
