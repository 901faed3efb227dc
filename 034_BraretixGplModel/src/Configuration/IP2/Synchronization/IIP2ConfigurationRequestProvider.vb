Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Interface implemented by objects able to provide a read, write or delete configuration request.
    ''' </summary>
    Public Interface IIP2ConfigurationRequestProvider
        ''' <summary>
        ''' Provides a write request.
        ''' </summary>
        ''' <returns>A new write request or nothing.</returns>
        Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest)

        ''' <summary>
        ''' Provides a read request.
        ''' </summary>
        ''' <returns>A new read request or nothing.</returns>
        Function ProvideReadRequests() As List(Of IP2ConfigurationRequest)

        ''' <summary>
        ''' Provides a delete request.
        ''' </summary>
        ''' <returns>A new delete request or nothing.</returns>
        Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest)
    End Interface
End Namespace
