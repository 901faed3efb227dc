' Converts light, sunblind and light-and-sunblind module input resources between the Bacnet and
' ShortStack platforms. It finds the matching resource that is already attached to a module on the
' target side and copies the source's settings into it. ConvertResourceTo picks a direction from
' the source's runtime type and the requested target type. The conversion then reads
' ModuleIdentifier, ModuleNumber and ProgrammerName from the source: the first two find or create
' the target module, and the third selects the related resource under it. Both directions mirror
' each other, and only the ShortStack direction adjusts DimmingManagement's KeepDefaultOnClone
' around the copy.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility

    ''' <summary>
    ''' Holds no state, so one instance can serve any number of conversions.
    ''' </summary>
    Public Class LightSunblindResourceConverter
        Implements IResourceConverter


#Region "IResourceConverter"

        ''' <summary>
        ''' Returns the target-platform resource filled from fromResource, or Nothing when no target
        ''' resource with the same ProgrammerName exists under the chosen module; an unsupported
        ''' type pair throws instead of returning.
        ''' </summary>
        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo

            Dim convertedResource As AdvancedConfigurableResource = Nothing

            ' Select Case True takes the first case whose condition is True, and IsAssignableFrom
            ' lets toRessourceType be the named target class or any subclass of it; the sunblind
            ' and module input cases reuse the light output methods, which only use the properties
            ' all three kinds share.
            Select Case True
                Case TypeOf fromResource Is BacnetLightOutputResource AndAlso GetType(ShortStackLightOutputResource).IsAssignableFrom(toRessourceType)
                    convertedResource = ConvertLightOutputToShortStack(CType(fromResource, BacnetResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is BacnetSunblindOutputResource AndAlso GetType(ShortStackSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    convertedResource = ConvertLightOutputToShortStack(CType(fromResource, BacnetResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is BacnetLightAndSunblindModuleInputResource AndAlso GetType(ShortStackLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    convertedResource = ConvertLightOutputToShortStack(CType(fromResource, BacnetResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is ShortStackLightOutputResource AndAlso GetType(BacnetLightOutputResource).IsAssignableFrom(toRessourceType)
                    convertedResource = ConvertLightOutputToBacnet(CType(fromResource, ShortStackResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is ShortStackSunblindOutputResource AndAlso GetType(BacnetSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    convertedResource = ConvertLightOutputToBacnet(CType(fromResource, ShortStackResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is ShortStackLightAndSunblindModuleInputResource AndAlso GetType(BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    convertedResource = ConvertLightOutputToBacnet(CType(fromResource, ShortStackResource), toRessourceType, project, platform)

                Case Else
                    ' Any other pair, such as a request that stays on the same platform, ends here
                    ' with a message naming both full type names.
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toRessourceType.FullName))

            End Select

            Return convertedResource

        End Function

#End Region


#Region "Bacnet -> ShortStack"

        Private Function ConvertLightOutputToShortStack(fromResource As BacnetResource, toResourceType As Type, project As Project, platform As Platform) As ShortStackResource

            Dim properties = fromResource.Properties
            ' CInt and CStr convert the stored property values, so a non-numeric ModuleIdentifier
            ' or ModuleNumber throws here before any module is looked up or created.
            Dim moduleIdentifier = CInt(properties("ModuleIdentifier").Value)
            Dim moduleNumber = CInt(properties("ModuleNumber").Value)
            Dim programmerName = CStr(properties("ProgrammerName").Value)

            ' As a side effect this may create and save a new target module, even when no target
            ' resource is found under it afterwards.
            Dim newResource = GetShortStackLightSunblindResource(moduleIdentifier, moduleNumber, programmerName, toResourceType, project)

            ' When no target is found, nothing is copied and Nothing goes back to
            ' ConvertResourceTo.
            If newResource IsNot Nothing Then

                ' outputType is the OutputType value when the source has DimmingManagement,
                ' otherwise LightDimming0_10V, in both cases converted to Double.
                Dim outputType = CDbl(If(properties.Contains("DimmingManagement"), properties("OutputType").Value, LightAndSunblindOutputType.LightDimming0_10V))
                ' Example: an outputType of 2 or 5 gives False and DimmingManagement is left
                ' alone; 0 or 3 gives True.
                Dim keepLightOutputType = outputType <> 2 AndAlso Not outputType = 5

                Try
                    If keepLightOutputType Then
                        ' The flag is set on the source's DimmingManagement only for the length of
                        ' the copy; the Finally block clears it again.
                        properties("DimmingManagement").KeepDefaultOnClone = True
                    End If

                    AdvancedResourceCopyRule.CopyResource(fromResource, newResource, False)

                Catch ex As Exception

                    ' Copy failures are logged with the exception and swallowed, so the caller
                    ' still gets newResource, which may be only partly filled.
                    NLog.LogManager.GetLogger("PlatformTraceSource").Error(
                        String.Format(
                            "Unable to copy resource '{0}' into resource '{1}'.",
                            fromResource.GetDefaultNameToDisplay(),
                            newResource.GetDefaultNameToDisplay()
                        ),
                        ex
                    )

                Finally
                    ' Runs whether or not the copy threw, and Save persists the cleared flag on
                    ' the source property.
                    If keepLightOutputType Then
                        properties("DimmingManagement").KeepDefaultOnClone = False
                        properties("DimmingManagement").Save()
                    End If
                End Try

            End If

            Return newResource

        End Function

        ''' <summary>
        ''' With no module carrying this ModuleIdentifier, a new one is created, registered, given
        ''' the identifier and number, and saved; with exactly one, it is used whatever its Number;
        ''' with several, the first whose Number equals moduleNumber wins, else the first found.
        ''' Example: identifier 7 matches modules numbered 1 and 3, so moduleNumber 3 picks the
        ''' second and moduleNumber 5 falls back to the first.
        ''' </summary>
        Private Function GetShortStackLightSunblindResource(moduleIdentifier As Integer, moduleNumber As Integer, resourceProgrammerName As String, toResourceType As Type, project As Project) As ShortStackResource

            Dim modules = project.ResourceManager.GetResources(GetType(ShortStackLightAndSunblindModuleResource), True)
            Dim matchingModules As List(Of ShortStackLightAndSunblindModuleResource) = New List(Of ShortStackLightAndSunblindModuleResource)()

            For Each lightAndSunblindModuleResource As ShortStackLightAndSunblindModuleResource In modules
                If lightAndSunblindModuleResource.ModuleIdentifier.Value = moduleIdentifier Then
                    matchingModules.Add(lightAndSunblindModuleResource)
                End If
            Next

            If matchingModules.Count = 0 Then
                ' no existing resource, create a new
                Dim newModule = CType(project.ResourceManager.CreateNextResource(GetType(ShortStackLightAndSunblindModuleResource), Nothing, String.Empty, True), ShortStackLightAndSunblindModuleResource)
                ' The new module is registered with the resource manager before its identifier and
                ' number are set and saved.
                project.ResourceManager.AddResourceInfo(newModule)
                newModule.ModuleIdentifier.Value = moduleIdentifier
                newModule.Number.Value = moduleNumber
                newModule.Save()
                Return FindShortStackLightSunblindResourceFromModule(resourceProgrammerName, toResourceType, newModule)
            ElseIf matchingModules.Count = 1 Then
                Return FindShortStackLightSunblindResourceFromModule(resourceProgrammerName, toResourceType, matchingModules(0))
            Else
                'Find the most accurate module (right type and right number)
                Dim foundModule = matchingModules(0)
                For Each selectedModule As ShortStackLightAndSunblindModuleResource In matchingModules
                    If selectedModule.Number.Value = moduleNumber Then
                        foundModule = selectedModule
                        Exit For
                    End If
                Next
                Return FindShortStackLightSunblindResourceFromModule(resourceProgrammerName, toResourceType, foundModule)
            End If

        End Function

        ''' <summary>
        ''' Walks the relations where the module is the source for resourceType and returns the
        ''' first target whose ProgrammerName equals programmerName, ignoring case under the
        ''' invariant culture ("Light1" matches "LIGHT1"); a target without that property is
        ''' skipped, and no match gives Nothing.
        ''' </summary>
        Private Function FindShortStackLightSunblindResourceFromModule(programmerName As String, resourceType As Type, [module] As ShortStackLightAndSunblindModuleResource) As ShortStackResource
            For Each relations As ResourceRelationship In [module].GetRelationsAsSource(resourceType)
                Dim progNameProp = CType(relations.ToResource, AdvancedConfigurableResource).Properties("ProgrammerName")
                If progNameProp IsNot Nothing AndAlso String.Equals(CStr(progNameProp.Value), programmerName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return CType(relations.ToResource, ShortStackResource)
                End If
            Next
            Return Nothing
        End Function


#End Region


#Region "ShortStack -> Bacnet"

        ''' <summary>
        ''' Mirrors ConvertLightOutputToShortStack without the DimmingManagement handling: the same
        ''' three source properties locate or create a Bacnet module and its related target
        ''' resource.
        ''' </summary>
        Private Function ConvertLightOutputToBacnet(fromResource As ShortStackResource, toResourceType As Type, project As Project, platform As Platform) As BacnetResource

            Dim properties = fromResource.Properties

            Dim moduleIdentifier = CInt(properties("ModuleIdentifier").Value)
            Dim moduleNumber = CInt(properties("ModuleNumber").Value)
            Dim programmerName = CStr(properties("ProgrammerName").Value)

            Dim newResource = GetBacnetLightSunblindResource(moduleIdentifier, moduleNumber, programmerName, toResourceType, project)

            ' No matching Bacnet resource means nothing is copied.
            If newResource Is Nothing Then
                Return Nothing
            Else
                Try
                    AdvancedResourceCopyRule.CopyResource(fromResource, newResource, False)
                Catch ex As Exception

                    ' As in the other direction, a failed copy is only logged, and newResource is
                    ' still returned.
                    NLog.LogManager.GetLogger("PlatformTraceSource").Error(
                        String.Format(
                            "Unable to copy resource '{0}' into resource '{1}'.",
                            fromResource.GetDefaultNameToDisplay(),
                            newResource.GetDefaultNameToDisplay()
                        ),
                        ex
                    )

                End Try

                Return newResource
            End If

        End Function

        ''' <summary>
        ''' Uses the same module selection rules as GetShortStackLightSunblindResource, applied to
        ''' Bacnet modules.
        ''' </summary>
        Private Function GetBacnetLightSunblindResource(moduleIdentifier As Integer, moduleNumber As Integer, resourceProgrammerName As String, toResourceType As Type, project As Project) As BacnetResource

            Dim modules = project.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)
            Dim matchingModules As List(Of BacnetLightAndSunblindModuleResource) = New List(Of BacnetLightAndSunblindModuleResource)()

            For Each lightAndSunblindModuleResource As BacnetLightAndSunblindModuleResource In modules
                If lightAndSunblindModuleResource.ModuleIdentifier.Value = moduleIdentifier Then
                    matchingModules.Add(lightAndSunblindModuleResource)
                End If
            Next

            If matchingModules.Count = 0 Then
                ' no existing resource, create a new
                Dim newModule = CType(project.ResourceManager.CreateNextResource(GetType(BacnetLightAndSunblindModuleResource), Nothing, String.Empty, True), BacnetLightAndSunblindModuleResource)
                project.ResourceManager.AddResourceInfo(newModule)
                newModule.ModuleIdentifier.Value = moduleIdentifier
                newModule.Number.Value = moduleNumber
                newModule.Save()
                Return FindBacnetLightSunblindResourceFromModule(resourceProgrammerName, toResourceType, newModule)
            ElseIf matchingModules.Count = 1 Then
                Return FindBacnetLightSunblindResourceFromModule(resourceProgrammerName, toResourceType, matchingModules(0))
            Else
                'Find the most accurate module (right type and right number)
                Dim foundModule = matchingModules(0)
                For Each selectedModule As BacnetLightAndSunblindModuleResource In matchingModules
                    If selectedModule.Number.Value = moduleNumber Then
                        foundModule = selectedModule
                        Exit For
                    End If
                Next
                Return FindBacnetLightSunblindResourceFromModule(resourceProgrammerName, toResourceType, foundModule)
            End If

        End Function

        ''' <summary>
        ''' Uses the same ProgrammerName matching as FindShortStackLightSunblindResourceFromModule
        ''' and casts the match to BacnetResource.
        ''' </summary>
        Private Function FindBacnetLightSunblindResourceFromModule(programmerName As String, resourceType As Type, [module] As BacnetLightAndSunblindModuleResource) As BacnetResource
            For Each relations As ResourceRelationship In [module].GetRelationsAsSource(resourceType)
                Dim progNameProp = CType(relations.ToResource, AdvancedConfigurableResource).Properties("ProgrammerName")
                If progNameProp IsNot Nothing AndAlso String.Equals(CStr(progNameProp.Value), programmerName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return CType(relations.ToResource, BacnetResource)
                End If
            Next
            Return Nothing
        End Function


#End Region


    End Class

End Namespace
