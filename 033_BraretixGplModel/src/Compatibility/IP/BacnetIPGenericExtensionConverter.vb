' Converts generic extension resources from the IP model to the Bacnet or ShortStack model, and
' back. ConvertResourceTo checks the runtime type of the source and whether the requested target
' type derives from the expected class, then hands off to one of four private converters. Each
' converter asks the project's resource manager for an inactive target resource and copies
' properties into it with AdvancedResourceCopyRule. Per-property handlers map the IP MacAddress to
' a zero-based index and back, and map ObjectName to Name. A converter returns Nothing when the
' resource manager yields no resource.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.IP

    ''' <summary>
    ''' Stateless converter; every call works only on its arguments and the project's resource
    ''' manager.
    ''' </summary>
    Public Class BacnetIPGenericExtensionConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim toResource As AdvancedConfigurableResource = Nothing

            ' IsAssignableFrom also accepts types derived from the Bacnet class. The private
            ' converters always create the base class itself, so the derived type passed in is not
            ' what gets built.
            If TypeOf fromResource Is IPGenericExtensionResource AndAlso GetType(Configuration.Bacnet.BacnetGenericExtensionResource).IsAssignableFrom(toRessourceType) Then
                toResource = ConvertToBacnet(CType(fromResource, IPGenericExtensionResource), toRessourceType, project, platform)
            ElseIf TypeOf fromResource Is IPGenericExtensionResource AndAlso GetType(Configuration.ShortStack.ShortStackGenericExtensionResource).IsAssignableFrom(toRessourceType) Then
                toResource = ConvertToShortStack(CType(fromResource, IPGenericExtensionResource), toRessourceType, project, platform)
            ElseIf TypeOf fromResource Is Configuration.Bacnet.BacnetGenericExtensionResource AndAlso GetType(IPGenericExtensionResource).IsAssignableFrom(toRessourceType) Then
                toResource = ConvertFromBacnet(CType(fromResource, Configuration.Bacnet.BacnetGenericExtensionResource), toRessourceType, project, platform)
            ElseIf TypeOf fromResource Is Configuration.ShortStack.ShortStackGenericExtensionResource AndAlso GetType(IPGenericExtensionResource).IsAssignableFrom(toRessourceType) Then
                toResource = ConvertFromShortStack(CType(fromResource, Configuration.ShortStack.ShortStackGenericExtensionResource), toRessourceType, project, platform)
            Else
                ' Any other pairing ends here, including IP to IP. The message carries both full
                ' type names.
                Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.[GetType]().FullName, toRessourceType.FullName))
            End If

            Return toResource
        End Function

        ''' <summary>
        ''' The IP MAC address is one-based and the Bacnet index is zero-based, so MAC 5 becomes
        ''' index 4. ConvertFromBacnet reverses this with index plus one.
        ''' </summary>
        Private Function ConvertToBacnet(fromResource As IPGenericExtensionResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource
            'Get the equivalent index
            Dim toResource As Configuration.Bacnet.BacnetGenericExtensionResource = CType(project.ResourceManager.CreateInactiveResource(GetType(Configuration.Bacnet.BacnetGenericExtensionResource), fromResource.MacAddress.Value - 1), Configuration.Bacnet.BacnetGenericExtensionResource)

            ' The resource manager may return Nothing for the requested index. That Nothing passes
            ' straight back through ConvertResourceTo to the caller.
            If toResource Is Nothing Then
                Return Nothing
            End If

            Dim toResourceHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of IPGenericExtensionResource, Configuration.Bacnet.BacnetGenericExtensionResource)
            ' A handler registered under "Name" replaces the plain same-name copy for that
            ' property. The Bacnet Name takes the text of the IP ObjectName.
            toResourceHandlers.AddHandler("Name", Sub(fromRes, ToRes)
                                                      ToRes.Name = fromRes.ObjectName.Value
                                                  End Sub)
            ' Properties without a handler are copied by matching name. Name is filled by the
            ' handler above.
            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, toResourceHandlers)

            Return toResource
        End Function

        ''' <summary>
        ''' Mirrors ConvertToBacnet for the ShortStack type, using the same MAC-minus-one index. MAC
        ''' 1 maps to index 0.
        ''' </summary>
        Private Function ConvertToShortStack(fromResource As IPGenericExtensionResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource
            Dim toResource As Configuration.ShortStack.ShortStackGenericExtensionResource = CType(project.ResourceManager.CreateInactiveResource(GetType(Configuration.ShortStack.ShortStackGenericExtensionResource), fromResource.MacAddress.Value - 1), Configuration.ShortStack.ShortStackGenericExtensionResource)

            If toResource Is Nothing Then
                Return Nothing
            End If

            Dim toResourceHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of IPGenericExtensionResource, Configuration.ShortStack.ShortStackGenericExtensionResource)
            ' The ShortStack Name is taken from the IP ObjectName value, exactly as on the Bacnet
            ' path.
            toResourceHandlers.AddHandler("Name", Sub(fromRes, ToRes)
                                                      ToRes.Name = fromRes.ObjectName.Value
                                                  End Sub)
            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, toResourceHandlers)

            Return toResource
        End Function

        ''' <summary>
        ''' The Bacnet index becomes the IP resource index unchanged. The MAC handler then derives
        ''' the one-based address from that same index.
        ''' </summary>
        Private Function ConvertFromBacnet(fromResource As Configuration.Bacnet.BacnetGenericExtensionResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource
            Dim toResource As IPGenericExtensionResource = CType(project.ResourceManager.CreateInactiveResource(GetType(IPGenericExtensionResource), fromResource.Index), IPGenericExtensionResource)

            If toResource Is Nothing Then
                Return Nothing
            End If

            Dim toResourceHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.Bacnet.BacnetGenericExtensionResource, IPGenericExtensionResource)
            toResourceHandlers.AddHandler("MacAddress", Sub(fromRes, ToRes)
                                                            ' Inverse of ConvertToBacnet: index 4 gives MAC 5,
                                                            ' which converts back to index 4.
                                                            ToRes.MacAddress.Value = fromRes.Index + 1
                                                        End Sub)
            toResourceHandlers.AddHandler("Name", Sub(fromRes, ToRes)
                                                      ' The name goes the other way here: the IP
                                                      ' ObjectName is set from the Bacnet Name.
                                                      ToRes.ObjectName.Value = fromRes.Name
                                                  End Sub)
            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, toResourceHandlers)

            Return toResource
        End Function

        Private Function ConvertFromShortStack(fromResource As Configuration.ShortStack.ShortStackGenericExtensionResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource
            ' Same scheme as ConvertFromBacnet, applied to a ShortStack source.
            Dim toResource As IPGenericExtensionResource = CType(project.ResourceManager.CreateInactiveResource(GetType(IPGenericExtensionResource), fromResource.Index), IPGenericExtensionResource)

            If toResource Is Nothing Then
                Return Nothing
            End If

            Dim toResourceHandlers As New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.ShortStack.ShortStackGenericExtensionResource, IPGenericExtensionResource)
            toResourceHandlers.AddHandler("MacAddress", Sub(fromRes, ToRes)
                                                            ' Index 0 gives MAC 1, matching the minus-one
                                                            ' mapping in ConvertToShortStack.
                                                            ToRes.MacAddress.Value = fromRes.Index + 1
                                                        End Sub)
            toResourceHandlers.AddHandler("Name", Sub(fromRes, ToRes)
                                                      ToRes.ObjectName.Value = fromRes.Name
                                                  End Sub)
            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, toResourceHandlers)

            Return toResource
        End Function
    End Class
End Namespace
