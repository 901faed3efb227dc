' Handles a refresh of a resource view grid for the given resource wrappers.
Namespace UIPlatforms.ResourceViewers
Public Interface IDynamicResourceViewGridRefreshHandler
    Sub HandleRefresh(ByVal grid As DynamicResourceViewGrid, ByVal resourceWrappers As IEnumerable(Of ResourceWrapper))
End Interface
End Namespace
