' Summarises resources using the general summary view, swapping in the BACnet resource grid
' through the factory override; everything else comes from the base class.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.ViewModel

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
Public Class BacnetResourcesSummary
    Inherits ResourcesSummary

    Public Sub New(application As GplApplication, rootObject As Braretix.Network.Win.ObjectTree.IDisplayableObject)
        MyBase.New(application, rootObject)
    End Sub

    Protected Overrides Function CreateDynamicResourceViewGrid() As DynamicResourceViewGrid
        Return New BacnetDynamicResourceViewModelViewer()
    End Function
End Class
End Namespace
