' Converts multi-sensor resources between the IP and IP2 model families, in either direction.
' ConvertResourceTo picks the direction from the source's runtime type and the requested target
' type. Each direction creates an inactive target at the source's index and copies properties with
' AdvancedResourceCopyRule.CopyResource. A named handler passed to that copy brings over the
' per-input BACnet object resources, which are found by a computed index. Copy failures are logged
' rather than thrown, so a partly copied target is still returned.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Upgrade
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.IP2

    Public Class IP2MultiSensorResourceConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            ' Select Case True runs the first Case whose condition is true; IsAssignableFrom lets
            ' a requested target type that the IP2 or IP class can be assigned to also match.
            Select Case True
                Case TypeOf fromResource Is Configuration.IP.IPMultiSensorResource AndAlso GetType(Configuration.IP2.IP2MultiSensorResource).IsAssignableFrom(toResourceType)
                    Return ConvertMultiSensorFromIP(DirectCast(fromResource, Configuration.IP.IPMultiSensorResource), project, platform)
                Case TypeOf fromResource Is Configuration.IP2.IP2MultiSensorResource AndAlso GetType(Configuration.IP.IPMultiSensorResource).IsAssignableFrom(toResourceType)
                    ' The source is passed on as the base type, because ConvertMultiSensorToIP
                    ' accepts any AdvancedConfigurableResource.
                    Return ConvertMultiSensorToIP(fromResource, project, platform)
                Case Else
                    ' Any other source and target pairing, such as IP to IP, is rejected here.
                    Throw New Exception($"Unsupported conversion from {fromResource.GetType().FullName} to {toResourceType.FullName}")
            End Select
        End Function

        Public Function ConvertMultiSensorFromIP(fromResource As Configuration.IP.IPMultiSensorResource, project As Project, platform As Platform) As Configuration.IP2.IP2MultiSensorResource
            ' The new resource reuses the source's Index, so the converted sensor keeps the same
            ' slot; if the resource manager returns Nothing, no copy is attempted and Nothing is
            ' returned.
            Dim toResource As Configuration.IP2.IP2MultiSensorResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP2.IP2MultiSensorResource), CType(fromResource, ResourceUsageInfo).Index)
            If toResource Is Nothing Then Return Nothing

            Dim copyHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP.IPMultiSensorResource, Configuration.IP2.IP2MultiSensorResource)
            ' The lambda captures project because the handler receives only the two resources, and
            ' the object conversion needs the resource manager.
            copyHandlers.AddHandler("ConvertMultiSensorObjectsFromIP", Sub(fromRes, toRes) ConvertMultiSensorObjectsFromIP(project, fromRes, toRes))

            Try
                ' A failure during the copy is logged under the source's display name, and the
                ' possibly incomplete target is still returned.
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyHandlers)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy all resource '{CType(fromResource, ResourceUsageInfo).GetDefaultNameToDisplay()}' properties.", ex)
            End Try

            Return toResource
        End Function

        Private Sub ConvertMultiSensorObjectsFromIP(project As Project, fromResource As Configuration.IP.IPMultiSensorResource, toResource As Configuration.IP2.IP2MultiSensorResource)
            For Each inputType In Configuration.IP2.IP2MultiSensorResource.SupportedInputTypes
                'Convert BACnet resource
                Dim objectIndex As Integer = (7000 + (CType(fromResource, ResourceUsageInfo).Index + 1) * 10) + inputType
                ' The source objects are looked up among the unsupported resources by index 7000 +
                ' (parent index + 1) * 10 + input type; for example, parent index 2 and input type
                ' 3 give 7000 + 30 + 3 = 7033.
                Dim fromObjectResource = project.ResourceManager.UnsupportedResources.OfType(Of Configuration.IP.BacnetIPMultiSensorObjectResource)().FirstOrDefault(Function(r) CType(r, ResourceUsageInfo).Index = objectIndex)
                ' An input type with no matching source object is skipped, and the target's input
                ' resource is left as it is.
                If fromObjectResource IsNot Nothing Then
                    Dim deviceIndex As Integer = (7000 + (CType(toResource, ResourceUsageInfo).Index + 1) * 10) + inputType
                    ' The cast is outside the Try below, so a result of another type throws from
                    ' this handler instead of being logged here.
                    Dim toObjectResource As Configuration.IP2.IP2MultiSensorBacnetObjectResource = CType(toResource.GetInputResource(inputType, True), Configuration.IP2.IP2MultiSensorBacnetObjectResource)

                    Try
                        ' Each object is copied in its own Try, so one failing input does not stop
                        ' the remaining input types.
                        AdvancedResourceCopyRule.CopyResource(fromObjectResource, toObjectResource, False)
                    Catch ex As Exception
                        NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy all resource '{fromObjectResource.GetDefaultNameToDisplay()}' properties.", ex)
                    End Try
                End If
            Next
        End Sub

        Public Function ConvertMultiSensorToIP(fromResource As AdvancedConfigurableResource, project As Project, platform As Platform) As AdvancedConfigurableResource
            ' Mirrors ConvertMultiSensorFromIP: the IP target is created inactive at the IP2
            ' source's index, and Nothing ends the conversion.
            Dim toResource As Configuration.IP.IPMultiSensorResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP.IPMultiSensorResource), CType(fromResource, ResourceUsageInfo).Index)
            If toResource Is Nothing Then Return Nothing

            Dim copyHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP2.IP2MultiSensorResource, Configuration.IP.IPMultiSensorResource)
            copyHandlers.AddHandler("ConvertMultiSensorObjectsToIP", Sub(fromRes, toRes) ConvertMultiSensorObjectsToIP(project, fromRes, toRes))

            Try
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyHandlers)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy all resource '{CType(fromResource, ResourceUsageInfo).GetDefaultNameToDisplay()}' properties.", ex)
            End Try

            Return toResource
        End Function

        Private Sub ConvertMultiSensorObjectsToIP(project As Project, fromResource As Configuration.IP2.IP2MultiSensorResource, toResource As Configuration.IP.IPMultiSensorResource)
            ' Only the input types the IP resource supports are walked, so IP2 objects for other
            ' inputs are not carried back.
            For Each inputType In Configuration.IP.IPMultiSensorResource.SupportedInputTypes
                'Convert BACnet resource
                Dim objectIndex As Integer = (7000 + (CType(fromResource, ResourceUsageInfo).Index + 1) * 10) + inputType
                ' Uses the same index formula as the forward direction, this time matching IP2
                ' BACnet object resources among the unsupported resources.
                Dim fromObjectResource = project.ResourceManager.UnsupportedResources.OfType(Of Configuration.IP2.IP2MultiSensorBacnetObjectResource).FirstOrDefault(Function(r) CType(r, ResourceUsageInfo).Index = objectIndex)
                If fromObjectResource IsNot Nothing Then
                    Dim deviceIndex As Integer = (7000 + (CType(toResource, ResourceUsageInfo).Index + 1) * 10) + inputType
                    Dim toObjectResource As Configuration.IP.BacnetIPMultiSensorObjectResource = CType(toResource.GetInputResource(inputType, True), Configuration.IP.BacnetIPMultiSensorObjectResource)

                    Try
                        AdvancedResourceCopyRule.CopyResource(fromObjectResource, toObjectResource, False)
                    Catch ex As Exception
                        NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy all resource '{fromObjectResource.GetDefaultNameToDisplay()}' properties.", ex)
                    End Try
                End If
            Next
        End Sub

    End Class

End Namespace
