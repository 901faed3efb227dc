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

        ReadOnly Property Compiler() As SmartSenseConfigurationCompiler

#End Region

#Region "Methods"

        Sub AnalyseModuleConfiguration(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource)

        Sub BuildModuleOutput(ByVal compilationData As SmartSenseConfigurationCompilationData, ByVal [module] As SmartSenseModuleResource, ByVal config As SmartSenseConfigurationResource)

#End Region


    End Interface


End Namespace
