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

    End Interface

End Namespace
