' Converts SmartVue module resources between the IP and IP2 families, in either direction.
' ConvertResourceTo chooses the direction from the source's runtime type and the requested type.
' Each direction then creates an inactive target at the source's index and copies properties with
' AdvancedResourceCopyRule. It also registers one named handler that carries the MAC address
' across. Copy exceptions are logged, and the target is returned even if it is only partly filled.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Upgrade
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.IP2

    Public Class IP2SmartVueModuleResourceConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            ' The first true Case wins; a requested type that the IP2 or IP class is assignable to
            ' is accepted, not only the exact class.
            Select Case True
                Case TypeOf fromResource Is Configuration.IP.IPSmartVueModuleResource AndAlso GetType(Configuration.IP2.IP2SmartVueModuleResource).IsAssignableFrom(toResourceType)
                    Return ConvertSmartVueFromIP(DirectCast(fromResource, Configuration.IP.IPSmartVueModuleResource), project, platform)
                Case TypeOf fromResource Is Configuration.IP2.IP2SmartVueModuleResource AndAlso GetType(Configuration.IP.IPSmartVueModuleResource).IsAssignableFrom(toResourceType)
                    Return ConvertSmartVueToIP(fromResource, project, platform)
                Case Else
                    ' Pairings other than IP to IP2 or IP2 to IP end the conversion with an
                    ' exception.
                    Throw New Exception($"Unsupported conversion from {fromResource.GetType().FullName} to {toResourceType.FullName}")
            End Select
        End Function

        Public Function ConvertSmartVueFromIP(fromResource As Configuration.IP.IPSmartVueModuleResource, project As Project, platform As Platform) As Configuration.IP2.IP2SmartVueModuleResource
            ' The target takes the source's Index; when the resource manager cannot create it,
            ' Nothing is returned and nothing is copied.
            Dim toResource As Configuration.IP2.IP2SmartVueModuleResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP2.IP2SmartVueModuleResource), CType(fromResource, ResourceUsageInfo).Index)
            If toResource Is Nothing Then Return Nothing

            Dim copyHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP.IPSmartVueModuleResource, Configuration.IP2.IP2SmartVueModuleResource)
            ' The MAC address goes through a named handler passed to the copy rule; the handler
            ' sets the target property from the source value and then calls Save on it.
            copyHandlers.AddHandler("SetMacAddressFromSource", Sub(fromRes, toRes)
                                                                   toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
                                                                   toRes.MacAddress.Save()
                                                               End Sub)

            Try
                ' Any exception from the copy, including one from the MAC handler, is logged under
                ' the source's display name instead of propagating.
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyHandlers)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy all resource '{CType(fromResource, ResourceUsageInfo).GetDefaultNameToDisplay()}' properties.", ex)
            End Try

            Return toResource
        End Function

        Public Function ConvertSmartVueToIP(fromResource As AdvancedConfigurableResource, project As Project, platform As Platform) As AdvancedConfigurableResource
            ' Reverse direction: an inactive IP module is created at the IP2 source's index, and
            ' Nothing is returned if creation fails.
            Dim toResource As Configuration.IP.IPSmartVueModuleResource = project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP.IPSmartVueModuleResource), CType(fromResource, ResourceUsageInfo).Index)
            If toResource Is Nothing Then Return Nothing

            Dim copyHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP2.IP2SmartVueModuleResource, Configuration.IP.IPSmartVueModuleResource)
            ' Same MAC handling as the forward direction, with the generic arguments swapped so
            ' fromRes is the IP2 module.
            copyHandlers.AddHandler("SetMacAddressFromSource", Sub(fromRes, toRes)
                                                                   toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
                                                                   toRes.MacAddress.Save()
                                                               End Sub)

            Try
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, copyHandlers)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error($"Unable to copy all resource '{CType(fromResource, ResourceUsageInfo).GetDefaultNameToDisplay()}' properties.", ex)
            End Try

            Return toResource
        End Function

    End Class

End Namespace
