Namespace Platforms.IP.SmartSense


    ''' <summary>
    ''' Defines a platform extension annex able to open SmartSense extension.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ISmartSensePlatformExtensionAnnex

#Region "Properties"

        ''' <summary>
        ''' Gets the SmartSense platform extension.
        ''' </summary>
        ''' <remarks></remarks>
        ReadOnly Property Extension() As SmartSensePlatformExtension

#End Region

        Sub CreateSmartSenseModuleDynamicBlockPorts(ByVal block As Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense.SmartSenseModule, ByVal resource As Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseModuleResource, ByVal creationInfo As Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense.SmartSenseModuleDymanicPortsCreationInfo)

    End Interface

End Namespace
