' Defines a math-category block with up to ten numeric inputs and one numeric output. Input1 and
' Input2 are created visible with True as the fourth argument. Input3 to Input10 are created with
' False and hidden, so a new block shows only two inputs. Automatic input-port priority assignment
' is switched off, and no port here is given an explicit priority.
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks
<Serializable()>
<ContextualHelp(HelpId.AVERAGE)>
Public Class Average
    Inherits Block

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Average"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Average")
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
        ' The index i, from 2 to 9, is both the list position and one less than the number in the
        ' name: i=2 adds Input3 at index 2 and i=9 adds Input10 at index 9. InputPorts(i) only
        ' reaches the port just added because the two Adds above filled indices 0 and 1.
        For i = 2 To 9
            InputPorts.Add(New InputPort(Me, "Input" & (i + 1), PortType.Numeric, False))
            InputPorts(i).Visible = False
        Next
        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
        Dim ouput As New Average()
        CopyShapeProperties(ouput)
        Return ouput
    End Function
End Class
End Namespace
