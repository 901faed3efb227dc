Namespace Configuration.IP2
    ''' <summary>
    ''' Interface implemented by an object capable of providing required information for instanciating a Binding
    ''' </summary>
    Public Interface IIP2BindingFactoryInfoProvider
        Inherits IIP2BindingUriProvider
        ''' <summary>
        ''' Gets the type of Binding to instanciate
        ''' </summary>
        Function GetBindingType() As Type

        ''' <summary>
        ''' Gets the initial synchronization direction for the specified endpoint.
        ''' </summary>
        ''' <param name="endpoint">The endpoint for which to get the initialization direction</param>
        Function GetInitDirection(endpoint As BindingEndpoint) As BindingSynchronizationDirection

        ''' <summary>
        ''' Gets the Synchronization object of the specified endpoint for the specified synchronization direction.
        ''' </summary>
        ''' <param name="endpoint">The endpoint for which to get the Synchronization object</param>
        ''' <param name="direction">The synchronization direction for which to get the Synchronization object</param>
        Function GetBindingSynchronization(endpoint As BindingEndpoint, direction As BindingSynchronizationDirection) As BindingSynchronization
    End Interface
End Namespace
