' Shows a logical tree reference whose resource cannot be resolved, marking it with the
' CriticalError image. The display name is worked out once, in the constructor, from whatever the
' node still knows about its target, and is prefixed with "Unknown: ". The only action offered is
' removing the reference node.
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.Runtime
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration

Public Class IPDisplayableLogicalTreeObjectResourceUnknown
    Inherits DisplayableObject
    Implements IDisplayableLogicalTreeObject, IDisposable

#Region "Private Members"

    Private m_TreeResource As LogicalTreeResource
    Private WithEvents m_TreeNode As LogicalTreeObjectResource
    Private m_DisplayName As String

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

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
    End Property

#End Region

#Region "Constructor And Dispose"

    Public Sub New(ByVal parent As IDisplayableObject, ByVal treeResource As LogicalTreeResource, ByVal treeNode As LogicalTreeObjectResource)
        MyBase.New(parent)
        m_TreeResource = treeResource
        m_TreeNode = treeNode

        ' The node's own name is the fallback, and each branch below may replace it.
        Dim name As String = treeNode.Name.Value
        If TypeOf treeNode Is LogicalTreeBacnetObject Then
            ' For a BACnet object reference, the object identifier always replaces the node name.
            name = DirectCast(treeNode, LogicalTreeBacnetObject).ObjectIdentifier.Value.ToString()
        ElseIf Not treeNode.ResourceType.Value Is Nothing Then
            ' A DescriptionAttribute on the resource type takes priority over the node name, even
            ' when that name is not empty.
            Dim attribute As System.ComponentModel.DescriptionAttribute = DirectCast(treeNode.ResourceType.GetAttribute(GetType(System.ComponentModel.DescriptionAttribute), True), System.ComponentModel.DescriptionAttribute)
            If Not attribute Is Nothing Then
                ' For example, a description of "Light output" with resource index 3 gives "Light
                ' output 3", which is shown as "Unknown: Light output 3".
                name = attribute.Description & " " & treeNode.ResourceIndex.Value
            ElseIf String.IsNullOrEmpty(name) Then
                ' The type name and index are used only when there is no description and the node
                ' has no name of its own.
                name = treeNode.ResourceType.Value.Name & " " & treeNode.ResourceIndex.Value
            End If
        End If
        ' When the resource type is Nothing and the node is not a BACnet object, the node name is
        ' used as it is, and it may be empty.
        m_DisplayName = "Unknown: " + name

        Actions.Add(New DisplayableObjectAction("RemoveReference", "Remove Reference", GplApplication.GetApplicationImage("Delete"), AddressOf OnRemoveReference))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_TreeNode = Nothing
    End Sub

#End Region

#Region "Protected Methods"

    Protected Overridable Sub OnRemoveReference(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
        ' This removes the reference node from its tree. TreeNode is Nothing after Dispose, so
        ' this must not run after that point.
        TreeNode.Remove()
    End Sub

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
        Return ResourceImageManager.GetResourceImage("CriticalError")
    End Function

#End Region

End Class
