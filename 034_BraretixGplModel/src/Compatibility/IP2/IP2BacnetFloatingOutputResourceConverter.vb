' Converts a BACnet floating output between the IP and IP2 resource types, in either direction, so
' that a project can be moved between platforms. ConvertResourceTo picks the direction, and the
' chosen converter creates an inactive target resource with the same index. That converter then
' registers two named handlers and runs AdvancedResourceCopyRule.CopyResource. One handler links
' the target to its IO module, and the other copies the close and open output settings. Settings
' for each output are read from the matching hardware output of the other platform, found among
' the project's unsupported resources by index.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.IP2

    Public Class IP2BacnetFloatingOutputResourceConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As Configuration.AdvancedConfigurableResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo

            ' Select Case True runs the first case whose condition is True. Each case needs the
            ' source's runtime type to match and the requested target type to accept the opposite
            ' platform's resource, so asking for the same platform falls through to the exception.
            Select Case True
                Case TypeOf fromResource Is Configuration.IP.BacnetIPFloatingOutputResource AndAlso GetType(Configuration.IP2.IP2BacnetFloatingOutputResource).IsAssignableFrom(toResourceType)
                    Return ConvertFloatingOutputFromIP(TryCast(fromResource, Configuration.IP.BacnetIPFloatingOutputResource), project, platform)
                Case TypeOf fromResource Is Configuration.IP2.IP2BacnetFloatingOutputResource AndAlso GetType(Configuration.IP.BacnetIPFloatingOutputResource).IsAssignableFrom(toResourceType)
                    Return ConvertFloatingOutputToIP(TryCast(fromResource, Configuration.IP2.IP2BacnetFloatingOutputResource), project, platform)
                Case Else
                    Throw New Exception($"Unsupported conversion from {fromResource.[GetType]().FullName} to {toResourceType.FullName}")
            End Select

        End Function

        ''' <summary>
        ''' Returns Nothing when the resource manager cannot create the target at the source's
        ''' index. When it can, the returned resource has been filled in by CopyResource and both
        ''' handlers.
        ''' </summary>
        Private Function ConvertFloatingOutputFromIP(fromResource As Configuration.IP.BacnetIPFloatingOutputResource, project As Project, platform As Platform) As Configuration.IP2.IP2BacnetFloatingOutputResource

            Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP2.IP2BacnetFloatingOutputResource), fromResource.Index), Configuration.IP2.IP2BacnetFloatingOutputResource)
            If toResource IsNot Nothing Then
                Dim advancedCopyRuleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP.BacnetIPFloatingOutputResource, Configuration.IP2.IP2BacnetFloatingOutputResource)()
                ' This lambda ignores its fromRes and toRes arguments and uses the source and
                ' target captured from the enclosing method.
                advancedCopyRuleHandlers.AddHandler(
                    "RestoreIP2FloatingOutputRelationWithIOModule",
                    Sub(fromRes, toRes) RestoreIP2FloatingOutputRelationWithIOModule(project, fromResource, toResource))

                advancedCopyRuleHandlers.AddHandler(
                    "RestoreIP2FloatingOutputsConfiguration",
                    Sub(fromRes, toRes) RestoreIP2FloatingOutputsConfiguration(project, fromRes, toRes))

                ' The handlers are only registered above; they take effect inside CopyResource, so
                ' the relation and output settings exist only after this call.
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, advancedCopyRuleHandlers)
                Return toResource
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' The output indexes must be written first, because the lookups below filter on
        ''' toResource.CloseOutput.Value and toResource.OpenOutput.Value. Each index is expected to
        ''' match a BACnet IP hardware output among the unsupported resources. Only the alarm and
        ''' trend log flags are carried over to the IP2 output connected at that index.
        ''' </summary>
        Private Sub RestoreIP2FloatingOutputsConfiguration(project As Project, fromResource As Configuration.IP.BacnetIPFloatingOutputResource, toResource As Configuration.IP2.IP2BacnetFloatingOutputResource)
            toResource.CloseOutput.FastSetValue(fromResource.CloseOutput.Value)
            toResource.OpenOutput.FastSetValue(fromResource.OpenOutput.Value)
            ' FirstOrDefault yields Nothing when no hardware output has this index; the property
            ' reads below then need that match to exist.
            Dim closeOutputValueResource = CType(project.ResourceManager.UnsupportedResources.OfType(Of Configuration.IP.BacnetIPHardwareOutputResource)().Where(Function(hwo) hwo.Index = toResource.CloseOutput.Value).FirstOrDefault(), Configuration.IP.BacnetIPHardwareOutputResource)
            Dim closeOutputConnectedResource = toResource.GetCloseOutputResource()
            closeOutputConnectedResource.AlarmProperty.Value = closeOutputValueResource.AlarmProperty.Value
            closeOutputConnectedResource.GenerateTrendLogProperty.Value = closeOutputValueResource.GenerateTrendLogProperty.Value
            Dim openOutputValueResource = CType(project.ResourceManager.UnsupportedResources.OfType(Of Configuration.IP.BacnetIPHardwareOutputResource)().Where(Function(hwo) hwo.Index = toResource.OpenOutput.Value).FirstOrDefault(), Configuration.IP.BacnetIPHardwareOutputResource)
            Dim openOutputConnectedResource = toResource.GetOpenOutputResource()
            openOutputConnectedResource.AlarmProperty.Value = openOutputValueResource.AlarmProperty.Value
            openOutputConnectedResource.GenerateTrendLogProperty.Value = openOutputValueResource.GenerateTrendLogProperty.Value
        End Sub

        ''' <summary>
        ''' The IO module index comes from floating-point division of the output index, rounded by
        ''' CInt. For example, 305 gives 3.05 - 1 = 2.05, so module 2. CInt rounds halves to even,
        ''' so 150 gives module 0 and 250 gives module 2.
        ''' </summary>
        Private Sub RestoreIP2FloatingOutputRelationWithIOModule(project As Project, fromResource As Configuration.IP.BacnetIPFloatingOutputResource, toResource As Configuration.IP2.IP2BacnetFloatingOutputResource)
            'RESTORE MERGEABLE RELATION WITH IO MODULE
            Dim relatedResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP2.IP2BacnetIOModuleResource), CInt((fromResource.Index / 100) - 1), True), Configuration.IP2.IP2BacnetIOModuleResource)
            ' When no IP2 IO module exists at that index, one is created inactive. It gets the
            ' default module id from BacnetIPIOModuleResource and is saved before the relation is
            ' added.
            If relatedResource Is Nothing Then
                relatedResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP2.IP2BacnetIOModuleResource), CInt((fromResource.Index / 100) - 1)), Configuration.IP2.IP2BacnetIOModuleResource)
                relatedResource.ModuleId.Value = Configuration.IP.BacnetIPIOModuleResource.GetDefaultIOModuleId(relatedResource)
                relatedResource.Save()
            End If
            ' SingleOwnership makes the IO module the owner of the converted floating output.
            project.ResourceManager.AddRelation(relatedResource, toResource, ResourceRelationshipType.SingleOwnership)
        End Sub

        ''' <summary>
        ''' Mirrors ConvertFloatingOutputFromIP for the IP2-to-IP direction. It returns Nothing when
        ''' the inactive IP resource cannot be created.
        ''' </summary>
        Private Function ConvertFloatingOutputToIP(fromResource As Configuration.IP2.IP2BacnetFloatingOutputResource, project As Project, platform As Platform) As Configuration.IP.BacnetIPFloatingOutputResource

            Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP.BacnetIPFloatingOutputResource), fromResource.Index), Configuration.IP.BacnetIPFloatingOutputResource)
            If toResource IsNot Nothing Then
                Dim advancedCopyRuleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP2.IP2BacnetFloatingOutputResource, Configuration.IP.BacnetIPFloatingOutputResource)()
                advancedCopyRuleHandlers.AddHandler(
                    "RestoreBacnetIPFloatingPairRelationWithIOModule",
                    Sub(fromRes, toRes) RestoreBacnetIPFloatingPairRelationWithIOModule(project, fromResource, toResource))

                advancedCopyRuleHandlers.AddHandler(
                    "RestoreBacnetIPFloatingOutputsConfiguration",
                    Sub(fromRes, toRes) RestoreBacnetIPFloatingOutputsConfiguration(project, fromRes, toRes))

                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, advancedCopyRuleHandlers)
                Return toResource
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Same order and lookup as the IP2 restore. Here the hardware outputs searched are IP2
        ''' ones left in the unsupported resources, and their alarm and trend log flags go to the
        ''' connected IP outputs.
        ''' </summary>
        Private Sub RestoreBacnetIPFloatingOutputsConfiguration(project As Project, fromResource As Configuration.IP2.IP2BacnetFloatingOutputResource, toResource As Configuration.IP.BacnetIPFloatingOutputResource)
            toResource.CloseOutput.FastSetValue(fromResource.CloseOutput.Value)
            toResource.OpenOutput.FastSetValue(fromResource.OpenOutput.Value)

            Dim closeOutputValueResource = CType(project.ResourceManager.UnsupportedResources.OfType(Of Configuration.IP2.IP2BacnetHardwareOutputResource)().Where(Function(hwo) hwo.Index = toResource.CloseOutput.Value).FirstOrDefault(), Configuration.IP2.IP2BacnetHardwareOutputResource)
            Dim closeOutputConnectedResource = toResource.GetCloseOutputResource()
            closeOutputConnectedResource.AlarmProperty.Value = closeOutputValueResource.AlarmProperty.Value
            closeOutputConnectedResource.GenerateTrendLogProperty.Value = closeOutputValueResource.GenerateTrendLogProperty.Value

            Dim openOutputValueResource = CType(project.ResourceManager.UnsupportedResources.OfType(Of Configuration.IP2.IP2BacnetHardwareOutputResource)().Where(Function(hwo) hwo.Index = toResource.OpenOutput.Value).FirstOrDefault(), Configuration.IP2.IP2BacnetHardwareOutputResource)
            Dim openOutputConnectedResource = toResource.GetOpenOutputResource()
            openOutputConnectedResource.AlarmProperty.Value = openOutputValueResource.AlarmProperty.Value
            openOutputConnectedResource.GenerateTrendLogProperty.Value = openOutputValueResource.GenerateTrendLogProperty.Value

        End Sub

        ''' <summary>
        ''' Uses the same index-divided-by-100-minus-one rounding as the IP2 relation method. Unlike
        ''' that method, this call to GetResourceInfo passes no third argument.
        ''' </summary>
        Private Sub RestoreBacnetIPFloatingPairRelationWithIOModule(project As Project, fromResource As Configuration.IP2.IP2BacnetFloatingOutputResource, toResource As Configuration.IP.BacnetIPFloatingOutputResource)
            'RESTORE MERGEABLE RELATION WITH IO MODULE
            Dim relatedResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.BacnetIPIOModuleResource), CInt((fromResource.Index / 100) - 1)), Configuration.IP.BacnetIPIOModuleResource)
            ' A missing BACnet IP IO module is created inactive at the derived index, given its
            ' default module id and saved, so that AddRelation below has a module to link.
            If relatedResource Is Nothing Then
                relatedResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP.BacnetIPIOModuleResource), CInt((fromResource.Index / 100) - 1)), Configuration.IP.BacnetIPIOModuleResource)
                relatedResource.ModuleId.Value = Configuration.IP.BacnetIPIOModuleResource.GetDefaultIOModuleId(relatedResource)
                relatedResource.Save()
            End If
            project.ResourceManager.AddRelation(relatedResource, toResource, ResourceRelationshipType.SingleOwnership)
        End Sub

    End Class

End Namespace
