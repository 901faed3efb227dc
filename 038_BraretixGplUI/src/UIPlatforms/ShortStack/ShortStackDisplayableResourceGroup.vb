' Builds ShortStack tree nodes for a group's resources and orders the group's children.
' CreateDisplayableResource picks a node class from each resource's runtime type.
' CompareDisplayableObjects follows the tree manager's sort mode and batch state and places
' resource nodes ahead of other children.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree

Namespace   UIPlatforms.ShortStack

Public Class ShortStackDisplayableResourceGroup

  Inherits DisplayableResourceGroup

  ' to change how resources are created in tree


#Region " Constructors "

  Sub New(parent As IDisplayableObject, displayName As String, resourceType As Type, resourceManager As ResourceManager)

    MyBase.New(parent, displayName, resourceType, resourceManager)

  End Sub

#End Region


  Protected Overrides Function CreateDisplayableResource(resource As AdvancedConfigurableResource) As DisplayableResource

    Dim res As DisplayableResource

    ' The first Case whose TypeOf test holds wins, so the listing order decides the node class for
    ' overlapping types.
    Select Case True

      Case TypeOf resource Is ShortStackHardwareInputResource

        res = New ShortStackHardwareInputDisplayableResource(Me, resource)

      Case TypeOf resource Is ShortStackHardwareOutputResource
        res = New ShortStackHardwareOutputDisplayableResource(Me, resource)

      Case TypeOf resource Is ShortStackSmartVueModuleResource
        res = New ShortStackSmartVueModelDisplayableResource(Me, resource)

      Case TypeOf resource Is ShortStackLcdScreenResource
        ' Only this branch casts to the concrete type and returns directly.
        Return New ShortStackLcdDisplayableResource(Me, CType(resource, ShortStackLcdScreenResource))

      Case Else
        res = New ShortStackDisplayableResource(Me, resource)

    End Select

    Return res

  End Function

  Protected Overrides Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer

    Dim sortMode As DisplayableResourceSortMode = CType(TreeManager, DisplayableResourceManager).SortMode

    ' Returning 0 treats every pair as equal, so nothing is reordered during batch updates or with
    ' sorting off.
    If TreeManager.InBatchUpdate OrElse sortMode = DisplayableResourceSortMode.None Then
      Return 0
    End If

    If TypeOf obj1 Is DisplayableResource AndAlso TypeOf obj2 Is DisplayableResource Then
      Return MyBase.CompareDisplayableObjects(obj1, obj2)
    End If

    ' Mixed pairs put resources first: a resource against a non-resource gives -1, and the reverse
    ' gives 1.
    If TypeOf obj1 Is DisplayableResource Then
      Return -1
    End If

    If TypeOf obj2 Is DisplayableResource Then Return 1

    ' Two non-resource children sort by display name.
    Return String.Compare(obj1.DisplayName, obj2.DisplayName)

  End Function


End Class

End Namespace
