' Acts as a pass-through block that stands in for an exported input port. Its constructor creates
' one input port and one output port, both typed like that port, and keeps the port so Input can
' return it. The block is left out of automatic debug points, needs no connection and has no
' image.
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.NeuronChip
    Public Class InputBuffer
        Inherits Block

        Private m_Input As ExportedInputPort

        ''' <summary>
        ''' Retrieves the reference to the input port of this block.
        ''' </summary>
        Public ReadOnly Property Input() As ExportedInputPort
            Get
                Return m_Input
            End Get
        End Property

        ''' <summary>
        ''' The setter discards the value, so the block stays out of automatic debug points whatever
        ''' a caller assigns.
        ''' </summary>
        Public Overrides Property CanGenerateAutomaticDebugPoint() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Buffer"
            End Get
        End Property
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Nothing
        End Function

        Public Overrides ReadOnly Property RequiresAtLeastOneConnection() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub New(ByVal input As ExportedInputPort)
            Me.InputPorts.Add(New InputPort(Me, "Input", input.Type))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", input.Type))
            m_Input = input
        End Sub

        Public Overrides Function Clone() As Shape
            ' The clone is built around the same m_Input, so its constructor gives it fresh ports
            ' of that port's type before the shape properties are copied.
            Dim obj As New InputBuffer(m_Input)

            Me.CopyShapeProperties(obj)

            Return obj
        End Function

        Public Overrides Sub CopyShapeProperties(ByVal toShape As Shape)
            MyBase.CopyShapeProperties(toShape)
        End Sub
    End Class
End Namespace
