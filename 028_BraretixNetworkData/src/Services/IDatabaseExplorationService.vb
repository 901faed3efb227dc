' Database exploration: the list of networks, device lookup by unique identifier, and a generic
' search that returns the first INetworkObject of type T matching the predicate.
Imports RALNEZO.Core
Imports System.Collections.Generic

Namespace Services
    Public Interface IDatabaseExplorationService
        Inherits IService

        ReadOnly Property Networks() As List(Of INetwork)

        Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice

        Function FindFirstObject(Of T As INetworkObject)(ByVal predicate As Predicate(Of T)) As T
    End Interface
End Namespace
