Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense.Default
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.SmartSense.Default.IP2
Partial Public Class IP2SmartSenseSimpleConfigurationResourceConverter
    Implements IResourceConverter

#Region "Convert IResourceConverter"
    ''' <summary>
    ''' Convert an IP2 SmartSense Simple Configuration resource to an IP SmartSense Simple Configuration resource or vice versa.
    ''' </summary>
    ''' <param name="fromResource">The resource to convert.</param>
    ''' <param name="toResourceType">The resource type to convert to.</param>
    ''' <param name="project">The project.</param>
    ''' <param name="platform">The target platform.</param>
    ''' <returns>The converted resource.</returns>
    Public Function ConvertResourceTo(
        fromResource As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource,
        toResourceType As System.Type,
        project As Braretix.Gpl.Model.Project,
        platform As Braretix.Gpl.Model.Platforms.Platform
    ) As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
        ' Stays Nothing only if the conversion called below returns Nothing, since the Case Else
        ' throws.
        Dim toResource As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource = Nothing

        ' Select Case (True) runs the first case whose condition is True. A type pair that matches
        ' neither direction falls through to the exception.
        Select Case (True)
            ' IsAssignableFrom also accepts a target type derived from the named resource type,
            ' not only that exact type.
            Case TypeOf fromResource Is IP2SmartSenseSimpleConfigurationResource AndAlso _
                     GetType(SmartSenseSimpleConfigurationResource).IsAssignableFrom(toResourceType)
                toResource = Me.ConvertToIP(fromResource, project, platform)

            Case TypeOf fromResource Is SmartSenseSimpleConfigurationResource AndAlso _
                     GetType(IP2SmartSenseSimpleConfigurationResource).IsAssignableFrom(toResourceType)
                toResource = Me.ConvertFromIP(fromResource, project, platform)

            Case Else
                Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType.FullName, toResourceType.FullName))

        End Select
        Return toResource
    End Function
#End Region

    Private Function ConvertFromIP(
            fromResource As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource,
            project As Braretix.Gpl.Model.Project,
            platform As Braretix.Gpl.Model.Platforms.Platform
        ) As Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource

        ' The snapshot helper is built before the copy so that the Finally block can run
        ' CleanupCommonResource even when the copy throws.
        Dim sourceIP2SmartSense = DirectCast(project.ResourceManager.GetResourceInfo(GetType(IP2SmartSenseCommonResource), 0), IP2SmartSenseCommonResource)


        Dim handler = New SmartSenseCommonResourceStateSnapshotHelper(sourceIP2SmartSense)

        ' The new resource is created inactive and keeps the index of the source resource.
        Dim toLibSmartSense = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IP2SmartSenseSimpleConfigurationResource), fromResource.Index), IP2SmartSenseSimpleConfigurationResource)

        ' Validators are turned back on only after a successful copy. If CopyResource throws, they
        ' stay off on the inactive resource and the exception propagates after cleanup.
        toLibSmartSense.PropertyValidatorsEnabled = False
        Try
            AdvancedResourceCopyRule.CopyResource(fromResource, toLibSmartSense, False)
            toLibSmartSense.PropertyValidatorsEnabled = True
        Finally
            handler.CleanupCommonResource(sourceIP2SmartSense)
        End Try

        '' During the copy, the setpoint triggers a set on the feedback.
        '' With the IP, if the setpoint matches the feedback, nothing happens, which is not the case in the IP2 world.
        '' So, force a set on the setpoint
        toLibSmartSense.FixTemperatureSetpointFeedbackMissingValue()

        Return toLibSmartSense
    End Function

End Class

End Namespace
