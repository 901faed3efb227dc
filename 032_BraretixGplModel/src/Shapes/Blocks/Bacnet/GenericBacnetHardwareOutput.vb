' Defines a BACnet hardware output block on GenericMemoryElementBlock. Its three inputs and nine
' outputs are bound to memory elements in CreatePorts and then fetched by name through typed
' accessors. The parameterless constructor sets the width, creates the ports and attaches formats,
' including seconds and percent engineering units; the serialization constructor only recreates
' the ports. OnResourceAssigned fits the block to the project's BACnet platform, making the fault,
' alarm and HOA-related ports program-only when that platform lacks the matching support.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet.Attributes
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace Shapes.Blocks.Bacnet
    <Serializable(), [SinglePlatformRequirement]("Bacnet"), SinglePlatformRequirement("Template:HardwareOutput")> _
        <ContextualHelp(978)> _
    Public Class GenericBacnetHardwareOutput
        Inherits GenericMemoryElementBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Hardware Output"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("HardwareOutput")
        End Function

#Region "Ports"


        <Browsable(False)> _
        Public ReadOnly Property InputInput() As ExportedInputPort
            Get
                ' Like every accessor here, the key must equal the name given in CreatePorts, and
                ' the cast fails with InvalidCastException if the stored port is of another type.
                Return CType(Me.InputPorts("Input"), ExportedInputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OnForInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("OnFor"), ExportedInputPort)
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
        Public ReadOnly Property PriorityOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Priority"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property TimeLeftOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("TimeLeft"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutOfServiceOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("OutOfService"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property FaultOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Fault"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OverrideSwitch() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("OverrideSwitch"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OverridePotentiometer() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("OverridePotentiometer"), ExportedOutputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property EffectiveOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("EffectiveOutput"), ExportedOutputPort)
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
        ''' Width is set before CreatePorts, and all format assignments come after it because the
        ''' accessors need the ports to exist.
        ''' </summary>
        Public Sub New()
            Me.Width = 156
            CreatePorts()

            ' TimeLeft is formatted in seconds and OverridePotentiometer in percent, both through
            ' units obtained from UnitsManager.
            Me.TimeLeftOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Seconds))
            Me.OutOfServiceOutput.Format = New BooleanFormat()
            Me.FaultOutput.Format = New BooleanFormat()
            ' OverrideSwitch uses the "Bacnet.Controllers.OverrideSwitch" enumeration format,
            ' while Priority uses the shared standard priority enumeration.
            Me.OverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.OverrideSwitch")
            Me.OverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percent))

            Me.InAlarm.Format = New BooleanFormat()
            Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
        End Sub

        ''' <summary>
        ''' Recreates the ports only; this constructor does not reassign Width or any format.
        ''' </summary>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Input and Output are given the same element argument, decimal 25, while AlarmValue
            ' is the only input that passes False as the third argument.
            Me.CreateMemoryElementInput("Input", 25, True)
            Me.CreateMemoryElementInput("OnFor", &H3A, True)
            Me.CreateMemoryElementInput("AlarmValue", &H76, False)

            Me.CreateMemoryElementOutput("Output", 25)
            Me.CreateMemoryElementOutput("Priority", &H58)
            Me.CreateMemoryElementOutput("TimeLeft", &H3B)
            ' OutOfService, Fault and InAlarm share the first argument &H1A and differ by the
            ' second: &H3, &H1 and &H0.
            Me.CreateMemoryElementOutput("OutOfService", &H1A, &H3)
            Me.CreateMemoryElementOutput("Fault", &H1A, &H1)
            Me.CreateMemoryElementOutput("OverrideSwitch", &H6F)
            Me.CreateMemoryElementOutput("OverridePotentiometer", &H6E)
            Me.CreateMemoryElementOutput("EffectiveOutput", &H70)
            Me.CreateMemoryElementOutput("InAlarm", &H1A, &H0)

            ' Output is the one primary port, and after the hides below only Input and Output stay
            ' visible.
            Me.OutputOutput.SetIsPrimary(True)

            Me.OnForInput.Visible = False
            Me.AlarmValue.Visible = False
            Me.PriorityOutput.Visible = False
            Me.TimeLeftOutput.Visible = False
            Me.OutOfServiceOutput.Visible = False
            Me.FaultOutput.Visible = False
            Me.OverrideSwitch.Visible = False
            Me.OverridePotentiometer.Visible = False
            Me.EffectiveOutput.Visible = False
            Me.InAlarm.Visible = False
        End Sub

        Protected Overrides Sub OnResourceAssigned()
            MyBase.OnResourceAssigned()

            ' TypeOf is False both for Nothing and for a platform of another type, so in either
            ' case every program-only flag below is left as it was.
            If TypeOf (Me.Project.DevicePlatform) Is BacnetPlatform Then
                ' The cast succeeds because the TypeOf test above has already matched
                ' BacnetPlatform; Fault depends on SupportsExtendedIO rather than on a named
                ' requirement.
                Me.FaultOutput.SetProgramOnly(Not CType(Me.Project.DevicePlatform, BacnetPlatform).SupportsExtendedIO())
                Me.AlarmValue.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))
                Me.InAlarm.SetProgramOnly(Not Me.Project.DevicePlatform.SupportsRequirement("Alarms"))

                ' Queried once and applied to all three HOA-related outputs, so they switch
                ' between program-only and normal together.
                Dim hasHOA = Me.Project.DevicePlatform.SupportsRequirement("HOA")

                Me.OverrideSwitch.SetProgramOnly(Not hasHOA)
                Me.OverridePotentiometer.SetProgramOnly(Not hasHOA)
                Me.EffectiveOutput.SetProgramOnly(Not hasHOA)
            End If
        End Sub

        ''' <summary>
        ''' The new instance gets ports, width and formats from the parameterless constructor before
        ''' CopyShapeProperties copies this shape onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim store As New GenericBacnetHardwareOutput()
            CopyShapeProperties(store)
            Return store
        End Function

        ''' <summary>
        ''' Pairs this generic block with BacnetHardwareOutput.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(BacnetHardwareOutput)
        End Function
    End Class

End Namespace
