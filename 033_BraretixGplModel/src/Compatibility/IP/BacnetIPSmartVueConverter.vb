' Converts SmartVue resources between their BACnet and IP forms, in both directions, for scene
' configuration resources and for module resources. ConvertResourceTo picks one of four private
' converters from the runtime type of the source. Each converter creates an inactive target of the
' opposite family at the source's index and copies all settings across with
' AdvancedResourceCopyRule. It then rewrites only the bindings that carry the family's write
' priority: BACnet priority 14 becomes IP priority 16 and the object instance moves up by 100, and
' the IP-to-BACnet path undoes both. Each converter saves the target before returning it and
' returns Nothing when the target cannot be created.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Bacnet

Namespace Compatibility.IP
    Public Class BacnetIPSmartVueConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As Configuration.AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            ' The source type alone fixes the target family, so toRessourceType appears here only
            ' in the error text; the cases are tested top to bottom and the first true one runs.
            Select Case True

                Case TypeOf fromResource Is SmartVueResource
                    Return ConvertBacnetCommonToIP(CType(fromResource, SmartVueResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is BacnetSmartVueModuleResource
                    Return ConvertBacnetModuleToIP(CType(fromResource, BacnetSmartVueModuleResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is IPSmartVueSceneConfigurationResource
                    Return ConvertIPCommonToBacnet(CType(fromResource, IPSmartVueSceneConfigurationResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is IPSmartVueModuleResource
                    Return ConvertIPModuleToBacnet(CType(fromResource, IPSmartVueModuleResource), toRessourceType, project, platform)
                Case Else
                    ' Any other source type throws, which is different from the Nothing returned
                    ' when a target cannot be created.
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toRessourceType.FullName))
            End Select
        End Function

        Private Function ConvertBacnetCommonToIP(fromResource As SmartVueResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource
            ' The IP scene configuration is created inactive with the source's index, and a
            ' Nothing result is passed straight back to the caller.
            Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IPSmartVueSceneConfigurationResource), fromResource.Index), IPSmartVueSceneConfigurationResource)

            If toResource Is Nothing Then Return Nothing

            ' The copy runs first, so the binding loop below edits the copied values on the target
            ' rather than the source.
            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)

            For Each binding As Configuration.IP.SmartVueBindingInfo In toResource.RegisterBindings
                ' Only bindings at BACnet priority 14 change. For example, priority 14 on
                ' AnalogValue instance 5 becomes priority 16 on instance 105, while a binding at
                ' priority 8 keeps both its priority and its instance.
                If binding.WritePriority.Value = 14 Then
                    binding.WritePriority.Value = 16
                    ' The priority is saved on its own before the identifier is rewritten, in
                    ' addition to the final save of the whole resource.
                    binding.WritePriority.Save()
                    ConvertBacnetObjectIdentifierToIP(binding, CType(platform, IPPlatform))
                End If
            Next

            ' Discharge and Purge scenes are removed from the IP target, so the converted
            ' configuration keeps every other scene type.
            For Each obsoleteScene In toResource.SceneManager.GetAllScenes().Where(Function(scene) scene.SceneType = SmartVueSceneType.Discharge OrElse scene.SceneType = SmartVueSceneType.Purge)
                obsoleteScene.Remove()
            Next

            ' Persists the priority changes and scene removals made on the target.
            toResource.Save()

            Return toResource
        End Function

        Private Function ConvertBacnetModuleToIP(fromResource As BacnetSmartVueModuleResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource
            ' Follows the same steps as the scene configuration converter, but with no scene
            ' cleanup, because a module resource only goes through the binding loop.
            Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IPSmartVueModuleResource), fromResource.Index), IPSmartVueModuleResource)

            If toResource Is Nothing Then Return Nothing

            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)

            ' Convert all binding with priority 14 to priority 16
            For Each binding As Configuration.IP.SmartVueBindingInfo In toResource.RegisterBindings
                If binding.WritePriority.Value = 14 Then
                    binding.WritePriority.Value = 16
                    binding.WritePriority.Save()
                    ConvertBacnetObjectIdentifierToIP(binding, CType(platform, IPPlatform))
                End If
            Next

            toResource.Save()

            Return toResource
        End Function

        Private Function ConvertIPCommonToBacnet(fromResource As IPSmartVueSceneConfigurationResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource
            Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(SmartVueResource), fromResource.Index), SmartVueResource)

            If toResource Is Nothing Then Return Nothing

            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)

            For Each binding In toResource.RegisterBindings
                ' This is the reverse rule: only bindings at IP priority 16 drop to BACnet
                ' priority 14 and have their instance shifted back. For example, priority 16 on
                ' BinaryValue 105 becomes priority 14 on instance 5.
                If binding.WritePriority.Value = 16 Then
                    binding.WritePriority.Value = 14
                    binding.WritePriority.Save()
                    ConvertIPObjectIdentifierToBacnet(binding, CType(platform, BacnetPlatform))
                End If
            Next

            toResource.Save()

            Return toResource
        End Function

        Private Function ConvertIPModuleToBacnet(fromResource As IPSmartVueModuleResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource
            ' Module counterpart of the IP-to-BACnet conversion, with the same index reuse and the
            ' same Nothing result when creation fails.
            Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetSmartVueModuleResource), fromResource.Index), BacnetSmartVueModuleResource)

            If toResource Is Nothing Then Return Nothing

            AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)

            For Each binding In toResource.RegisterBindings
                If binding.WritePriority.Value = 16 Then
                    binding.WritePriority.Value = 14
                    binding.WritePriority.Save()
                    ConvertIPObjectIdentifierToBacnet(binding, CType(platform, BacnetPlatform))
                End If
            Next

            toResource.Save()

            Return toResource
        End Function

        Private Sub ConvertBacnetObjectIdentifierToIP(binding As Configuration.IP.SmartVueBindingInfo, platform As IPPlatform)
            ' Only analog and binary input, output and value objects are renumbered; any other
            ' object type leaves the binding as copied.
            Select Case binding.ObjectIdentifier.ObjectType
                Case network.Data.Bacnet.ObjectType.AnalogInput, network.Data.Bacnet.ObjectType.AnalogOutput, network.Data.Bacnet.ObjectType.AnalogValue, network.Data.Bacnet.ObjectType.BinaryInput, network.Data.Bacnet.ObjectType.BinaryOutput, network.Data.Bacnet.ObjectType.BinaryValue, network.Data.Bacnet.ObjectType.AnalogValue, network.Data.Bacnet.ObjectType.BinaryValue
                    ' Instances 0 to 999 move up by 100 into 100 to 1099, the same range the
                    ' reverse conversion shifts back. So 999 becomes 1099, while 1000 and above
                    ' keep their number.
                    If (binding.ObjectIdentifier.InstanceId < 1000) Then
                        ' The packed numeric identifier is rebuilt from the unchanged object type
                        ' and the new instance, then saved.
                        binding.NumericObjectIdentifier.Value = New ObjectIdentifier(binding.ObjectIdentifier.ObjectType, binding.ObjectIdentifier.InstanceId + 100).ToUInt32()
                        binding.NumericObjectIdentifier.Save()
                    End If
            End Select
        End Sub

        Private Sub ConvertIPObjectIdentifierToBacnet(binding As Configuration.Bacnet.SmartVueBindingInfo, platform As BacnetPlatform)
            Select Case binding.ObjectIdentifier.ObjectType
                Case network.Data.Bacnet.ObjectType.AnalogInput, network.Data.Bacnet.ObjectType.AnalogOutput, network.Data.Bacnet.ObjectType.AnalogValue, network.Data.Bacnet.ObjectType.BinaryInput, network.Data.Bacnet.ObjectType.BinaryOutput, network.Data.Bacnet.ObjectType.BinaryValue, network.Data.Bacnet.ObjectType.AnalogValue, network.Data.Bacnet.ObjectType.BinaryValue
                    ' Shifts back by 100 from instance 100 up to 1099, so 105 returns to 5 and 1099
                    ' to 999. An IP instance of 2000 stays 2000.
                    If binding.ObjectIdentifier.InstanceId >= 100 AndAlso binding.ObjectIdentifier.InstanceId < 1100 Then
                        ' As on the way in, the object type stays the same and only the instance
                        ' part of the packed value changes before it is saved.
                        binding.NumericObjectIdentifier.Value = New ObjectIdentifier(binding.ObjectIdentifier.ObjectType, binding.ObjectIdentifier.InstanceId - 100).ToUInt32()
                        binding.NumericObjectIdentifier.Save()
                    End If
            End Select
        End Sub
    End Class
End Namespace
