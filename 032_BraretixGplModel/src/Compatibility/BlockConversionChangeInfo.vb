Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compatibility

    ''' <summary>
    ''' Provides info about a change that has occurred to a specific block.
    ''' </summary>
    Public Class BlockConversionChangeInfo

        Private m_OldBlock As Block
        Private m_NewBlock As Block
        ''' <summary>
        ''' Both link lists start empty and are filled before the old block is removed. They
        ''' therefore keep the connections that existed before conversion.
        ''' </summary>
        Private m_OldInputLinks As New LinkCollection
        Private m_OldOutputLinks As New LinkCollection

        ''' <summary>
        ''' Gets or sets the old block.
        ''' </summary>
        Public Property OldBlock As Block
            Get
                Return m_OldBlock
            End Get
            Set(value As Block)
                m_OldBlock = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the new block.
        ''' </summary>
        Public Property NewBlock As Block
            Get
                Return m_NewBlock
            End Get
            Set(value As Block)
                m_NewBlock = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the links that were ending in input ports of the old block.
        ''' </summary>
        Public ReadOnly Property OldInputLinks As LinkCollection
            Get
                Return m_OldInputLinks
            End Get
        End Property

        ''' <summary>
        ''' Gets the links that were starting by an output port of the old block.
        ''' </summary>
        Public ReadOnly Property OldOutputLinks As LinkCollection
            Get
                Return m_OldOutputLinks
            End Get
        End Property

        ''' <summary>
        ''' Creates a new BlockConversionChangeInfo instance.
        ''' </summary>
        Public Sub New(ByVal oldBlock As Block, ByVal newBlock As Block)
            ' Goes through the property setters. Either block may be Nothing, since no check is
            ' made.
            Me.OldBlock = oldBlock
            Me.NewBlock = newBlock
        End Sub

    End Class

End Namespace
