Imports RALNEZO.Core
Imports System.Collections.Generic

Namespace Services
    ''' <summary>
    ''' Browses the database: its networks, and device lookup by unique identifier.
    ''' </summary>
    Public Interface IDatabaseExplorationService
        Inherits IService

        ReadOnly Property Networks() As List(Of INetwork)

        Function GetDeviceByUniqueIdentifier(ByVal uid As String) As IDevice
    End Interface
End Namespace
