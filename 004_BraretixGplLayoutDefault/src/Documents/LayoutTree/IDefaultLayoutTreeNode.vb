' Defines a layout tree node that passes its own interface as the ITreeNode type argument, also
' inherits the shared property container, and adds an id, name, image and integrity check.
Imports Braretix.Shared.Collections

Namespace Documents.LayoutTree

    '==============================================================================
    Public Interface IDefaultLayoutTreeNode

        Inherits ITreeNode(Of IDefaultLayoutTreeNode)
        Inherits Braretix.Shared.Properties.IObjectPropertyContainer

        ReadOnly Property Id As String

        ReadOnly Property DisplayName As String

        Function GetImage() As System.Drawing.Bitmap

        Sub EnsureIntegrity()

    End Interface

End Namespace
