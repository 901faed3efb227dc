Namespace CodeLibrary


    ''' <summary>
    ''' Values are fixed at construction and have no setters. ParentNode is the node whose
    ''' collection changed; on removal Node.Parent is already Nothing.
    ''' </summary>
    Public Class CodeLibraryNodeEventArgs
        Inherits EventArgs
        

        Private m_Node As CodeLibraryNode
        Private m_ParentNode As CodeLibraryNode
        Private m_CodeLibrary As CodeLibrary

        ''' <summary>
        ''' The node that triggered the event.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Node() As CodeLibraryNode
            Get
                Return m_Node
            End Get
        End Property


        ''' <summary>
        ''' The parent node of the node that triggered the event.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ParentNode() As CodeLibraryNode
            Get
                Return m_ParentNode
            End Get
        End Property

        ''' <summary>
        ''' The code library.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property CodeLibrary() As CodeLibrary
            Get
                Return m_CodeLibrary
            End Get
        End Property

        Sub New(ByVal node As CodeLibraryNode, ByVal parentNode As CodeLibraryNode, ByVal codeLibrary As CodeLibrary)

            m_Node = node
            m_ParentNode = parentNode
            m_CodeLibrary = codeLibrary

        End Sub

    End Class


End Namespace
