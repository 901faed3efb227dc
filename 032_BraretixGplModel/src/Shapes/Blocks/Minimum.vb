' Defines a math-category block with ten numeric inputs, Input1 to Input10, and one numeric
' output. Input1 and Input2 start visible and are created with True as the fourth argument. Input3
' to Input10 start hidden and are created with False. Automatic input-port priority assignment is
' disabled, and the ports carry no explicit priority. MinMaxAverage links to these inputs by name,
' so renaming them would break its links.
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks
<Serializable()>
<ContextualHelp(HelpId.Minimum)>
Public Class Minimum
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Minimum"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Minimum")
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
        ' For each i from 2 to 9, the port named Input(i+1) is added at index i and hidden at
        ' once. For example, i=9 gives Input10 at index 9.
        For i = 2 To 9
            InputPorts.Add(New InputPort(Me, "Input" & (i + 1), PortType.Numeric, False))
            InputPorts(i).Visible = False
        Next
        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
        Dim ouput As New Minimum()
        CopyShapeProperties(ouput)
        Return ouput
    End Function
End Class
End Namespace
