' Fulfils the ShortStack refresh-handler contract for a dynamic resource view grid; its refresh
' step leaves the grid and the wrappers unchanged.
Imports System.Collections.Generic
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Namespace UIPlatforms.ShortStack.Configuration
Public Class ShortStackDynamicResourceViewGridRefreshHandler
    Implements IDynamicResourceViewGridRefreshHandler

    Public Sub HandleRefresh(grid As DynamicResourceViewGrid, resourceWrappers As IEnumerable(Of ResourceWrapper)) Implements IDynamicResourceViewGridRefreshHandler.HandleRefresh
    End Sub


End Class
End Namespace
