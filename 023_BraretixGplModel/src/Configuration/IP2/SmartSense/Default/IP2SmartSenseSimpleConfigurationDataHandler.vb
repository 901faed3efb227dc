Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection

Namespace Configuration.IP2.SmartSense.Default

    ''' <summary>
    ''' Handler for the stored configuration of the IP2 simple configuration resource: the generic
    ''' handler over the resource's Gfx configuration.
    ''' </summary>
    Public Class IP2SmartSenseSimpleConfigurationDataHandler
        Inherits IP2ResourceGenericConfigurationDataHandler(Of IP2SmartSenseSimpleConfigurationGfxConfigurationAnalyzer)

        Public Sub New(res As IP2SmartSenseSimpleConfigurationResource)
            MyBase.New(res)
        End Sub

    End Class

    ''' <summary>
    ''' Change detection for the Gfx configuration of IP2 simple configuration resources, with the
    ''' default diff rules.
    ''' </summary>
    Public Class IP2SmartSenseSimpleConfigurationGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2SmartSenseSimpleConfigurationResource).IsAssignableFrom(resourceType)
        End Function

    End Class

End Namespace
