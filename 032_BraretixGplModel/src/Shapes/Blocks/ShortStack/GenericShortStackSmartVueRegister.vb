' Defines a generic memory-element block that carries both ShortStack and ComSensor platform
' requirements and has one input plus Output and Update outputs, made through the base class
' helpers CreateMemoryElementInput and CreateMemoryElementOutput. It tells the base class to use a
' module but no priority. The parameterless constructor also sets the width and gives Update a
' boolean format. GetPrimeBlockType points at ShortStackSmartVueModule.
Imports Braretix.Gpl.Shared
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Gpl.Info
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Shared.Localization

Namespace Shapes.Blocks.ShortStack

    <Serializable> <SinglePlatformRequirement("ShortStack")> <SinglePlatformRequirement("ComSensor")> <ContextualHelp(974)> _
    Public Class GenericShortStackSmartVueRegister
        Inherits GenericMemoryElementBlock


        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic ComSensor Value"
            End Get
        End Property


        Protected Overrides Function InternalGetImage() As System.Drawing.Image

            Return GetBlockImage("SmartSensorInput")

        End Function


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
        ''' Update is an exported output in the collection under the name Update; the constructor
        ''' gives it a boolean format.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property UpdateOutput As ExportedOutputPort
            Get
                Return Me.OutputPorts("Update")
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

            Me.Width = 156

            ' The format line comes after CreatePorts because UpdateOutput needs the Update port
            ' to exist.
            Me.UpdateOutput.Format = New BooleanFormat()

        End Sub

        ''' <summary>
        ''' Deserialization path: CreatePorts rebuilds the three ports, without the width and format
        ''' steps of the parameterless constructor.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            MyBase.New(info, context)

            CreatePorts()

        End Sub

        Private Sub CreatePorts()

            ' Input and Output share one number argument, and Update is created with a different
            ' one.
            Me.CreateMemoryElementInput("Input", 83, False)
            Me.CreateMemoryElementOutput("Output", 83)
            Me.CreateMemoryElementOutput("Update", 108)

        End Sub

        ''' <summary>
        ''' Clone builds a fresh instance through the parameterless constructor and passes it to
        ''' CopyShapeProperties.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim c As New GenericShortStackSmartVueRegister()
            CopyShapeProperties(c)
            Return c
        End Function

        ''' <summary>
        ''' Overrides the base GetPrimeBlockType; the ComSensor condition block returns the same
        ''' ShortStackSmartVueModule type.
        ''' </summary>
        Public Overrides Function GetPrimeBlockType() As Type

            Return GetType(ShortStack.ShortStackSmartVueModule)

        End Function

    End Class

End Namespace
