Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default

Namespace Compatibility.SmartSense.Default.IP2
Partial Public Class IP2SmartSenseSimpleConfigurationResourceConverter

    ''' <summary>
    ''' The reverse of ConvertFromIP: a new inactive IP simple configuration resource at the source's
    ''' index, the properties copied over with the validators off.
    ''' </summary>
    Private Function ConvertToIP(
            fromResource As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource,
            project As Braretix.Gpl.Model.Project,
            platform As Braretix.Gpl.Model.Platforms.Platform
        ) As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource

        Dim toIPResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(SmartSenseSimpleConfigurationResource), fromResource.Index), SmartSenseSimpleConfigurationResource)

        toIPResource.PropertyValidatorsEnabled = False
        Try
            AdvancedResourceCopyRule.CopyResource(fromResource, toIPResource, False)
        Finally
            toIPResource.PropertyValidatorsEnabled = True
        End Try

        Return toIPResource
    End Function

End Class

End Namespace
