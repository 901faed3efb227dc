' Defines a math-category block with one numeric input named Input and one numeric output named
' Output. Both constructors call CreatePorts after the base constructor, so a deserialized
' instance gets the same two ports as a new one.
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
<Serializable()>
<ContextualHelp(HelpId.Absolute)>
Public Class Absolute
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Absolute"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Absolute")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Math
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        CreatePorts()

    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreatePorts()
    End Sub

    Private Sub CreatePorts()
        InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))

        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
        ' The new instance already has its ports from its constructor, so only shape properties
        ' need copying onto it.
        Dim ouput As New Absolute()
        CopyShapeProperties(ouput)
        Return ouput
    End Function
End Class
End Namespace
