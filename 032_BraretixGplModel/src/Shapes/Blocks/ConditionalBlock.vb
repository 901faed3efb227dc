' Abstract composite-block base that gives every subclass a numeric input named Enabled with
' priority 1. Both constructors subscribe to InputPorts.Inserted before creating ports, and each
' inserted port is then passed to ValidatePortOrder. CreateExportedInput adds an exported input
' that is linked to an inner block's input.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks

<Serializable()>
Public MustInherit Class ConditionalBlock
    Inherits CompositeBlock
    Implements IPermanentOutputs

    Private Const EnabledPortName As String = "Enabled"

    <Browsable(False)>
    Public ReadOnly Property EnabledPort As InputPort
        Get
            Return InputPorts(EnabledPortName)
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        AddHandler InputPorts.Inserted, AddressOf OnPortsInserted
        CreatePorts()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        AddHandler InputPorts.Inserted, AddressOf OnPortsInserted
        CreatePorts()
    End Sub

    Private Sub CreatePorts()
        InputPorts.Add(New InputPort(Me, EnabledPortName, PortType.Numeric, True, 1))
    End Sub

    Public Overrides Function CreateExportedInput(fromBlockInput As IInputPort, name As String) As ExportedInputPort
        Dim ep As ExportedInputPort = New ExportedInputPort(Me, name, fromBlockInput.Type)
        ' The port is inserted one place before the current last input port. For example, with
        ' only Enabled present (Count 1), the new port goes to index 0, ahead of Enabled.
        InputPorts.Insert(InputPorts.Count - 1, ep)
        Block.CreateLink(ep, fromBlockInput)
        Return ep
    End Function

    Private Sub OnPortsInserted(sender As Object, e As PowerListEventArgs(Of IPort))
        ValidatePortOrder(e.Element)
    End Sub

End Class
End Namespace
