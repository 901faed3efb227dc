' Defines a ShortStack-only generic block for a hardware output: it builds a fixed set of named
' numeric ports, gives several outputs display formats, and adjusts some outputs once the project
' platform is known. CreatePorts must run before any port property is read, because every property
' looks its port up by name in the InputPorts or OutputPorts collection. Every port except Number
' is wired to depend on the Number input. When a resource is assigned, OnResourceAssigned checks
' the platform's HOA and extended-IO support to decide which optional outputs become program-only.
' GetPrimeBlockType ties the block to ShortStackHardwareOutput.
Imports Braretix.System
Imports Braretix.Gpl.Shared
Imports System.Xml.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Platforms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.ShortStack

    <Serializable, SinglePlatformRequirement("ShortStack")> <ContextualHelp(582)> _
    Public Class GenericShortStackHardwareOutput
        Inherits Block
        Implements IGenericBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Hardware Output"
            End Get

        End Property
        Protected Overrides Function InternalGetImage() As System.Drawing.Image

            Return GetBlockImage("HardwareOutput")

        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

        ''' <summary>
        ''' Each port property looks its port up on every call by the same name used in CreatePorts,
        ''' so the two must stay in step, and the lookup only finds a port once CreatePorts has run.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property NumberInput As InputPort
            Get
                Return Me.InputPorts("Number")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property InputInput As InputPort
            Get
                Return Me.InputPorts("Input")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property OnForInput As InputPort
            Get
                Return Me.InputPorts("OnFor")
            End Get

        End Property

        ''' <summary>
        ''' OutOutput is the port named Output, which CreatePorts marks as the primary output.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property OutOutput As OutputPort
            Get
                Return Me.OutputPorts("Output")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property PriorityOutput As OutputPort
            Get
                Return Me.OutputPorts("Priority")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property TimeLeftOutput As OutputPort
            Get
                Return Me.OutputPorts("TimeLeft")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property OutOfServiceOutput As OutputPort
            Get
                Return Me.OutputPorts("OutOfService")
            End Get

        End Property

        ''' <summary>
        ''' OverrideSwitch and OverridePotentiometer return output ports even though their names
        ''' lack the Output suffix; OnResourceAssigned may make them program-only.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property OverrideSwitch As OutputPort
            Get
                Return Me.OutputPorts("OverrideSwitch")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property OverridePotentiometer As OutputPort
            Get
                Return Me.OutputPorts("OverridePotentiometer")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property EffectiveOutput As OutputPort
            Get
                Return Me.OutputPorts("EffectiveOutput")
            End Get

        End Property

        <Browsable(False)> Public ReadOnly Property ReliabilityOutput As OutputPort
            Get
                Return Me.OutputPorts("Reliability")
            End Get

        End Property


        ''' <summary>
        ''' Formats are assigned only after CreatePorts, because each format line reads a port
        ''' property that needs the named port to exist.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            Width = 156

            CreatePorts()

            ' Priority, Reliability and OverrideSwitch show values through named enumerations from
            ' GeneralEnumerationManager, while TimeLeft is in seconds, OverridePotentiometer is in
            ' volts and OutOfService is a boolean.
            Me.PriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")

            Me.TimeLeftOutput.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Seconds))
            Me.OutOfServiceOutput.Format = New BooleanFormat()

            Me.ReliabilityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")

            Me.OverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.OverrideSwitch")

            Me.OverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Volts))

        End Sub

        ''' <summary>
        ''' Deserialization path: after the base constructor has run with the serialized data,
        ''' CreatePorts builds the same ports as the parameterless constructor.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            CreatePorts()


        End Sub

        ''' <summary>
        ''' Adds three inputs and eight outputs, then wires dependencies and visibility; the later
        ''' steps need the ports already in the collections because they reach them by name.
        ''' </summary>
        Private Sub CreatePorts()

            Me.InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 2))
            Me.InputPorts.Add(New InputPort(Me, "OnFor", PortType.Numeric, False, 1))

            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "TimeLeft", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "OverrideSwitch", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "OverridePotentiometer", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "EffectiveOutput", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))

            ' Number is the input that every other port depends on; its configuration is cast to
            ' InputPortConfiguration to reach the dependency-only and offset settings.
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = - 1

            Me.InputInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.OnForInput.Configuration.InputDependencies.Add(Me.NumberInput)

            ' The loop covers all eight outputs added above, so each depends on Number; an output
            ' added after this loop would not get that dependency.
            For Each p As OutputPort In Me.OutputPorts
                p.Configuration.InputDependencies.Add(Me.NumberInput)
            Next

            Me.OutOutput.SetIsPrimary(True)

            ' Only Number, Input and Output stay visible; all other ports start hidden.
            Me.OnForInput.Visible = False
            Me.PriorityOutput.Visible = False
            Me.TimeLeftOutput.Visible = False
            Me.OnForInput.Visible = False
            Me.OutOfServiceOutput.Visible = False
            Me.OverrideSwitch.Visible = False
            Me.OverridePotentiometer.Visible = False
            Me.EffectiveOutput.Visible = False
            Me.ReliabilityOutput.Visible = False

        End Sub

        ''' <summary>
        ''' Clone builds a fresh instance through the parameterless constructor, so ports and
        ''' formats come from code, then passes it to CopyShapeProperties to carry over this shape's
        ''' properties.
        ''' </summary>
        Public Overrides Function Clone() As Shape

            Dim s As New GenericShortStackHardwareOutput
            CopyShapeProperties(s)
            Return s

        End Function

        ''' <summary>
        ''' Runs the base handling first; on a platform that is not a ShortStackPlatform, no port
        ''' changes here.
        ''' </summary>
        Protected Overrides Sub OnResourceAssigned()

            MyBase.OnResourceAssigned()

            If TypeOf (Project.DevicePlatform) Is ShortStackPlatform Then

                ' A port becomes program-only when the platform lacks the feature: on a platform
                ' that supports HOA but not extended IO, the three override outputs get
                ' SetProgramOnly(False) and Reliability gets SetProgramOnly(True).
                Me.OverrideSwitch.SetProgramOnly(Not Project.DevicePlatform.SupportsRequirement("HOA"))
                Me.OverridePotentiometer.SetProgramOnly(Not Project.DevicePlatform.SupportsRequirement("HOA"))
                Me.EffectiveOutput.SetProgramOnly(Not Project.DevicePlatform.SupportsRequirement("HOA"))
                ' The cast to ShortStackPlatform cannot fail because of the TypeOf check above.
                Me.ReliabilityOutput.SetProgramOnly(Not CType(Project.DevicePlatform, ShortStackPlatform).SupportsExtendedIO())

            End If

        End Sub

        ''' <summary>
        ''' Returns ShortStackHardwareOutput as the block type that this generic block corresponds
        ''' to through IGenericBlock.
        ''' </summary>
        Public Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType

            Return GetType(ShortStackHardwareOutput)

        End Function

    End Class

End Namespace
