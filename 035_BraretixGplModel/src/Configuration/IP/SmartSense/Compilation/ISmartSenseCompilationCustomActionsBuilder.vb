Imports Braretix.Gpl.Model.Configuration.IP.SmartSense


Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Builder for SmartSenseCompilationCustomElements in the context of a SmartSenseModule.
    ''' </summary>
    Public Interface ISmartSenseCompilationCustomActionsBuilder


#Region "Properties"

        ''' <summary>
        ''' The SmartSenseModuleCompilationOutput.
        ''' </summary>
        ReadOnly Property ModuleOutput() As SmartSenseModuleCompilationOutput

        ReadOnly Property Config() As SmartSenseConfigurationResource

#End Region

#Region "Methods"

        ''' <summary>
        ''' Build SmartSense custom actions.
        ''' </summary>
        ''' <param name="compilationCustomActions"></param>
        ''' <remarks></remarks>
        Sub BuildCustomActions(compilationCustomActions As SmartSenseCompilationCustomActionCollection)

#End Region

    End Interface


End Namespace
