' Converts BACnet light-and-sunblind input resources, light output resources and sunblind output
' resources between the IP and IP2 configuration models, in both directions. ConvertResourceTo
' looks at the source object's runtime type and the requested target type, then hands off to one
' of six private converters. No converter builds a standalone target. Each one finds the module of
' the other model that has the same module identifier, creating and saving one if there is none,
' and then picks that module's related resource whose programmer name matches.
' AdvancedResourceCopyRule then copies the properties; for the output resources, a named handler
' also carries the timing values over through BaseValue.
Imports System.Runtime.InteropServices
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP.New
Imports Braretix.Gpl.Model.Configuration.Rest
Imports Braretix.Gpl.Model.Extensions
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Resources
Imports Braretix.Gpl.Model.Rules
Imports Braretix.Shared.Properties
Imports NLog


Namespace Compatibility.IP2
    ''' <summary>
    ''' Has no fields, so every conversion works only through the project passed in, and one
    ''' instance can serve any number of calls.
    ''' </summary>
    Public Class IP2BacnetLightSunblindResourceConverter
        Implements IResourceConverter

        ''' <summary>
        ''' The requested type passes a Case when it is the listed target type or derives from it,
        ''' because IsAssignableFrom is called on the listed type with toRessourceType as the
        ''' argument. Any pair not listed throws; a listed pair whose lookup fails returns Nothing.
        ''' </summary>
        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim toResource As AdvancedConfigurableResource = Nothing

            ' Select Case True checks each Case expression from top to bottom and runs only the
            ' first one that is True.
            Select Case True
                Case TypeOf fromResource Is BacnetIPLightAndSunblindModuleInputResource AndAlso GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertLightSunblindInputFromIP(TryCast(fromResource, BacnetIPLightAndSunblindModuleInputResource), project, platform)

                Case TypeOf fromResource Is BacnetIPLightOutputResource AndAlso GetType(IP2BacnetLightOutputResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertLightOutputFromIP(TryCast(fromResource, BacnetIPLightOutputResource), project, platform)

                Case TypeOf fromResource Is BacnetIPSunblindOutputResource AndAlso GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertSunblindOutputFromIP(TryCast(fromResource, BacnetIPSunblindOutputResource), project, platform)

                Case TypeOf fromResource Is IP2BacnetLightAndSunblindModuleInputResource AndAlso GetType(BacnetIPLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertLightSunblindInputToIP(TryCast(fromResource, IP2BacnetLightAndSunblindModuleInputResource), project, platform)

                Case TypeOf fromResource Is IP2BacnetLightOutputResource AndAlso GetType(BacnetIPLightOutputResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertLightOutputToIP(TryCast(fromResource, IP2BacnetLightOutputResource), project, platform)

                Case TypeOf fromResource Is IP2BacnetSunblindOutputResource AndAlso GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertSunblindOutputToIP(TryCast(fromResource, IP2BacnetSunblindOutputResource), project, platform)

                Case Else
                    ' Both full type names go into the message so the rejected pair can be
                    ' identified from the exception alone.
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toRessourceType.FullName))
            End Select

            Return toResource
        End Function


    ''' <summary>
    ''' Goes from the IP input model to IP2 by reusing the IP2 input resource under the IP2 module
    ''' that has the same identifier and number, then copies properties with no extra handlers.
    ''' </summary>
    Private Function ConvertLightSunblindInputFromIP(fromResource As Configuration.IP.BacnetIPLightAndSunblindModuleInputResource, project As Project, platform As Platform) As IP2BacnetLightAndSunblindModuleInputResource

            ' Module identifier, module number and programmer name are the only values used to
            ' locate the target; the platform parameter is not used here, and the compatibility
            ' check in the lookup uses project.DevicePlatform.
            Dim toResource = CType(GetLightSunblindIP2Resource(fromResource.ModuleIdentifier.Value, fromResource.ModuleNumber.Value, fromResource.ProgrammerName.Value, GetType(IP2BacnetLightAndSunblindModuleInputResource), project), IP2BacnetLightAndSunblindModuleInputResource)

            ' Nothing arrives here when the identifier is unknown, the module is not compatible
            ' with the project's platform, or no related resource has the programmer name;
            ' ConvertResourceTo then returns Nothing.
            If toResource Is Nothing Then
                Return Nothing
            End If

            Try
                ' A failed copy is logged and not rethrown, so the caller still gets the target
                ' resource, possibly only partly updated.
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try

            Return toResource
        End Function
        Private Function ConvertLightOutputFromIP(fromResource As Configuration.IP.BacnetIPLightOutputResource, project As Project, platform As Platform) As IP2BacnetLightOutputResource

            Dim toResource = CType(GetLightSunblindIP2Resource(fromResource.ModuleIdentifier.Value, fromResource.ModuleNumber.Value, fromResource.ProgrammerName.Value, GetType(IP2BacnetLightOutputResource), project), IP2BacnetLightOutputResource)

            If toResource Is Nothing Then
                Return Nothing
            End If

            ' The handler collection is typed with the source and target resource types, so the
            ' lambda below receives both resources already cast.
            Dim handlers = New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP.BacnetIPLightOutputResource, IP2BacnetLightOutputResource)()

            ' The handler is registered under this name and passed to CopyResource along with the
            ' resources.
            handlers.AddHandler("SetPropertiesWithUnitFromSource",
                Sub(fromRes As Configuration.IP.BacnetIPLightOutputResource, toRes As IP2BacnetLightOutputResource)
                    ' FadeTime is moved by assigning BaseValue directly from source to target.
                    toRes.FadeTime.BaseValue = fromRes.FadeTime.BaseValue
                End Sub)

            Try
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, handlers)
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try

            Return toResource
        End Function
        Private Function ConvertSunblindOutputFromIP(fromResource As Configuration.IP.BacnetIPSunblindOutputResource, project As Project, platform As Platform) As IP2BacnetSunblindOutputResource

            Dim toResource = CType(GetLightSunblindIP2Resource(fromResource.ModuleIdentifier.Value, fromResource.ModuleNumber.Value, fromResource.ProgrammerName.Value, GetType(IP2BacnetSunblindOutputResource), project), IP2BacnetSunblindOutputResource)

            If toResource Is Nothing Then
                Return Nothing
            End If

            ' Same handler pattern as the light output, but sunblind outputs carry four timing
            ' values.
            Dim handlers = New AdvancedResourceCopyRuleHandlerCollection(Of Configuration.IP.BacnetIPSunblindOutputResource, IP2BacnetSunblindOutputResource)()

            handlers.AddHandler("SetPropertiesWithUnitFromSource",
                Sub(fromRes As Configuration.IP.BacnetIPSunblindOutputResource, toRes As IP2BacnetSunblindOutputResource)
                    ' Each of the four values is assigned through BaseValue, one property at a
                    ' time.
                    toRes.BootDelay.BaseValue = fromRes.BootDelay.BaseValue
                    toRes.TranslationTime.BaseValue = fromRes.TranslationTime.BaseValue
                    toRes.RotationTime.BaseValue = fromRes.RotationTime.BaseValue
                    toRes.RotationStepDelay.BaseValue = fromRes.RotationStepDelay.BaseValue
                End Sub)

            Try
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, handlers)
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try

            Return toResource
        End Function

        ''' <summary>
        ''' Finds or creates the IP module with the given identifier and returns the related
        ''' resource of toResourceType whose programmer name matches, or Nothing.
        ''' </summary>
        Private Function GetLightSunblindIPResource(moduleIdentifier As Integer, moduleNumber As Integer, resourceProgrammerName As String, toResourceType As Type, project As Project) As IPResource
            Dim platform = project.DevicePlatform

            ' The module catalogue entry for the identifier decides whether the conversion can go
            ' ahead; an unknown identifier or a platform mismatch stops it before any module is
            ' created.
            Dim lightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(moduleIdentifier)

            If lightAndSunblindModuleInfo Is Nothing OrElse Not lightAndSunblindModuleInfo.IsPlatformCompatible(platform) Then
                Return Nothing
            End If

            ' Collects every IP light-and-sunblind module in the project; each entry is cast
            ' straight to the module type below.
            Dim resources = project.ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleResource), True)

            Dim modules As New List(Of BacnetIPLightAndSunblindModuleResource)()

            For Each resource As ResourceUsageInfo In resources

                Dim lightAndSunblindModule = CType(resource, BacnetIPLightAndSunblindModuleResource)

                ' Only the identifier decides which modules are candidates; the number is used
                ' later, and only when there are several candidates.
                If lightAndSunblindModule.ModuleIdentifier.Value = moduleIdentifier Then
                    modules.Add(lightAndSunblindModule)
                End If
            Next

            Dim toResource As IPResource = Nothing

            ' If no module has this identifier, one is created so the converted resource has a
            ' module to belong to.
            If modules.Count = 0 Then
                '<=== CREATE RESOURCE
                Dim [module] = CType(project.ResourceManager.CreateNextResource(GetType(BacnetIPLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetIPLightAndSunblindModuleResource)

                ' The new module is registered with the resource manager before its identifier and
                ' number are set and it is saved.
                project.ResourceManager.AddResourceInfo([module])

                [module].ModuleIdentifier.Value = moduleIdentifier
                [module].Number.Value = moduleNumber

                'Save module
                [module].Save()

                ' The child search runs on the new module's own relations; if none of them has the
                ' programmer name, the result is Nothing even though the module was kept.
                toResource = FindResourceFromModule(resourceProgrammerName, toResourceType, [module])
            ElseIf modules.Count = 1 Then
                toResource = FindResourceFromModule(resourceProgrammerName, toResourceType, modules(0))
            Else
                ' With several candidates, the first one whose Number matches wins and the first
                ' in the list is the fallback. For example, with numbers 3 and 5, moduleNumber 5
                ' picks the second and moduleNumber 7 picks the first.
                Dim ModuleToUse = modules(0)
                For Each mbrModule In modules
                    If mbrModule.Number.Value = moduleNumber Then
                        ModuleToUse = mbrModule
                        Exit For
                    End If
                Next
                toResource = FindResourceFromModule(resourceProgrammerName, toResourceType, ModuleToUse)
            End If

            Return toResource
        End Function
        ''' <summary>
        ''' Goes the other way, IP2 to IP, using the IP module lookup; otherwise it works like
        ''' ConvertLightSunblindInputFromIP.
        ''' </summary>
        Private Function ConvertLightSunblindInputToIP(fromResource As IP2BacnetLightAndSunblindModuleInputResource, project As Project, platform As Platform) As Configuration.IP.BacnetIPLightAndSunblindModuleInputResource

            Dim toResource = CType(GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value, fromResource.ModuleNumber.Value, fromResource.ProgrammerName.Value, GetType(Configuration.IP.BacnetIPLightAndSunblindModuleInputResource), project), Configuration.IP.BacnetIPLightAndSunblindModuleInputResource)

            ' Returns Nothing for an unknown or incompatible module or a missing programmer name;
            ' no IP resource is created for the input itself.
            If toResource Is Nothing Then
                Return Nothing
            End If

            Try
                ' As in the other converters, a copy failure is only logged, and the target is
                ' returned anyway.
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False)
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try

            Return toResource
        End Function
        ''' <summary>
        ''' Mirrors ConvertLightOutputFromIP with source and target swapped.
        ''' </summary>
        Private Function ConvertLightOutputToIP(fromResource As IP2BacnetLightOutputResource, project As Project, platform As Platform) As Configuration.IP.BacnetIPLightOutputResource

            Dim toResource = CType(GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value, fromResource.ModuleNumber.Value, fromResource.ProgrammerName.Value, GetType(Configuration.IP.BacnetIPLightOutputResource), project), Configuration.IP.BacnetIPLightOutputResource)

            If toResource Is Nothing Then
                Return Nothing
            End If

            ' The type arguments are swapped compared with the FromIP version, because the
            ' handler's first parameter must match the source resource.
            Dim handlers = New AdvancedResourceCopyRuleHandlerCollection(Of IP2BacnetLightOutputResource, Configuration.IP.BacnetIPLightOutputResource)()

            handlers.AddHandler("SetPropertiesWithUnitFromSource",
                Sub(fromRes As IP2BacnetLightOutputResource, toRes As Configuration.IP.BacnetIPLightOutputResource)
                    ' FadeTime goes through BaseValue, as in the IP-to-IP2 direction.
                    toRes.FadeTime.BaseValue = fromRes.FadeTime.BaseValue
                End Sub)

            Try
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, handlers)
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try

            Return toResource
        End Function
        ''' <summary>
        ''' Mirrors ConvertSunblindOutputFromIP with source and target swapped.
        ''' </summary>
        Private Function ConvertSunblindOutputToIP(fromResource As IP2BacnetSunblindOutputResource, project As Project, platform As Platform) As Configuration.IP.BacnetIPSunblindOutputResource

            Dim toResource = CType(GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value, fromResource.ModuleNumber.Value, fromResource.ProgrammerName.Value, GetType(Configuration.IP.BacnetIPSunblindOutputResource), project), Configuration.IP.BacnetIPSunblindOutputResource)

            If toResource Is Nothing Then
                Return Nothing
            End If

            Dim handlers = New AdvancedResourceCopyRuleHandlerCollection(Of IP2BacnetSunblindOutputResource, Configuration.IP.BacnetIPSunblindOutputResource)()

            handlers.AddHandler("SetPropertiesWithUnitFromSource",
                Sub(fromRes As IP2BacnetSunblindOutputResource, toRes As Configuration.IP.BacnetIPSunblindOutputResource)
                    ' The same four timing values as the forward direction are copied through
                    ' BaseValue, so a round trip carries the same four BaseValues.
                    toRes.BootDelay.BaseValue = fromRes.BootDelay.BaseValue
                    toRes.TranslationTime.BaseValue = fromRes.TranslationTime.BaseValue
                    toRes.RotationTime.BaseValue = fromRes.RotationTime.BaseValue
                    toRes.RotationStepDelay.BaseValue = fromRes.RotationStepDelay.BaseValue
                End Sub)

            Try
                AdvancedResourceCopyRule.CopyResource(fromResource, toResource, False, handlers)
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try

            Return toResource
        End Function


        ''' <summary>
        ''' Same find-or-create logic as GetLightSunblindIPResource, but it searches and creates IP2
        ''' light-and-sunblind modules.
        ''' </summary>
        Private Function GetLightSunblindIP2Resource(moduleIdentifier As Integer, moduleNumber As Integer, resourceProgrammerName As String, toResourceType As Type, project As Project) As IPResource
            Dim platform = project.DevicePlatform

            Dim lightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(moduleIdentifier)

            If lightAndSunblindModuleInfo Is Nothing OrElse Not lightAndSunblindModuleInfo.IsPlatformCompatible(platform) Then
                Return Nothing
            End If

            ' Only IP2 modules are gathered, so an IP module with the same identifier is never
            ' reused as an IP2 target.
            Dim resources = project.ResourceManager.GetResources(GetType(IP2BacnetLightAndSunblindModuleResource), True)

            Dim modules As New List(Of IP2BacnetLightAndSunblindModuleResource)()

            For Each resource As ResourceUsageInfo In resources

                Dim lightAndSunblindModule = CType(resource, IP2BacnetLightAndSunblindModuleResource)

                If lightAndSunblindModule.ModuleIdentifier.Value = moduleIdentifier Then
                    modules.Add(lightAndSunblindModule)
                End If
            Next

            Dim toResource As IPResource = Nothing

            ' A new IP2 module is created, registered, given the identifier and number, and saved,
            ' the same steps in the same order as the IP lookup.
            If modules.Count = 0 Then
                '<=== CREATE RESOURCE
                Dim [module] = CType(project.ResourceManager.CreateNextResource(GetType(IP2BacnetLightAndSunblindModuleResource), Nothing, String.Empty, True), IP2BacnetLightAndSunblindModuleResource)

                project.ResourceManager.AddResourceInfo([module])

                [module].ModuleIdentifier.Value = moduleIdentifier
                [module].Number.Value = moduleNumber

                'Save module
                [module].Save()

                toResource = FindResourceFromModule(resourceProgrammerName, toResourceType, [module])
            ElseIf modules.Count = 1 Then
                toResource = FindResourceFromModule(resourceProgrammerName, toResourceType, modules(0))
            Else
                ' The fallback when no candidate's Number matches is the first module returned by
                ' the resource manager, so the result depends on that listing order.
                Dim ModuleToUse = modules(0)
                For Each mbrModule In modules
                    If mbrModule.Number.Value = moduleNumber Then
                        ModuleToUse = mbrModule
                        Exit For
                    End If
                Next
                toResource = FindResourceFromModule(resourceProgrammerName, toResourceType, ModuleToUse)
            End If

            Return toResource
        End Function


        ''' <summary>
        ''' Goes through the module's relations where it is the source, limited to resourceType, and
        ''' returns the first target whose ProgrammerName property matches.
        ''' </summary>
        Private Function FindResourceFromModule(programmerName As String, resourceType As Type, [module] As BacnetIPLightAndSunblindModuleResource) As IPResource
            For Each relation In [module].GetRelationsAsSource(resourceType)
                Dim resource = CType(relation.ToResource, AdvancedConfigurableResource)

                ' A resource without a ProgrammerName property is skipped by the IsNot Nothing
                ' test instead of failing the search.
                Dim objectProperty = resource.Properties("ProgrammerName")

                ' The match ignores case and uses the invariant culture, so "Light1" matches
                ' "LIGHT1"; a second resource with the same name is never reached.
                If objectProperty IsNot Nothing AndAlso String.Equals(CStr(objectProperty.Value), programmerName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return CType(relation.ToResource, IPResource)
                End If
            Next

            ' Nothing here goes back to the calling converter, which then returns Nothing without
            ' copying.
            Return Nothing
        End Function

    End Class
End Namespace
