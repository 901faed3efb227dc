' Defines a memory-element block with one input port and one output port, both created through the
' GenericMemoryElementBlock helpers with the value 48. The block reports InternalVariable as its
' prime block type. InputInput and OutputOutput fetch those ports by name and cast them to the
' exported port types. Both constructors call CreatePorts, so new and deserialized blocks get the
' same ports.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Gpl.Info.DeviceCorrection
Imports Braretix.Gpl.Model.CustomEnumerations

Imports Braretix.Shared.Drawing

Namespace Shapes.Blocks
    <Serializable()> <SinglePlatformRequirement("AdvancedPlatforms")> <ContextualHelp(587)> _
    Public Class GenericInternalVariable
        Inherits GenericMemoryElementBlock


        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Generic Internal Variable"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("VariableNumeric")
        End Function

        <Browsable(False)> _
        Public ReadOnly Property InputInput() As ExportedInputPort
            Get
                ' CType succeeds only if CreateMemoryElementInput registered an ExportedInputPort
                ' under "Input"; any other port type fails the cast.
                Return CType(Me.InputPorts("Input"), ExportedInputPort)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutputOutput() As ExportedOutputPort
            Get
                Return CType(Me.OutputPorts("Output"), ExportedOutputPort)
            End Get
        End Property

        Protected Overrides ReadOnly Property UsePriority() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New()
            CreatePorts()
            ' The width is set only on fresh creation; the deserialization constructor leaves it
            ' to the base constructor.
            Me.Width = 156
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' The names passed here are the keys that InputInput and OutputOutput look up.
            Me.CreateMemoryElementInput("Input", 48, True)
            Me.CreateMemoryElementOutput("Output", 48)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New GenericInternalVariable
            CopyShapeProperties(clon)
            Return clon
        End Function

        Public Overrides Function GetPrimeBlockType() As System.Type
            ' Returns InternalVariable rather than this class's own type.
            Return GetType(InternalVariable)
        End Function

    End Class
End Namespace
