Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP

Namespace IP2

Partial Public Class IP2ResourceConfigurationManager

   ''' <summary>
   ''' Collects the network policies shown at or below source: a resource node ends the search,
   ''' groups and other containers are searched through.
   ''' </summary>
   Private Sub FillIP2NetworkPolicyResources(ByVal source As IDisplayableObject, ByVal list As List(Of IP2BacnetNetworkPolicyResource))
      If TypeOf source Is IPDisplayableResource Then
         If TypeOf CType(source, IPDisplayableResource).Resource Is IP2BacnetNetworkPolicyResource Then
            list.Add(CType(CType(source, IPDisplayableResource).Resource, IP2BacnetNetworkPolicyResource))
         End If
      Else
         For Each member As IDisplayableObject In source.DisplayableObjects
            FillIP2NetworkPolicyResources(member, list)
         Next member
      End If
   End Sub

End Class

End Namespace
