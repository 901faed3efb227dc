Namespace Collections

    Public Enum TreeDepthFirstTraversalMode

        ''' <summary>
        ''' Values start at 1, so an unset field of this type matches neither mode.
        ''' </summary>
        PreOrder = 1
        PostOrder = 2
        ''' <summary> A node before its descendants, the order they are added in. </summary>
        NewDescendantsFirst = PreOrder
        ''' <summary> Descendants before their node, the order they are removed in. </summary>
        DescendantsFirst = PostOrder

    End Enum
End Namespace
