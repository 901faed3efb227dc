Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense


Namespace Configuration.IP.SmartSense.Compilation


    ''' <summary>
    ''' Builder for Bluetooth Low Energy profiles.
    ''' </summary>
    Public Interface ISmartSenseCompilationBLEProfileBuilder


#Region "Properties"
        ''' <summary>
        ''' The SmartSenseModuleCompilationOutput.
        ''' </summary>
        ReadOnly Property ModuleOutput() As SmartSenseModuleCompilationOutput

        ReadOnly Property Config() As SmartSenseConfigurationResource
#End Region


#Region "Methods"
        ''' <summary>
        ''' Build SmartSense BLE profile
        ''' </summary>
        ''' <param name="profile">The BLE profile to build.</param>
        ''' <remarks></remarks>
        Sub BuildProfile(ByVal profile As BLEProfile)
#End Region

    End Interface


End Namespace
