' Represents a composite node whose children are its fields. Cloning creates a new node with the
' same info and field count, then clones each child under it, so the copy owns fresh children
' rather than shared ones.
Namespace Lon.Drf
    Public Class StructureTreeNode
        Inherits TreeNodeBase

        Private m_FieldCount As Integer
        Public ReadOnly Property FieldCount() As Integer
            Get
                Return m_FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property IsStructure() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(ByVal parent As TreeNodeBase, ByVal nodeInfo As NodeInfo, ByVal fieldCount As Integer)
            MyBase.New(parent, nodeInfo)
            m_FieldCount = fieldCount
        End Sub

        Friend Overrides Function InternalClone(ByVal owner As TreeNodeBase) As TreeNodeBase
            Dim clone = New StructureTreeNode(owner, Me.NodeInfo, m_FieldCount)
            CopyProperties(clone)

            If Me.Nodes IsNot Nothing Then
                For Each child In Me.Nodes
                    ' Each child is cloned with the new structure as its owner, so nested
                    ' structures recurse; scalar children come back at their starting minimum and
                    ' marked uninitialized.
                    clone.InternalAddNode(child.InternalClone(clone))
                Next
            End If

            Return clone
        End Function

    End Class

End Namespace
