' A collapsible block with no inputs and one numeric output. Both constructors create that port
' before anything uses OutputPorts(0). Clone builds a fresh block and copies shape properties onto
' it.
Imports Braretix.Gpl.Info
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    <Serializable()>
    <ContextualHelp(116)>
    Public Class Startup
        Inherits CollapsibleBlock

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Startup"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Startup")
        End Function


        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        Public Sub New()
            CreatePorts()

            ' The Boolean format is set only here; the deserializing constructor does not set it.
            OutputPorts(0).Format = New BooleanFormat()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim copy As Startup = New Startup()
            CopyShapeProperties(copy)
            Return copy
        End Function

    End Class

End Namespace
