Imports Braretix.Gpl.Model.Configuration.IP.SmartSense


Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Builder for SmartSenseCompilationGroupDefinition in the context of a SmartSenseModule.
    ''' </summary>
    Public Interface ISmartSenseCompilationGroupDefinitionBuilder


#Region "Properties"

        ''' <summary>
        ''' The SmartSenseModuleCompilationOutput.
        ''' </summary>
        ReadOnly Property ModuleOutput() As SmartSenseModuleCompilationOutput

        ReadOnly Property Config() As SmartSenseConfigurationResource

#End Region


#Region "Methods"

        ''' <summary>
        ''' Build SmartSense group definition.
        ''' </summary>
        ''' <param name="compilationGroupDefinition">The compilation group definition to build.</param>
        ''' <remarks></remarks>
        Sub BuildGroupDefinition(compilationGroupDefinition As SmartSenseCompilationGroupDefinition)

#End Region

    End Interface

End Namespace
