Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Defines the error handling mode to apply to a configuration operation or request.
    ''' </summary>
    <Flags>
    Public Enum IP2ConfigurationRequestErrorHandlingMode
        ''' <summary>
        ''' The default mode, all errors that do not result from argument validation are handled by the executor.
        ''' </summary>
        NeverThrow = 0

        ''' <summary>
        ''' Communication errors are exposed to the caller of the executor. Other errors are still handled by the executor.
        ''' </summary>
        ThrowOnCommunicationErrors = 1 << 0

        ''' <summary>
        ''' Configuration errors (error reported by the device or by the handler) are exposed to the caller of the executor.
        ''' All other errors are still handled by the executor.
        ''' </summary>
        ThrowOnRequestErrors = 1 << 1

        ''' <summary>
        ''' All errors are exposed to the caller of the configuration executor.
        ''' </summary>
        AlwaysThrow = ThrowOnCommunicationErrors Or ThrowOnRequestErrors
    End Enum
End Namespace
