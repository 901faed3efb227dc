' Keeps a process-wide registry that maps service names to service types, and creates service
' instances on demand for a given owner. Names are matched case-insensitively with the invariant
' culture, so "Info" and "INFO" are the same key.
Namespace Services
    Public NotInheritable Class ServiceManager
        Private Shared _RegisteredServices As New Dictionary(Of String, Type)(StringComparer.InvariantCultureIgnoreCase)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Registers a service for the entity.
        ''' </summary>
        Public Shared Sub RegisterService(ByVal serviceName As String, ByVal serviceType As Type)
            ' The first registration of a name wins. Later registrations of that name are ignored
            ' without any error, and so are types that do not implement IService.
            If _RegisteredServices.ContainsKey(serviceName) Then Return
            If GetType(IService).IsAssignableFrom(serviceType) = False Then Return

            _RegisteredServices.Add(serviceName, serviceType)
        End Sub

        ''' <summary>
        ''' Unregisters a service for the entity
        ''' </summary>
        ''' <param name="serviceName"></param>
        Public Shared Sub UnregisterService(ByVal serviceName As String)
            If _RegisteredServices.ContainsKey(serviceName) = False Then Return

            _RegisteredServices.Remove(serviceName)
        End Sub

        ''' <summary>
        ''' Get the service from a name
        ''' </summary>
        Public Shared Function GetService(ByVal serviceName As String, ByVal serviceOwner As INetworkObject) As IService
            If _RegisteredServices.ContainsKey(serviceName) = False Then Return Nothing

            Dim serviceType As Type = _RegisteredServices(serviceName)
            ' Each call builds a new instance instead of reusing one. The registered type needs a
            ' constructor that accepts the owner as its single argument.
            Dim serviceInstance As IService = DirectCast(Activator.CreateInstance(serviceType, New Object() {serviceOwner}), IService)

            Return serviceInstance
        End Function

    End Class
End Namespace
