' Defines the editor-group node, the level between a sheet and its editors. It accepts only
' DefaultLayoutEditorNode children and refuses anything else by throwing from OnChildInserting,
' using the same CanInsertChildNode test that callers can query before inserting.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree
    ''' <summary>
    ''' A named group of variable editors on a sheet.
    ''' </summary>
    <XmlElementName("EditorGroupNode")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutEditorGroupNode
        Inherits GenericLayoutNode

        ''' <summary>
        ''' Overrides the base image name so group nodes get their own image key.
        ''' </summary>
        Protected Overrides ReadOnly Property ImageName As String
            Get
                Return "EditorGroup"
            End Get
        End Property

        Public Sub New()
            Me.New("New Group")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
            ' Throwing here aborts the insert, and the exception carries the refused node.
            If Not CanInsertChildNode(e.Element) Then
                Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
            End If
        End Sub

        Public Overrides Function CanInsertChildNode(childToInsert As IDefaultLayoutTreeNode) As Boolean
            Return TypeOf childToInsert Is DefaultLayoutEditorNode
        End Function
    End Class
End Namespace
