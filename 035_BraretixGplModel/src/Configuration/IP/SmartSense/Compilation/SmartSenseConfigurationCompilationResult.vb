Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Defines the result of a SmartSense configuration compilation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SmartSenseConfigurationCompilationResult
        ''' <summary>
        ''' Failed is the implicit value 0, so an unset result reads as Failed.
        ''' </summary>
        Failed
        Succeeded
        Canceled
    End Enum


End Namespace
