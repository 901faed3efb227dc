' Defines a ShortStack-only generic timer block with Number, Input, InitValue and Reset inputs and
' one Output. CreatePorts makes Number and InitValue dependency-only and ties Input, Reset and
' Output to Number. It also makes Reset depend on InitValue and links InitValue's default value to
' Reset. Reset and InitValue start hidden, leaving Number, Input and Output visible. Clone builds
' a new instance and copies shape properties, and GetPrimeBlockType points at ShortStackTimer.
Imports Braretix.Gpl.Shared
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Info
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.ShortStack

    <Serializable, SinglePlatformRequirement("ShortStack")> <ContextualHelp(551)> _
    Public Class GenericShortStackTimer
        Inherits Block
        Implements IGenericBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Timer"
            End Get
        End Property

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Generics
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("Timer")
        End Function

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

        <Browsable(False)> Public ReadOnly Property ResetInput As InputPort
            Get
                Return Me.InputPorts("Reset")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property InitValueInput As InputPort
            Get
                Return Me.InputPorts("InitValue")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property OutputOutput As OutputPort
            Get
                Return Me.OutputPorts("Output")
            End Get
        End Property

        ''' <summary>
        ''' Width is set before CreatePorts here, and no port formats are assigned in this block.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            Me.Width = 120

            CreatePorts()

        End Sub

        ''' <summary>
        ''' Deserialization path: after the base constructor has run with the serialized data,
        ''' CreatePorts rebuilds the same ports and links.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            CreatePorts()

        End Sub

        ''' <summary>
        ''' Creates the ports first, because every configuration step afterwards reaches them
        ''' through name-based properties.
        ''' </summary>
        Private Sub CreatePorts()

            ' Each input passes a fifth argument of 1 to 4, while the Add order is Number, Input,
            ' InitValue, Reset.
            Me.InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True, 1))
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 4))
            Me.InputPorts.Add(New InputPort(Me, "InitValue", PortType.Numeric, False, 2))
            Me.InputPorts.Add(New InputPort(Me, "Reset", PortType.Numeric, False, 3))

            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            'timer number
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
            ' Number gets the -1 dependency offset used by the other generic blocks; InitValue is
            ' made dependency-only as well, but gets no offset.
            CType(Me.NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = - 1

            'init value
            CType(Me.InitValueInput.Configuration, InputPortConfiguration).DependencyOnly = True

            ' Input and Reset depend on Number, and Reset additionally depends on InitValue.
            Me.InputInput.Configuration.InputDependencies.Add(Me.NumberInput)
            Me.ResetInput.Configuration.InputDependencies.Add(Me.NumberInput)
            'same for init value and reset
            Me.ResetInput.Configuration.InputDependencies.Add(Me.InitValueInput)
            ' A new DefaultValueInfo replaces InitValue's default value before Reset is added to
            ' its ConditionalLinkedPorts; in the reverse order the link would go to the discarded
            ' object.
            Me.InitValueInput.DefaultValue = New DefaultValueInfo()

            'the output is updated on the same condition as reset
            Me.OutputOutput.Configuration.InputDependencies.Add(Me.NumberInput)

            'init value is connected to the reset
            Me.InitValueInput.DefaultValue.ConditionalLinkedPorts.Add(Me.ResetInput)

            ' Hiding Reset and InitValue leaves only Number, Input and Output visible by default.
            Me.ResetInput.Visible = False
            Me.InitValueInput.Visible = False

        End Sub


        ''' <summary>
        ''' Clone builds a fresh instance through the parameterless constructor, so ports and links
        ''' come from code, then passes it to CopyShapeProperties.
        ''' </summary>
        Public Overrides Function Clone() As Shape

            Dim gt As New GenericShortStackTimer()
            CopyShapeProperties(gt)
            Return gt

        End Function

        ''' <summary>
        ''' Returns ShortStackTimer as the block type that this generic block corresponds to through
        ''' IGenericBlock.
        ''' </summary>
        Public Function GetPrimeBlockType() As Type Implements IGenericBlock.GetPrimeBlockType

            Return GetType(ShortStackTimer)

        End Function

    End Class

End Namespace
