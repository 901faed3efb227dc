Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.SmartSense.Layout.Model


Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Builder for SmartSenseLayout.
    ''' </summary>
    Public Interface ISmartSenseCompilationLayoutBuilder

#Region "Properties"

        ''' <summary>
        ''' The SmartSenseModuleCompilationOutput.
        ''' </summary>
        ReadOnly Property ModuleOutput() As SmartSenseModuleCompilationOutput

        ReadOnly Property Config() As SmartSenseConfigurationResource

        ''' <summary>
        ''' The SmartSenseLayoutComponentManager that can be used to query something by Id.
        ''' </summary>
        ReadOnly Property ComponentManager() As SmartSenseLayoutComponentManager

#End Region

#Region "Methods"

        ''' <summary>
        ''' Build a SmartSenseLayout.
        ''' </summary>
        ''' <param name="layout">The layout to initialize.</param>
        ''' <remarks></remarks>
        Sub BuildLayout(ByVal layout As SmartSenseLayout)

#End Region

    End Interface


End Namespace
