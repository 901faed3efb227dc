Namespace Compilation.StackBased
    ''' <summary>
    ''' Stores information about a Block and one of its associated Output port
    ''' </summary>
    ''' <remarks>This class is used internally and you should never instance it manually, except when
    ''' implementing the CalculateOutputValue method on a Block</remarks>
    Public Class BlockOutputInfo
        ''' <summary>
        ''' Pairs a block with one of its outputs. Both references are stored as given, with no
        ''' check that the port belongs to the block or that either is non-Nothing.
        ''' </summary>
        Private m_Block As Shapes.Blocks.Block
        Private m_Output As Shapes.Blocks.IOutputPort

        ''' <summary>
        ''' Gets the block
        ''' </summary>
        ''' <value></value>
        ''' <returns>A Block shape</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Block() As Shapes.Blocks.Block
            Get
                Return m_Block
            End Get
        End Property

        ''' <summary>
        ''' Gets the output port
        ''' </summary>
        ''' <value></value>
        ''' <returns>An output port</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Output() As Shapes.Blocks.IOutputPort
            Get
                Return m_Output
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        ''' <param name="block">The Block we want to refer to</param>
        ''' <param name="output">The Output of the Block we want to refer to</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal block As Shapes.Blocks.Block, ByVal output As Shapes.Blocks.IOutputPort)
            ' The fields are never reassigned after construction, so an instance always refers to
            ' the same block and port.
            m_Block = block
            m_Output = output
        End Sub
    End Class
End Namespace
