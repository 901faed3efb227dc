' Wraps the DefaultLayoutEditorNode given at construction and exposes it read-only as ModelObject.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

Namespace Views.Template.UIGeneration

    Public Class DefaultLayoutEditorInfo

        Private m_ModelObject As DefaultLayoutEditorNode

        Public ReadOnly Property ModelObject As DefaultLayoutEditorNode
            Get
                Return m_ModelObject
            End Get
        End Property

        Public Sub New(editorNode As DefaultLayoutEditorNode)
            m_ModelObject = editorNode
        End Sub
    End Class

End Namespace
