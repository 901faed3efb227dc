' Supplies the shared resources summary with a ShortStack-specific grid. The constructor passes
' its arguments straight to ResourcesSummary, and the override makes it build a
' ShortStackDynamicResourceViewModelViewer wherever a DynamicResourceViewGrid is needed.
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.UI.UIPlatforms.ShortStack.ViewModel
Imports Braretix.Network.Win.ObjectTree

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    ''' <summary>
    ''' ResourcesSummary specific to ShortStack resource view models.
    ''' </summary>

    Public Class ShortStackResourcesSummary
        Inherits ResourcesSummary

        Public Sub New(ByVal application As GplApplication, ByVal rootObject As IDisplayableObject)
            MyBase.New(application, rootObject)
        End Sub

        Protected Overrides Function CreateDynamicResourceViewGrid() As DynamicResourceViewGrid
            Return New ShortStackDynamicResourceViewModelViewer()
        End Function
    End Class
End Namespace
