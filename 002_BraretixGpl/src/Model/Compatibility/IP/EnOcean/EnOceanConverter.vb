' Converts BACnet and ShortStack wireless module resources into EnOcean device resources. The
' explicit interface method looks at the source's runtime type and the requested target type, then
' calls one of two conversion methods. Both methods run the same steps: map the module type to an
' EnOcean profile, check platform support, create an inactive resource at the source's index, copy
' the fields with events suspended, then save and resume events. Failures while copying fields are
' logged rather than thrown, so a partly copied resource is still saved and returned.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Platforms

Namespace Model.Compatibility.IP.EnOcean
    Public Class EnOceanConverter
        Implements IResourceConverter

#Region "Explicit IResourceConverter implementation"
        Private Function IResourceConverter_ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim toResource As AdvancedConfigurableResource = Nothing
            ' Select Case True takes the first Case whose condition is True. IsAssignableFrom
            ' accepts EnOceanDeviceResource or any type derived from it as the target. Any other
            ' pairing of source and target throws.
            Select Case True
                Case TypeOf fromResource Is BacnetWirelessModuleResource AndAlso GetType(EnOceanDeviceResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertBacnetWirelessModuleToEnOceanDevice(DirectCast(fromResource, BacnetWirelessModuleResource), project, platform)
                Case TypeOf fromResource Is ShortStackWirelessModuleResource AndAlso GetType(EnOceanDeviceResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertShortStackWirelessModuleToEnOceanDevice(DirectCast(fromResource, ShortStackWirelessModuleResource), project, platform)
                Case Else
                    Throw New Exception($"Unsupported conversion from {fromResource.GetType.FullName} to {toRessourceType.FullName}")
            End Select
            ' This is Nothing when the chosen conversion could not create a resource.
            Return toResource
        End Function

#End Region

#Region "Resource Converstion"
        Public Function ConvertBacnetWirelessModuleToEnOceanDevice(fromResource As BacnetWirelessModuleResource, project As Project, platform As Platform) As EnOceanDeviceResource
            ' The module type is converted to Integer and mapped to a RORG profile identifier.
            ' That identifier drives the platform check and also becomes the new DeviceType.
            Dim enOceanProfile = EnOceanDeviceProfileManager.GetRORGProfileIdentifier(CInt(fromResource.ModuleType.Value))
            ' An incompatible profile throws before any resource is created.
            If Not EnOceanDeviceProfileManager.GetDeviceInfo(enOceanProfile).IsPlatformCompatible(platform) Then
                Throw New Exception($"Not supported by {platform.Device.Name}!")
            End If
            ' The new resource is created inactive under the source's Index. A Nothing result is
            ' passed straight back to the caller.
            Dim resource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(EnOceanDeviceResource), fromResource.Index), EnOceanDeviceResource)

            If resource Is Nothing Then Return Nothing

            ' Events stay suspended while the fields are written and are resumed only after Save.
            resource.SuspendEvents()
            Dim logger = NLog.LogManager.GetLogger("PlatformTraceSource")
            logger.Info($"Copying resource '{fromResource.Name}' into project.")

            Try
                resource.Name = fromResource.Name
                resource.Description = fromResource.Description
                resource.DeviceId.Value = fromResource.ModuleId.Value
                resource.DeviceType.Value = enOceanProfile
                resource.MaxReceiveTime.Value = CInt(fromResource.MaxReceiveTime.Value)
                ' RepeatTime is copied only when it is displayable for this resource; otherwise
                ' the resource keeps its own value.
                If resource.RepeatTime.IsOperationDisplayable Then
                    resource.RepeatTime.Value = CInt(fromResource.RepeatTime.Value)
                End If
            Catch ex As Exception
                ' The error is logged, not rethrown. Fields set before the failure stay set, and
                ' the resource is still saved and returned.
                logger.Error($"Unable to copy resource '{fromResource.Name}' into project.", ex)
            End Try
            resource.Save()
            resource.ResumeEvents()
            Return resource
        End Function

        ''' <summary>
        ''' This follows the same steps as the BACnet conversion and reads the same field names from
        ''' a ShortStack module.
        ''' </summary>
        Public Function ConvertShortStackWirelessModuleToEnOceanDevice(fromResource As ShortStackWirelessModuleResource, project As Project, platform As Platform) As EnOceanDeviceResource
            Dim enOceanProfile = EnOceanDeviceProfileManager.GetRORGProfileIdentifier(CInt(fromResource.ModuleType.Value))
            If Not EnOceanDeviceProfileManager.GetDeviceInfo(enOceanProfile).IsPlatformCompatible(platform) Then
                Throw New Exception($"Not supported by {platform.Device.Name}!")
            End If

            Dim resource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(EnOceanDeviceResource), fromResource.Index), EnOceanDeviceResource)

            If resource Is Nothing Then Return Nothing

            resource.SuspendEvents()
            Dim logger = NLog.LogManager.GetLogger("PlatformTraceSource")
            logger.Info($"Copying resource '{fromResource.Name}' into project.")

            Try
                resource.Name = fromResource.Name
                resource.Description = fromResource.Description
                resource.DeviceId.Value = fromResource.ModuleId.Value
                resource.DeviceType.Value = enOceanProfile
                resource.MaxReceiveTime.Value = CInt(fromResource.MaxReceiveTime.Value)
                If resource.RepeatTime.IsOperationDisplayable Then
                    resource.RepeatTime.Value = CInt(fromResource.RepeatTime.Value)
                End If
            Catch ex As Exception
                logger.Error($"Unable to copy resource '{fromResource.Name}' into project.", ex)
            End Try
            resource.Save()
            resource.ResumeEvents()
            Return resource
        End Function

#End Region

    End Class
End Namespace
