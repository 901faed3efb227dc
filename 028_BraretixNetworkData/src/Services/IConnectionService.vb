' Connection service tied to a network object through IService: it reports the open state and
' display name, declares ConnectionStateChanged, and offers CloseConnection.
Namespace Services
    Public Interface IConnectionService
        Inherits IService

        Event ConnectionStateChanged(ByVal sender As Object, ByVal e As ConnectionStateChangedEventArgs)

        ReadOnly Property ConnectionDisplayName() As String

        ReadOnly Property IsOpen() As Boolean

        ReadOnly Property IsEnabledForCommunication() As Boolean

        Sub CloseConnection()

    End Interface
End Namespace
