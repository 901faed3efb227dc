' Defines the two properties every resource exposes: its configuration mode and its in-sync
' status, each wrapped in a generic property.
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.NLight
    Public Interface INLightResource
        ReadOnly Property ModeProperty As GenericProperty(Of NLightResourceConfigurationMode)
        ReadOnly Property InSyncStatusProperty As GenericProperty(Of NLightConfigurationInSyncStatus)
    End Interface
End Namespace
