Namespace Configuration.IP2
    ''' <summary>
    ''' Interface implemented by an object capable of providing a collection of IP2 runtime objects.
    ''' </summary>
    ''' <remarks>
    ''' This type must be implemented by objects that can provide platform runtime objects.
    ''' </remarks>
    Public Interface IIP2RuntimeObjectsProvider
        ''' <summary>
        ''' Provides the collection of runtime objects.
        ''' </summary>
        Function ProvideRuntimeObjects() As IP2RuntimeObjectCollection

    End Interface
End Namespace
