' Defines a math-category block with two numeric inputs and one numeric output. Input1 is given
' priority 2 and Input2 priority 1, the reverse of their list order. Both constructors create the
' same ports, and Clone copies shape properties onto a fresh instance.
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks
<Serializable()>
<ContextualHelp(HelpId.MODULUS)>
Public Class Modulus
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Modulus"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Modulus")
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
        ' The final argument is the priority: 2 for Input1 here, and 1 for Input2 on the next
        ' line.
        InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True, 2))
        InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True, 1))

        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
        Dim ouput As New Modulus()
        CopyShapeProperties(ouput)
        Return ouput
    End Function

End Class
End Namespace
