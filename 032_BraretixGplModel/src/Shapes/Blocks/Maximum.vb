' Defines a math-category block with one numeric output and ten numeric inputs, Input1 to Input10.
' Only Input1 and Input2 are visible and created with True as the fourth argument. The other eight
' are created with False and hidden. Like the other ten-input blocks here, it turns off automatic
' input-port priority assignment and gives its ports no explicit priority.
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks
<Serializable()>
<ContextualHelp(HelpId.MAXIMUM)>
Public Class Maximum
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Maximum"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Maximum")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Math
        End Get
    End Property

    Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation As Boolean
        Get
            Return False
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
        InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True))
        InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True))
        ' Each pass adds one port and then hides it through its index, which lines up only because
        ' indices 0 and 1 are already taken. For example, i=5 adds Input6 at index 5.
        For i = 2 To 9
            InputPorts.Add(New InputPort(Me, "Input" & (i + 1), PortType.Numeric, False))
            InputPorts(i).Visible = False
        Next
        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
        Dim ouput As New Maximum()
        CopyShapeProperties(ouput)
        Return ouput
    End Function
End Class
End Namespace
