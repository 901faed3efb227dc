' Base of the services; each exposes an Owner network object.
Imports RALNEZO.Core

Namespace Services
    Public Interface IService

        ReadOnly Property Owner() As INetworkObject

    End Interface
End Namespace
