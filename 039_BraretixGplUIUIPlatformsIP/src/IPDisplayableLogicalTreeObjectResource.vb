' Displays a resource that a logical tree node refers to, keeping both the tree resource and that
' node. The base setup is adjusted so the only removal offered is the reference itself. The
' standard Delete action is taken away, and Remove Reference takes the reference node out of the
' tree.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties


Public Class IPDisplayableLogicalTreeObjectResource
    Inherits IPDisplayableResource
    Implements IDisplayableLogicalTreeObject

#Region "Private Members"

    Private m_TreeResource As LogicalTreeResource
    Private WithEvents m_TreeNode As LogicalTreeObjectResource

#End Region

#Region "Public Properties"

    Public ReadOnly Property TreeResource() As Braretix.Gpl.Model.Configuration.IP.LogicalTreeResource Implements IDisplayableLogicalTreeObject.TreeResource
        Get
            Return m_TreeResource
        End Get
    End Property

    Public ReadOnly Property TreeNode() As Braretix.Gpl.Model.Configuration.IP.LogicalTreeObjectResource
        Get
            Return m_TreeNode
        End Get
    End Property

#End Region

#Region "Constructor And Dispose"

    Public Sub New(ByVal parent As IDisplayableObject, ByVal treeResource As LogicalTreeResource, ByVal treeNode As LogicalTreeObjectResource, ByVal resource As AdvancedConfigurableResource)
        MyBase.New(parent, resource)
        m_TreeResource = treeResource
        m_TreeNode = treeNode
    End Sub

    Protected Overrides Sub SetupDisplayableResource()
        MyBase.SetupDisplayableResource()
        ' Removing the Delete action and turning off SupportsRemove means the only way to drop the
        ' entry is to remove the reference node.
        Actions.Add(New DisplayableObjectAction("RemoveReference", "Remove Reference", GplApplication.GetApplicationImage("Delete"), AddressOf OnRemoveReference) With {.BeginGroup = True})
        Dim deleteAction As DisplayableObjectAction = Actions.GetActionByKey("Delete")
        If Not deleteAction Is Nothing Then Actions.Remove(deleteAction.Key)
        SupportsRemove = False
        ' With SupportsSubObjects off, the referenced resource's own children are not shown under
        ' the reference.
        SupportsSubObjects = False
    End Sub

    Public Overrides Sub Dispose()
        m_TreeNode = Nothing
        MyBase.Dispose()
    End Sub

#End Region

#Region "Protected Methods"

    Protected Overridable Sub OnRemoveReference(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        ' Only the reference node is removed here. This must not run after Dispose, which sets
        ' TreeNode to Nothing.
        TreeNode.Remove()
    End Sub

#End Region

End Class
