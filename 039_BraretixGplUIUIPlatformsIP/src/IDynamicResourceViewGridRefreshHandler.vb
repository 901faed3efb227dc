' Defines the refresh contract: given a grid and a set of resource wrappers, a handler updates
' their values.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Public Interface IDynamicResourceViewGridRefreshHandler

#Region "Methods"

    Sub HandleRefresh(ByVal grid As DynamicResourceViewGrid, ByVal resourceWrappers As IEnumerable(Of ResourceWrapper))

#End Region

End Interface
