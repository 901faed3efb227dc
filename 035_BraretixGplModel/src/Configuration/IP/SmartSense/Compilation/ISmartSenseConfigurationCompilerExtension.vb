Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Compiler extension for SmartSense configurations.
    ''' </summary>
    Public Interface ISmartSenseConfigurationCompilerExtension


#Region "Properties"

        ''' <summary>
        ''' Gets the list of configuration types that can be compiled by this extension.
        ''' </summary>
        ReadOnly Property CompilableConfigurationTypes() As List(Of Type)

#End Region


    End Interface


End Namespace
