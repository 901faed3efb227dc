' Defines a generic memory-element block that carries both ShortStack and ComSensor platform
' requirements and has one input and one output, made through the base class helpers
' CreateMemoryElementInput and CreateMemoryElementOutput. It tells the base class to use a module
' but no priority. Both constructors build the same two ports, and GetPrimeBlockType points at
' ShortStackSmartVueModule.
Imports Braretix.Gpl.Shared
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Info
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Shared.Localization

Namespace Shapes.Blocks.ShortStack

    <Serializable> <SinglePlatformRequirement("ShortStack")> <SinglePlatformRequirement("ComSensor")> <ContextualHelp(909)> _
    Public Class GenericShortStackSmartVueCondition
        Inherits GenericMemoryElementBlock


        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic ComSensor Condition"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("SmartSensorInput")
        End Function

        ''' <summary>
        ''' The ports are exposed as exported port types; the property returns the collection entry
        ''' named Input made in CreatePorts.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property InputInput As ExportedInputPort
            Get
                Return Me.InputPorts("Input")
            End Get
        End Property

        <Browsable(False)> Public ReadOnly Property OutputOutput As ExportedOutputPort
            Get
                Return Me.OutputPorts("Output")
            End Get
        End Property

        ''' <summary>
        ''' UsePriority and UseModule are overrides read by GenericMemoryElementBlock; this block
        ''' reports no priority but a module.
        ''' </summary>
        Protected Overrides ReadOnly Property UsePriority() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property UseModule() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New()

            MyBase.New()

            CreatePorts()

            Me.Width = 180

        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            CreatePorts()

        End Sub


        Private Sub CreatePorts()

            ' Input and Output are created with the same number argument, and the input also
            ' passes False.
            Me.CreateMemoryElementInput("Input", 84, False)
            Me.CreateMemoryElementOutput("Output", 84)

        End Sub

        ''' <summary>
        ''' Clone builds a fresh instance through the parameterless constructor and passes it to
        ''' CopyShapeProperties.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim c As New GenericShortStackSmartVueCondition()
            CopyShapeProperties(c)
            Return c
        End Function

        ''' <summary>
        ''' Overrides the base GetPrimeBlockType; the ComSensor value block returns the same
        ''' ShortStackSmartVueModule type.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As Type

            Return GetType(ShortStack.ShortStackSmartVueModule)

        End Function


    End Class

End Namespace
