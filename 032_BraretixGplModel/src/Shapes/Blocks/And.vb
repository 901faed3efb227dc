Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    ''' <summary>
    ''' Logical AND block with ten inputs; two are shown by default and the other eight are hidden.
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(141)> _
    Public Class [And]
        Inherits Block

#Region "Specific Shape Properties"

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "And"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("LogicalAnd")
        End Function

        ''' <summary>
        ''' Get the specified category for the current block.
        ''' </summary>
        ''' <returns>The block's category.</returns>
        ''' <remarks>Overriden to specify a Category for a Block.</remarks>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Logic
            End Get
        End Property 'Category

        ''' <summary>
        ''' Returns True if this block type supports automatic assignation of priority to its input ports, and false otherwise.
        ''' </summary>
        ''' <returns>True if this block type supports automatic assignation of priority to its input ports, and false otherwise.</returns>
        Public Overrides ReadOnly Property AllowInputPortPriorityAutoAssignation() As Boolean
            Get
                ' Opts this block out of automatic priority assignment on its inputs.
                Return False
            End Get
        End Property

#End Region

#Region "Constructor/Destructor"

        Public Sub New()
            CreatePorts()
            ' OutputPorts(0) is "Output", the only output CreatePorts adds. The Boolean format is
            ' applied only to new blocks.
            Me.OutputPorts(0).Format = New BooleanFormat()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region

        Private Sub CreatePorts()
            ' Only Input1 and Input2 pass True as the fourth argument.
            Me.InputPorts.Add(New InputPort(Me, "Input1", PortType.Numeric, True))
            Me.InputPorts.Add(New InputPort(Me, "Input2", PortType.Numeric, True))
            Me.InputPorts.Add(New InputPort(Me, "Input3", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Input4", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Input5", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Input6", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Input7", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Input8", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Input9", PortType.Numeric, False))
            Me.InputPorts.Add(New InputPort(Me, "Input10", PortType.Numeric, False))

            ' Zero-based indices 2 to 9 are Input3 to Input10, so Input1 and Input2 stay visible.
            ' Adding inputs means updating this range.
            For i As Integer = 2 To 9
                Me.InputPorts(i).Visible = False
            Next

            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim cloned As New [And]
            CopyShapeProperties(cloned)
            Return cloned
        End Function

    End Class
End Namespace
