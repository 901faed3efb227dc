' Two concrete ShortStack generic network-variable blocks, one for an output and one for an input,
' plus a type converter that turns text into a TypeFormatInfo. Each block builds its ports in
' CreatePorts from both constructors, marks Number and FieldNumber as dependency-only, defaults
' FieldNumber to 1 and records which ports depend on which inputs, including conditional links
' hung off the default values. The shared base saves Format as its full name string and rebuilds
' it from that string on load. Clone copies Format by cloning it, and the converter uses the same
' string constructor.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Serialization

Namespace Shapes.Blocks.ShortStack

    ''' <summary>
    ''' Represents the external interface of a network variable output for a ShortStack.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(821)>
    Public Class GenericShortStackNetworkVariableOutput
        Inherits GenericShortStackNetworkVariable

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Network Variable Output"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("NetworkVariableOutput")
        End Function

#Region " Ports "

        <Browsable(False)>
        Public ReadOnly Property NumberInput() As InputPort
            Get
                Return InputPorts("Number")
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property InputInput() As InputPort
            Get
                Return InputPorts("Input")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FieldNumberInput() As InputPort
            Get
                Return InputPorts("FieldNumber")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TriggerInput() As InputPort
            Get
                Return InputPorts("Trigger")
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property OutputOutput() As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TypeIndexOutput() As OutputPort
            Get
                Return OutputPorts("TypeIndex")
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Input and Output, the two ports the base Format setter writes to, are created here, so
        ''' Format can be assigned once construction finishes.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CreatePorts()
            Width = 192
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Ports are rebuilt rather than read back; the saved Format string is handled by the
            ' base class's SetObjectData.
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' GenericShortStackNetworkVariableOutput inputs:
            ' Required:
            InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True, 1))
            ' The last constructor argument runs Number 1, FieldNumber 2, Input 3, Trigger 4,
            ' which differs from the order the ports are added in.
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 3))
            InputPorts.Add(New InputPort(Me, "FieldNumber", PortType.Numeric, False, 2))
            InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, 4))

            ' Outputs
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            ' TypeIndex is later wired to Number alone, while Output also depends on FieldNumber.
            OutputPorts.Add(New OutputPort(Me, "TypeIndex", PortType.Numeric))

            'Make the trigger input invisible
            TriggerInput.Visible = False

            ' Set defaults
            FieldNumberInput.DefaultValue = New DefaultValueInfo(1.0R)

            ' Set as dependency only
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            ' Number and FieldNumber are both dependency-only with offset -1; the input block
            ' repeats this pair and adds FanInNumber as dependency-only without an offset.
            CType(FieldNumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
            CType(FieldNumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

            ' Set input dependencies
            InputInput.Configuration.InputDependencies.Add(NumberInput)
            ' Input depends on both Number and FieldNumber, while Trigger depends on Number alone.
            InputInput.Configuration.InputDependencies.Add(FieldNumberInput)

            TriggerInput.Configuration.InputDependencies.Add(NumberInput)

            OutputOutput.Configuration.InputDependencies.Add(NumberInput)
            OutputOutput.Configuration.InputDependencies.Add(FieldNumberInput)

            TypeIndexOutput.Configuration.InputDependencies.Add(NumberInput)

            ' Handle conditional dependencies.

            ' Field number has 1 special case: input from app program =0
            FieldNumberInput.DefaultValue.ConditionalLinkedPorts.Add(InputInput)
            ' Input and Output are both conditionally linked to FieldNumber's default of 1.0; that
            ' DefaultValueInfo must be assigned above before these Add calls, since they go
            ' through it.
            FieldNumberInput.DefaultValue.ConditionalLinkedPorts.Add(OutputOutput)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim newBlock As New GenericShortStackNetworkVariableOutput
            CopyShapeProperties(newBlock)
            ' Assigning through the Format property rather than the field runs the base setter, so
            ' the copy's output format and unit conversions are rebuilt from a cloned
            ' TypeFormatInfo instead of sharing this block's instance. With no format, the copy
            ' keeps Nothing and the setter is not run.
            If Me.Format IsNot Nothing Then newBlock.Format = Me.Format.Clone
            Return newBlock
        End Function

        Public Overrides Function GetPrimeBlockType() As System.Type
            ' Fills the base's MustOverride GetPrimeBlockType, which the base exposes as
            ' IGenericBlock.GetPrimeBlockType.
            Return GetType(ShortStackNetworkVariableOutput)
        End Function

    End Class

    ''' <summary>
    ''' Represents the external interface of a network variable input for a ShortStack.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(820)>
    Public Class GenericShortStackNetworkVariableInput
        Inherits GenericShortStackNetworkVariable

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Network Variable Input"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("NetworkVariableInput")
        End Function

#Region " Ports "

        <Browsable(False)>
        Public ReadOnly Property NumberInput() As InputPort
            Get
                Return InputPorts("Number")
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property InputInput() As InputPort
            Get
                Return InputPorts("Input")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FieldNumberInput() As InputPort
            Get
                Return InputPorts("FieldNumber")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FanInNumberInput() As InputPort
            Get
                Return InputPorts("FanInNumber")
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property OutputOutput() As OutputPort
            Get
                Return OutputPorts("Output")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FanInCount() As OutputPort
            Get
                Return OutputPorts("FanInCount")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ComFailureOutput() As OutputPort
            Get
                Return OutputPorts("ComFailure")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property UpdateOutput() As OutputPort
            Get
                Return OutputPorts("Update")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SubnetNodeIdOutput() As OutputPort
            Get
                Return OutputPorts("SubnetNodeId")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TypeIndexOutput() As OutputPort
            Get
                Return OutputPorts("TypeIndex")
            End Get
        End Property

#End Region

        Public Sub New()
            MyBase.New()
            CreatePorts()
            Width = 192
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' GenericShortStackNetworkVariableInput inputs:
            ' Required:
            InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True, 1))
            ' Argument values here are Number 1, FieldNumber 2, FanInNumber 3, Input 4, so Input
            ' takes 4, where the output block gives 4 to Trigger.
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 4))
            InputPorts.Add(New InputPort(Me, "FieldNumber", PortType.Numeric, False, 2))
            InputPorts.Add(New InputPort(Me, "FanInNumber", PortType.Numeric, False, 3))

            ' Outputs.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "TypeIndex", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "FanInCount", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "ComFailure", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))
            ' Only Output and TypeIndex stay visible; the other four outputs are hidden at the end
            ' of this method.
            OutputPorts.Add(New OutputPort(Me, "SubnetNodeId", PortType.Numeric))

            ' Set as dependency only
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            CType(FieldNumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            ' FanInNumber is dependency-only but, unlike Number and FieldNumber, gets no offset.
            CType(FanInNumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
            CType(FieldNumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1

            ' Create fan-in input default value.
            FanInNumberInput.DefaultValue = New DefaultValueInfo()

            ' Set default field number input to 1.
            FieldNumberInput.DefaultValue = New DefaultValueInfo(1.0R)

            ' Set input dependencies
            InputInput.Configuration.InputDependencies.Add(NumberInput)
            InputInput.Configuration.InputDependencies.Add(FieldNumberInput)

            OutputOutput.Configuration.InputDependencies.Add(NumberInput)
            OutputOutput.Configuration.InputDependencies.Add(FieldNumberInput)
            ' Output depends on all three numeric selectors, while Input depends only on Number
            ' and FieldNumber.
            OutputOutput.Configuration.InputDependencies.Add(FanInNumberInput)

            ' Handle conditional dependencies.

            ' Fan-in can have 1 special case: network variable input has no default value.
            FanInNumberInput.DefaultValue.ConditionalLinkedPorts.Add(OutputOutput)

            ' Field number has 1 special case: input from app program =0
            FieldNumberInput.DefaultValue.ConditionalLinkedPorts.Add(InputInput)
            FieldNumberInput.DefaultValue.ConditionalLinkedPorts.Add(OutputOutput)

            ' TypeIndex, FanInCount and Update depend on Number alone.
            TypeIndexOutput.Configuration.InputDependencies.Add(NumberInput)

            FanInCount.Configuration.InputDependencies.Add(NumberInput)

            UpdateOutput.Configuration.InputDependencies.Add(NumberInput)

            ComFailureOutput.Configuration.InputDependencies.Add(NumberInput)
            ' ComFailure and SubnetNodeId depend on Number and FanInNumber, and each is also added
            ' to FanInNumber's conditional links, giving three such links in all: Output,
            ' ComFailure and SubnetNodeId.
            ComFailureOutput.Configuration.InputDependencies.Add(FanInNumberInput)
            ' fan-in can have 1 special case
            FanInNumberInput.DefaultValue.ConditionalLinkedPorts.Add(ComFailureOutput)

            SubnetNodeIdOutput.Configuration.InputDependencies.Add(NumberInput)
            SubnetNodeIdOutput.Configuration.InputDependencies.Add(FanInNumberInput)
            ' fan-in can have 1 special case
            FanInNumberInput.DefaultValue.ConditionalLinkedPorts.Add(SubnetNodeIdOutput)

            ' Some have been made invisible. We'll have to show them explicitly when needed.
            FanInCount.Visible = False

            UpdateOutput.Visible = False

            ComFailureOutput.Visible = False

            SubnetNodeIdOutput.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape
            Dim newBlock As New GenericShortStackNetworkVariableInput
            CopyShapeProperties(newBlock)
            ' As in the output block, Format is cloned and assigned through the property so the
            ' setter rebuilds the copy's formats.
            If Me.Format IsNot Nothing Then newBlock.Format = Me.Format.Clone
            Return newBlock
        End Function

        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(ShortStackNetworkVariableInput)
        End Function

    End Class

    ''' <summary>
    ''' A ComponentModel TypeConverter that accepts strings and builds a TypeFormatInfo from them;
    ''' other source types are left to the base TypeConverter.
    ''' </summary>
    Public Class GenericNetworkVariableFormatTypeConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then
                Return True
            Else
                Return MyBase.CanConvertFrom(context, sourceType)
            End If
        End Function

        Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            ' TryCast gives Nothing for any non-string value, so a non-string and an empty string
            ' both return Nothing; for example, "" gives Nothing, while a non-empty name goes to
            ' the TypeFormatInfo constructor, the same way the base's SetObjectData rebuilds
            ' Format from the saved name.
            Dim str As String = TryCast(value, String)
            If String.IsNullOrEmpty(str) Then Return Nothing
            Return New Braretix.Network.Data.Lon.TypeFormatInfo(str)
        End Function

    End Class

End Namespace
