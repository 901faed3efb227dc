Namespace Collections

    ''' <summary>
    ''' The child node list of a tree node container; it knows its owner, the owning node and tree.
    ''' </summary>
    Public Interface ITreeNodeCollection(Of T As ITreeNode(Of T))
        Inherits IList(Of T), ISortable(Of T)

        ReadOnly Property Owner As ITreeNodeContainer(Of T)
        ReadOnly Property OwningNode As ITreeNode(Of T)
        ReadOnly Property OwningTree As ITree(Of T)

        ''' <summary> Whether added or renamed nodes are kept uniquely named. </summary>
        Property EnsureNamesUnique As Boolean
        ''' <summary> The text put between a name and the number that makes it unique. </summary>
        Property UniqueNameNumberSeparator As String

    End Interface
End Namespace
