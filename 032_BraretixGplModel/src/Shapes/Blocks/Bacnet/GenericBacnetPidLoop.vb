' Describes a BACnet PID loop block as a set of exported ports, each bound to a numbered
' memory-element entry. CreatePorts builds every port, and both constructors call it, so new and
' deserialized blocks have the same ports. The public getters then find those ports by name in the
' InputPorts and OutputPorts collections. The parameterless constructor also gives display formats
' to the status outputs, and this depends on CreatePorts having run first. Clone builds a fresh
' instance and copies shape properties onto it.
Imports System.Drawing
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.Bacnet
    ''' <summary>
    ''' Generic BACnet PID loop whose ports map onto memory-element entries. UsePriority returns
    ''' False, and GetPrimeBlockType maps the block to BacnetPidLoop.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("Bacnet"), ContextualHelp(552)> Public Class GenericBacnetPidLoop
        Inherits GenericMemoryElementBlock

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Generic Pid Loop"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            ' The block is drawn with the shared Pid image.
            Return GetBlockImage("Pid")
        End Function

        ''' <summary>
        ''' Each getter casts to the exported port type. If a port under that name were another
        ''' type, CType would throw InvalidCastException.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As ExportedInputPort
            Get
                ' The key "Input" must match the name passed to CreateMemoryElementInput in
                ' CreatePorts. Renaming one without the other breaks this getter.
                Return CType(Me.InputPorts("Input"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SetpointInput() As ExportedInputPort
            Get
                ' Setpoint is one of the inputs that stays visible by default, along with Input,
                ' Feedback and Enabled.
                Return CType(Me.InputPorts("Setpoint"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property FeedbackInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("Feedback"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ProportionalBandInput() As ExportedInputPort
            Get
                ' The three tuning getters read ports created with entries 53, 54 and 55. All
                ' three are hidden by default.
                Return CType(Me.InputPorts("ProportionalBand"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property IntegralTimeInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("IntegralTime"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DerivativeTimeInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("DerivativeTime"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DeadbandInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("Deadband"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property BiasInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("Bias"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property RampTimeInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("RampTime"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SaturationTimeInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("SaturationTime"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property EnabledInput() As ExportedInputPort
            Get
                ' EnabledInput is not hidden in CreatePorts, so it stays visible on a new block.
                Return CType(Me.InputPorts("Enabled"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SaturationTimeHighLimitEnableInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("SaturationTimeHighLimitEnable"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SaturationTimeLowLimitEnableInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("SaturationTimeLowLimitEnable"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ActionInput() As ExportedInputPort
            Get
                Return CType(Me.InputPorts("Action"), ExportedInputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutputOutput() As ExportedOutputPort
            Get
                ' The output getters read OutputPorts, not InputPorts, and cast to
                ' ExportedOutputPort. Output is the port marked as primary in CreatePorts.
                Return CType(Me.OutputPorts("Output"), ExportedOutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SaturationStatusOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("SaturationStatus"), ExportedOutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOfServiceOutput() As ExportedOutputPort
            Get
                ' OutOfService, Fault and Overridden share entry 50 and are told apart by the
                ' third argument given in CreatePorts.
                Return CType(Me.OutputPorts("OutOfService"), ExportedOutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property FaultOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Fault"), ExportedOutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OverriddenOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Overridden"), ExportedOutputPort)
            End Get
        End Property
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ReliabilityOutput() As ExportedOutputPort
            Get
                ' Reliability is the one output that gets an enumeration format instead of a
                ' Boolean format.
                Return CType(Me.OutputPorts("Reliability"), ExportedOutputPort)
            End Get
        End Property
        Protected Overrides ReadOnly Property UsePriority() As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' The Boolean and reliability formats are set after CreatePorts because the output
        ''' properties look their ports up by name.
        ''' </summary>
        Public Sub New()
            Me.CreatePorts()
            ' The width is set after the ports exist. This loop block uses 120, which is narrower
            ' than the flow composite's 168.
            Me.Width = 120

            ' These are the three outputs that share entry 50. Each one is shown with a Boolean
            ' format.
            Me.OutOfServiceOutput.Format = New BooleanFormat()
            Me.FaultOutput.Format = New BooleanFormat()
            Me.OverriddenOutput.Format = New BooleanFormat()

            ' Reliability values are shown through the enumeration format that the shared
            ' GeneralEnumerationManager instance returns for this key.
            Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
        End Sub

        ''' <summary>
        ''' Ports are recreated on this path too, so a loaded loop has the same port list as a new
        ''' one.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            ' Unlike the parameterless constructor, this path sets no Format values after
            ' CreatePorts.
            Me.CreatePorts()
        End Sub

        ''' <summary>
        ''' This must run before any getter is used, because every getter reads a port created here.
        ''' It also sets the default visibility and the primary output.
        ''' </summary>
        Private Sub CreatePorts()
            ' Each port name is the key its getter reads. The second argument is passed through to
            ' the memory element, and every input here uses a distinct number.
            Me.CreateMemoryElementInput("Input", 71, True)
            Me.CreateMemoryElementInput("Setpoint", 72, True)
            ' Every input passes True as its third argument. The numbers differ from port to port,
            ' so no two inputs share an entry.
            Me.CreateMemoryElementInput("Feedback", 68, True)

            ' ProportionalBand, IntegralTime and DerivativeTime use 53, 54 and 55 in order. The
            ' remaining settings use numbers from 60 to 67.
            Me.CreateMemoryElementInput("ProportionalBand", 53, True)
            Me.CreateMemoryElementInput("IntegralTime", 54, True)
            Me.CreateMemoryElementInput("DerivativeTime", 55, True)
            Me.CreateMemoryElementInput("Deadband", 61, True)
            Me.CreateMemoryElementInput("Bias", 60, True)
            Me.CreateMemoryElementInput("RampTime", 62, True)
            Me.CreateMemoryElementInput("SaturationTime", 63, True)
            Me.CreateMemoryElementInput("Action", 64, True)
            Me.CreateMemoryElementInput("SaturationTimeHighLimitEnable", 65, True)
            Me.CreateMemoryElementInput("SaturationTimeLowLimitEnable", 66, True)
            Me.CreateMemoryElementInput("Enabled", 67, True)

            ' Output and SaturationStatus each pass a single number, 49 and 69, with no third
            ' argument.
            Me.CreateMemoryElementOutput("Output", 49)
            Me.CreateMemoryElementOutput("SaturationStatus", 69)
            ' OutOfService, Fault and Overridden all pass 50 and differ only in the third argument
            ' (3, 1, 2).
            Me.CreateMemoryElementOutput("OutOfService", 50, 3)
            Me.CreateMemoryElementOutput("Fault", 50, 1)
            Me.CreateMemoryElementOutput("Overridden", 50, 2)
            ' Reliability uses its own entry, 52. It does not share entry 50 with the Boolean
            ' status outputs.
            Me.CreateMemoryElementOutput("Reliability", 52)

            ' By default, only Input, Setpoint, Feedback, Enabled and Output stay visible. The
            ' tuning, saturation and status ports are hidden but still exist and are returned by
            ' their getters.
            OutputOutput.SetIsPrimary(True)
            ' Hiding a port only changes whether it is shown. The getter still returns it, and it
            ' can still be made visible again.
            RampTimeInput.Visible = False
            BiasInput.Visible = False
            SaturationTimeInput.Visible = False
            DeadbandInput.Visible = False
            SaturationTimeInput.Visible = False
            ActionInput.Visible = False
            SaturationTimeHighLimitEnableInput.Visible = False
            SaturationTimeLowLimitEnableInput.Visible = False
            ProportionalBandInput.Visible = False
            IntegralTimeInput.Visible = False
            DerivativeTimeInput.Visible = False
            SaturationStatusOutput.Visible = False
            OutOfServiceOutput.Visible = False
            FaultOutput.Visible = False
            OverriddenOutput.Visible = False
            ReliabilityOutput.Visible = False

        End Sub

        Public Overrides Function Clone() As Shape
            ' The copy gets its ports and formats from the parameterless constructor. After that,
            ' only the shape properties are copied from the source.
            Dim bacnetPid As New GenericBacnetPidLoop()
            Me.CopyShapeProperties(bacnetPid)
            Return bacnetPid
        End Function

        Public Overrides Function GetPrimeBlockType() As Type
            ' This returns a Type rather than an instance. Every GenericBacnetPidLoop reports
            ' BacnetPidLoop, whatever its port visibility is.
            Return GetType(BacnetPidLoop)
        End Function

    End Class
End Namespace
