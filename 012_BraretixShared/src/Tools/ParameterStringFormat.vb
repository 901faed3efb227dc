Namespace Tools

    ''' <summary>
    ''' Selects which pattern ParameterStringFormatingOptions.ScanningPattern builds.
    ''' </summary>
    Public Enum ParameterStringFormat
        ''' <summary>
        ''' Only value parameters are accepted: some are quoted, some are not
        ''' </summary>
        ValueParametersOnly
        ''' <summary>
        ''' Only named parameters are accepted.
        ''' </summary>
        NamedParametersOnly
        ''' <summary>
        ''' A mix of named and value parameters is accepted.
        ''' </summary>
        NamedAndValueParameters
    End Enum

End Namespace
