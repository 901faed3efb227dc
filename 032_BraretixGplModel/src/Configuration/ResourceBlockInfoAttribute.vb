' Class attribute that names a block type and lazily supplies one shared instance of it.
Namespace Configuration
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class ResourceBlockInfoAttribute
        Inherits Attribute

        Private m_BlockType As Type
        Public ReadOnly Property BlockType As Type
            Get
                Return m_BlockType
            End Get
        End Property

        Private m_Block As Shapes.Blocks.Block
        Public ReadOnly Property Block As Shapes.Blocks.Block
            Get
                ' Created on first read through the type's parameterless constructor and then
                ' cached, so later reads return the same block. A type that isn't a Block, or has
                ' no such constructor, throws on first read.
                If Me.m_Block Is Nothing Then
                    m_Block = DirectCast(Activator.CreateInstance(Me.m_BlockType), Shapes.Blocks.Block)
                End If
                Return m_Block
            End Get
        End Property

        Public Sub New(blockType As Type)
            m_BlockType = blockType
        End Sub
    End Class
End Namespace
