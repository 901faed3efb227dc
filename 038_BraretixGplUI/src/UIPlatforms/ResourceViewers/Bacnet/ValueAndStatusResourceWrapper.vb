' Row wrapper that adds a Single value and an external point status, which ExternalPointsViewer
' fills during refresh and binds to columns.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ResourceViewers.Bacnet

    Public Class ValueAndStatusResourceWrapper
        Inherits ResourceWrapper

        Sub New(resource As ResourceUsageInfo)
            MyBase.New(resource)
        End Sub

        Public Property Value As Single

        Public Property Status As ExternalPointStatus

    End Class

End Namespace
