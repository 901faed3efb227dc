' Groups status resources of one type, showing only those that are relation targets of an owner
' resource type. At construction the group subscribes to the project's relation Inserted event. It
' then loads existing resources of its type that are the target of at least one relation from any
' owner type. Later, each inserted relation from an owner type to exactly the group's type adds
' its target. OnResourceAdded is overridden to do nothing, so resources are never added merely
' because they were created.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

Namespace UIPlatforms.ShortStack
    Public Class ShortStackDisplayableStatusResourceGroup
        Inherits ShortStackDisplayableResourceGroup
        ''' <summary>
        ''' Holds the owner types; a relation source must have exactly one of these types for its
        ''' target to be shown.
        ''' </summary>
        Private m_OwnerResources As Type()

        Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject,
                       displayName As String,
                       resourceType As Type,
                       resourceManager As ResourceManager,
                       ownerResources As Type())
            MyBase.New(parent, displayName, resourceType, resourceManager)
            m_OwnerResources = ownerResources
            AddHandler DirectCast(TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.ResourceManager.Relations.Inserted, AddressOf OnRelationAdded
            For Each r In resourceManager.GetResources(resourceType, True)
                If Not IsDisplayableObjectExistingToResource(r) Then

                    For Each ownerType As Type In m_OwnerResources
                        ' The check passes if any single owner type has at least one relation
                        ' targeting r; Exit For prevents a second add.
                        If r.GetRelationsAsTarget(ownerType).Count > 0 Then
                            AddResourceToDisplayableObjects(r)
                            Exit For
                        End If
                    Next
                End If
            Next
        End Sub

        Private Sub OnRelationAdded(sender As Object, e As Braretix.Shared.Collections.PowerListEventArgs(Of ResourceRelationship))
            Dim relation As ResourceRelationship = e.Element
            If IsRelationshipValid(relation) AndAlso (Not IsDisplayableObjectExistingToResource(relation.ToResource)) Then
                AddResourceToDisplayableObjects(relation.ToResource)
            End If
        End Sub

        Private Function IsRelationshipValid(relation As ResourceRelationship) As Boolean

            For Each ownerType As Type In m_OwnerResources
                ' Both ends are compared by exact runtime type. For example, a relation from a
                ' subclass of an owner type does not qualify.
                If relation.FromResource.[GetType]() Is ownerType AndAlso relation.ToResource.[GetType]() Is ResourceType Then
                    Return True
                End If
            Next

            Return False
        End Function

        Private Function IsDisplayableObjectExistingToResource(resource As AdvancedConfigurableResource) As Boolean
            Return DisplayableObjects.OfType(Of DisplayableResource).Any(Function(obj) obj.Resource Is resource)
        End Function

        Protected Overrides Sub OnResourceAdded(sender As Object, e As ResourceEventArgs)
            ' Adding status to the group is doing in OnRelationAdded. If not, all resources of the specified type
            'are addeds. Instead, only resources that are existing in relationships to resources owners are added.
        End Sub

        ''' <summary>
        ''' m_OwnerResources is assigned only after MyBase.New returns, so any call that reaches
        ''' this override during the base constructor is ignored. Passing Nothing as ownerResources
        ''' would block every addition.
        ''' </summary>
        Protected Overrides Sub AddResourceToDisplayableObjects(resource As ResourceUsageInfo)
            If m_OwnerResources IsNot Nothing Then
                MyBase.AddResourceToDisplayableObjects(resource)
            End If

        End Sub
    End Class
End Namespace
