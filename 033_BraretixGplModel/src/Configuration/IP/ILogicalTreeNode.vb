Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    ''' <summary>
    ''' A node of the IP logical tree: a folder, or an object that refers to a resource.
    ''' </summary>
    Public Interface ILogicalTreeNode
        Inherits ITreeNode(Of ILogicalTreeNode), IObjectPropertyContainer

        ''' <summary>
        ''' The logical tree holding the node.
        ''' </summary>
        Shadows ReadOnly Property Tree As LogicalTree

    End Interface

End Namespace
