' Abstract base for the ShortStack generic value blocks: it defines a required Number input, an
' Input port and three outputs, and makes Input and each output depend on Number. Subclasses such
' as the numeric and Boolean values add only name, image, width and output format, and supply
' GetPrimeBlockType. Both constructors call CreatePorts, but only the designer constructor sets
' the Boolean format on OutOfService.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes.Blocks.ShortStack

    <Serializable(), SinglePlatformRequirement("ShortStack")>
    Public MustInherit Class GenericShortStackValueObject
        Inherits Block
        Implements IGenericBlock

        ''' <summary>
        ''' Left to each concrete value block, which returns its specific counterpart type.
        ''' </summary>
        Public MustOverride Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

#Region " Ports "

        <Browsable(False)>
        Public ReadOnly Property InputInput() As InputPort
            Get
                Return InputPorts("Input")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property NumberInput() As InputPort
            Get
                Return InputPorts("Number")
            End Get
        End Property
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
        Public ReadOnly Property Update() As OutputPort
            Get
                Return OutputPorts("Update")
            End Get
        End Property

#End Region

        Public Sub New()
            MyBase.New()
            ' Subclass constructors run after this and overwrite it; both numeric and Boolean
            ' values set 144, so 132 is replaced.
            Width = 132

            CreatePorts()
            ' Set after CreatePorts because the port must exist; the deserialization path skips
            ' this.
            OutOfServiceOutput.Format = New BooleanFormat
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' GenericShortStackValueObject inputs.
            'Required:
            InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False))
            ' Outputs.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))
            ' Set as dependency only
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
            ' Set input dependencies
            InputInput.Configuration.InputDependencies.Add(NumberInput)
            ' The loop follows all three OutputPorts.Add calls, so Output, OutOfService and Update
            ' each depend on Number.
            For Each elem As OutputPort In OutputPorts
                elem.Configuration.InputDependencies.Add(NumberInput)
            Next
            ' Some have been made invisible. We'll have to show them explicitly when needed.
            OutOfServiceOutput.Visible = False
            ' Update is a port property here, not a method; it is hidden like OutOfService but
            ' keeps its Number dependency.
            Update.Visible = False
        End Sub

    End Class

End Namespace
