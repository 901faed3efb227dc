Namespace Collections

    Public Enum TreeDepthFirstTraversalMode

        ''' <summary>
        ''' Values start at 1, so an unset field of this type matches neither mode.
        ''' </summary>
        PreOrder = 1
        PostOrder = 2

    End Enum
End Namespace
