' Logic block built on Switch that reuses the first two input ports the Switch constructor
' created, renaming them Input0 and Input1 and setting them not required to be connected. Eight
' hidden inputs, Input2 to Input9, are inserted after them. The first ten ports are then given
' priorities 10 down to 1. CreateProperties is overridden with an empty body, so Switch's version
' does not run for this type.
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
<Serializable()>
<ContextualHelp(HelpId.Multiplexer)>
Public Class Multiplexer
    Inherits Switch

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Multiplexer"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("Multiplexer")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Logic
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

    Protected Overrides Sub CreateProperties()
        'Nothing
    End Sub


    Private Sub CreatePorts()
        ' This requires the Switch constructor to have already created at least three input ports,
        ' since indices 0, 1 and 2 are used.
        CType(InputPorts(0), InputPort).SetName("Input0")
        CType(InputPorts(1), InputPort).SetName("Input1")
        CType(InputPorts(0), InputPort).SetMustBeConnected(False)
        CType(InputPorts(1), InputPort).SetMustBeConnected(False)

        'Here we add some trick in order to have an input order compatible with SCPG
        CType(InputPorts(2), InputPort).SetPriority(11)

        'Hidding remaining port from input2 to input9
        For i = 2 To 9
            ' Each Insert at i pushes the port that was at index 2, the one given priority 11, one
            ' step right. After the loop it sits at index 10 with Input2 to Input9 at indices 2 to
            ' 9.
            InputPorts.Insert(i, New InputPort(Me, "Input" & i, PortType.Numeric, False))
            InputPorts(i).Visible = False
        Next

        'Back to initial order

        For i As Integer = 0 To 9
            ' Input0 gets 10, Input1 gets 9, down to Input9 with 1. The shifted Switch port at
            ' index 10 is outside this loop and keeps 11.
            CType(InputPorts(i), InputPort).SetPriority(10 - i)
        Next
    End Sub

    Public Overrides Function Clone() As Shape
        Dim ret As New Multiplexer()
        CopyShapeProperties(ret)
        Return ret
    End Function

End Class
End Namespace
