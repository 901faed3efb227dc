Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.MBus
    ''' <summary>
    ''' Moves the polling period and points between a device resource and a template file.
    ''' </summary>
    Public Class MBusDeviceTemplateHelper

        ''' <summary>
        ''' Copy M-Bus device resource to governing template
        ''' </summary>
        ''' <param name="deviceResource">M-Bus resource device</param>
        ''' <param name="template">M-Bus template file</param>
        Public Shared Sub CopyResourceToTemplate(deviceResource As MBusDeviceResource, template As MBusDeviceTemplateFile)
            template.Save(New MBusDeviceTemplateInfo(deviceResource))
        End Sub

        ''' <summary>
        ''' Copy M-Bus device template to a specific M-Bus device resource
        ''' </summary>
        ''' <param name="templateFile">M-Bus template to update</param>
        ''' <param name="deviceResource">M-Bus device resource receiving the template</param>
        Public Shared Sub CopyTemplateToResource(templateFile As MBusDeviceTemplateFile, deviceResource As MBusDeviceResource)

            CopyTemplateToResource(DirectCast(templateFile.Load(), MBusDeviceTemplateInfo), deviceResource)

        End Sub
        Public Shared Sub CopyTemplateToResource(templateInfo As MBusDeviceTemplateInfo, deviceResource As MBusDeviceResource)

            deviceResource.PollingPeriod.Value = templateInfo.PollingPeriod

            ' Existing points are replaced, not merged.
            deviceResource.Points.Value.Clear()

            For Each point In templateInfo.Points
                ' A new platform instance of the point is created from each template point.
                deviceResource.Points.Value.Add(Platform.CreateSurrogateInstance(Of MBusPoint)(deviceResource.DevicePlatform, point))
            Next

        End Sub

    End Class
End Namespace
