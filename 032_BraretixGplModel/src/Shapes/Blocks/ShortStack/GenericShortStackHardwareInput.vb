' A ShortStack generic block for a hardware input: a required Number input selects the input, and
' five outputs report its value and status. CreatePorts builds every port and makes ClrPulse and
' each output depend on Number; both constructors call it, but only the designer constructor sets
' the Boolean and Reliability formats on the status outputs. ClrPulse and four of the five outputs
' start hidden. GetPrimeBlockType maps the block to ShortStackHardwareInput.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes.Blocks.ShortStack

    <Serializable(), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:HardwareInput"), ContextualHelp(583)>
    Public Class GenericShortStackHardwareInput
        Inherits Braretix.Gpl.Model.Shapes.Blocks.Block
        Implements IGenericBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Hardware Input"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("HardwareInput")
        End Function
#Region " Properties "

        Public Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType
            Return GetType(ShortStackHardwareInput)
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

#End Region

#Region " Ports "

        ''' <summary>
        ''' Represents the Number of this block.
        ''' </summary>
        ''' <remarks>Input</remarks>
        <Browsable(False)>
        Public ReadOnly Property NumberInput() As InputPort
            Get
                Return InputPorts("Number")
            End Get
        End Property

        ''' <summary>
        ''' Represents the ClrPulse of this block.
        ''' </summary>
        ''' <remarks>Input</remarks>
        <Browsable(False)>
        Public ReadOnly Property ClrPulseInput() As InputPort
            Get
                Return InputPorts("ClrPulse")
            End Get
        End Property

        ''' <summary>
        ''' Represents the Output of this block.
        ''' </summary>
        ''' <remarks>Output</remarks>
        <Browsable(False)>
        Public ReadOnly Property OutputOutput() As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutOfServiceOutput() As OutputPort
            Get
                Return OutputPorts("OutOfService")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OverrideOutput() As OutputPort
            Get
                Return OutputPorts("Override")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FaultOutput() As OutputPort
            Get
                Return OutputPorts("Fault")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ReliabilityOutput() As OutputPort
            Get
                Return OutputPorts("Reliability")
            End Get
        End Property

#End Region

        Public Sub New()
            MyBase.New()
            ' Width is set only by this constructor; the deserialization constructor does not set
            ' it here.
            Width = 156

            CreatePorts()
            ' These formats need the ports, so they must follow CreatePorts; the three flags each
            ' get a BooleanFormat, while Reliability takes the format of the named enumeration
            ' held by GeneralEnumerationManager.
            OutOfServiceOutput.Format = New BooleanFormat
            FaultOutput.Format = New BooleanFormat
            OverrideOutput.Format = New BooleanFormat
            ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Ports are rebuilt on load with the same dependencies and visibility, but without the
            ' formats the other constructor sets.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' GenericShortStackHardwareInput inputs.
            ' Required:
            InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
            ' Optional, depending on presence of hw values with auto reset enabled.
            InputPorts.Add(New InputPort(Me, "ClrPulse", PortType.Numeric, False))
            ' GenericShortStackHardwareInput outputs.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
            ' Represents the Active/SS_Active property of the generic hw block.
            ' Only used if output is forced.
            OutputPorts.Add(New OutputPort(Me, "Override", PortType.Numeric))
            ' OutOfService, Fault and Reliability get their Number dependency from the loop below,
            ' not from explicit calls.
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
            ' Represents the ShortStack Fault property of the generic object.
            ' Used to indicated invalid data read from the input, or if presented an invalid device type.
            OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

            ' Set as dependency only
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            ' The same -1 offset is given to the Number input on the other ShortStack generic
            ' blocks in this namespace.
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
            ' Set input dependencies
            ClrPulseInput.Configuration.InputDependencies.Add(NumberInput)
            ' Runs after every OutputPorts.Add, so all five outputs, hidden ones included, get
            ' Number as a dependency; an output added after this loop would not.
            For Each elem As OutputPort In OutputPorts
                elem.Configuration.InputDependencies.Add(NumberInput)
            Next
            ' Make some ports not visible
            ClrPulseInput.Visible = False
            ' These outputs keep the Number dependency set above even while hidden.
            OutOfServiceOutput.Visible = False
            OverrideOutput.Visible = False
            FaultOutput.Visible = False
            ReliabilityOutput.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape
            Dim newBlock As New GenericShortStackHardwareInput
            ' The copy is built through New, so it gets fresh ports and the designer-constructor
            ' formats before shape properties are copied onto it.
            CopyShapeProperties(newBlock)
            Return newBlock
        End Function

    End Class

End Namespace
