' Requires implementers to expose only a read-only string Id.
Namespace Configuration.IP2.Synchronization
    Public Interface IGfxConfigurableObject

        ReadOnly Property Id As String

    End Interface

End Namespace
