' A layout-tree node that wraps an ITemplate model. Its display name and explorer text both come
' from the template's Name, and it accepts only panel and editor-group nodes as children.
Imports Braretix.Gpl.Layout.Default.Views.Template
Imports Braretix.Gpl.Info.Model.Template
Imports Braretix.Gpl.Model
Imports System.Windows.Forms
Imports System.Drawing
Imports Braretix.Gpl.Info

Namespace Documents.LayoutTree
	Public Class DefaultLayoutTemplateNode
		Inherits GenericLayoutNode

#Region " Construction (bNOV)"

		Public Sub New(ByVal model As ITemplate, ByVal layoutdoc As DefaultLayoutTreeDocument)
			MyBase.New(model, layoutdoc)
		End Sub

#End Region

#Region " Properties (bNOV)"

#Region " DisplayName (bNOV)"

		Protected Overrides ReadOnly Property DisplayName() As String
			Get
				Return CType(Model, ITemplate).Name
			End Get
		End Property

#End Region

#Region " ExplorerViewDisplayText (bNOV)"

		Public Overrides ReadOnly Property ExplorerViewDisplayText() As String
			Get
				Return DisplayName
			End Get
		End Property

#End Region

        ''' <summary>
        ''' The reorder form's InsertInsideNode asks this first. So a panel or editor group dropped
        ''' on a template node becomes its child instead of its sibling.
        ''' </summary>
        Public Overrides Function CanInsertChildNode(ByVal node As IDefaultLayoutTreeNode) As Boolean
            Return TypeOf node Is DefaultLayoutPanelNode OrElse TypeOf node Is DefaultLayoutEditorGroupNode
        End Function
#End Region

    End Class
End Namespace
