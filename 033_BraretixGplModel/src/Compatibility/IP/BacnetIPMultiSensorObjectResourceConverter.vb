' Converts multi-sensor objects between one IP resource type and three Bacnet types: temperature,
' illuminance and remote temperature. An IP index packs the slot and the input kind together as
' 7000 + (slot + 1) * 10 + offset, with offset 0, 1 or 2 for the three kinds. On the Bacnet side
' the index is the zero-based slot, and the kind is carried by the type. Both directions create an
' inactive resource through the resource manager and copy same-named properties. A copy error is
' logged rather than raised.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.IP

    Public Class BacnetIPMultiSensorObjectResourceConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim toResource As AdvancedConfigurableResource = Nothing

            ' An IP source is accepted whatever toRessourceType says. The target class comes only
            ' from the source's InputType.
            If TypeOf fromResource Is Configuration.IP.BacnetIPMultiSensorObjectResource Then
                toResource = ConvertIPToBacnet(CType(fromResource, Configuration.IP.BacnetIPMultiSensorObjectResource), project, platform)
            ElseIf TypeOf fromResource Is Configuration.Bacnet.BacnetMultiSensorTemperatureObjectResource OrElse
               TypeOf fromResource Is Configuration.Bacnet.BacnetMultiSensorIlluminanceObjectResource OrElse
               TypeOf fromResource Is Configuration.Bacnet.BacnetMultiSensorRemoteTemperatureObjectResource Then
                toResource = ConvertBacnetToIP(fromResource, project, platform)
            Else
                Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.[GetType]().FullName, toRessourceType.FullName))
            End If

            Return toResource
        End Function

        ''' <summary>
        ''' "/" divides as floating point, and CInt rounds to the nearest integer. This drops the
        ''' kind offset: index 7021 gives 2.1 - 1 = 1.1, which becomes slot 1, and 7010 gives slot
        ''' 0.
        ''' </summary>
        Public Function ConvertIPToBacnet(fromResource As Configuration.IP.BacnetIPMultiSensorObjectResource, project As Project, platform As Platform) As AdvancedConfigurableResource
            'Get the equivalent index
            Dim index = CInt(((fromResource.Index - 7000) / 10) - 1)
            Dim toResource As AdvancedConfigurableResource = Nothing

            'Create the new ressource depending on the resource type
            Select Case fromResource.InputType.Value
                Case Configuration.IP.IPMultiSensorInputType.SensorTemperature
                    toResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.Bacnet.BacnetMultiSensorTemperatureObjectResource), index)
                Case Configuration.IP.IPMultiSensorInputType.SensorIlluminance
                    toResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.Bacnet.BacnetMultiSensorIlluminanceObjectResource), index)
                Case Configuration.IP.IPMultiSensorInputType.RemoteTemperature
                    toResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.Bacnet.BacnetMultiSensorRemoteTemperatureObjectResource), index)
            End Select

            ' An InputType that matches none of the three cases also leaves toResource as Nothing.
            If toResource Is Nothing Then
                Return Nothing
            End If

            ' A failed copy is logged to the "PlatformTraceSource" logger. The partly filled
            ' resource is still returned.
            Try
                'Copy the values with the same name in the new resource
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy all resource '{0}' properties.", fromResource.GetDefaultNameToDisplay()), ex)
            End Try

            Return toResource
        End Function

        ''' <summary>
        ''' Slot 1 illuminance gives 7000 + 20 + 1 = 7021, which ConvertIPToBacnet turns back into
        ''' slot 1.
        ''' </summary>
        Public Function ConvertBacnetToIP(fromResource As AdvancedConfigurableResource, project As Project, platform As Platform) As Configuration.IP.BacnetIPMultiSensorObjectResource
            'Get the equivalent index
            Dim index As Integer = 7000 + ((fromResource.Index + 1) * 10)
            Dim toResource As AdvancedConfigurableResource = Nothing

            'Create the new ressource depending on the resource type
            Select Case True
                ' Select Case True takes the first matching type. Temperature has no case, so it
                ' keeps offset 0.
                Case TypeOf fromResource Is Configuration.Bacnet.BacnetMultiSensorIlluminanceObjectResource
                    index += 1
                Case TypeOf fromResource Is Configuration.Bacnet.BacnetMultiSensorRemoteTemperatureObjectResource
                    index += 2
            End Select

            toResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP.BacnetIPMultiSensorObjectResource), index)

            If toResource Is Nothing Then
                Return Nothing
            End If
            Try
                'Copy the values with the same name in the new resource
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy all resource '{0}' properties.", fromResource.GetDefaultNameToDisplay()), ex)
            End Try


            ' The cast holds because the resource was created with this type.
            Return CType(toResource, Configuration.IP.BacnetIPMultiSensorObjectResource)
        End Function
    End Class
End Namespace
