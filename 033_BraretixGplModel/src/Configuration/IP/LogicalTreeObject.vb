' Base classes for logical tree nodes. LogicalTreeObject narrows the inherited Tree to
' LogicalTree, and LogicalTreeObjectResource adds two registered properties, ResourceIndex and
' ResourceType, which are read back through typed getters.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.LogicalTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.IP

   Public MustInherit Class LogicalTreeObjectResource
      Inherits LogicalTreeObject

      Protected Sub New()
         MyBase.New()
      End Sub

      Public ReadOnly Property ResourceIndex() As GenericProperty(Of Integer)
         Get
            Return DirectCast(Me.Properties("ResourceIndex"), GenericProperty(Of Integer))
         End Get
      End Property

      Public ReadOnly Property ResourceType() As GenericProperty(Of Type)
         Get
            Return DirectCast(Me.Properties("ResourceType"), GenericProperty(Of Type))
         End Get
      End Property


      Protected Overrides Sub InitializeProperties()
         MyBase.InitializeProperties()

         ' Registered after the base properties with defaults 0 and Nothing; the getters above
         ' cast them back by these keys.
         Me.AddProperty(New GenericProperty(Of Integer)(Me, "ResourceIndex", 0))
         Me.AddProperty(New GenericProperty(Of Type)(Me, "ResourceType", Nothing))

         Me.Save()
      End Sub

   End Class

   Public MustInherit Class LogicalTreeObject
      Inherits TreeNodeComponent(Of ILogicalTreeNode)
      Implements ILogicalTreeNode


      Protected Sub New()
         MyBase.New()
      End Sub

      ''' <summary>
      ''' Shadows rather than overrides, so the narrowed type applies only through a
      ''' LogicalTreeObject reference. The CType throws if the base tree is not a LogicalTree.
      ''' </summary>
      Public Shadows ReadOnly Property Tree As LogicalTree Implements ILogicalTreeNode.Tree
         Get
            Return CType(MyBase.Tree, LogicalTree)
         End Get
      End Property

   End Class

End Namespace
