' Converts light-and-sunblind configuration resources between three families: Bacnet, the BacnetIP
' variant and ShortStack. For each conversion the code finds or creates the matching resource on
' the other side and copies its settings into it. ConvertResourceTo looks at the source's runtime
' type and the requested target type and sends the work to one private converter for that pair.
' Whole-resource converters find their target through the GetLightSunblind...Resource helpers:
' these choose or create a module by identifier and number, then match a child by programmer name.
' Object-level converters work out the target's index arithmetically from the source's index. Most
' converters suspend the target's events, copy inside a Try that only logs failures, then save and
' resume events.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports NLog

Namespace Compatibility.IP
    ''' <summary>
    ''' Holds no state. Every call reads and writes resources only through the project's
    ''' ResourceManager and the resources it hands back, so the same instance can serve any number
    ''' of conversions.
    ''' </summary>
    Public Class BacnetIPLightSunblindResourceConverter
        Implements IResourceConverter

        ''' <summary>
        ''' Returns the converted resource for whole-resource conversions. It returns Nothing when
        ''' the helper finds no compatible module, or when the chosen module has no child whose
        ''' programmer name matches the source's. The platform argument is passed on to each
        ''' converter, but the module compatibility checks inside the helpers read
        ''' project.DevicePlatform instead.
        ''' </summary>
        Public Function ConvertResourceTo(ByVal fromResource As AdvancedConfigurableResource, ByVal toRessourceType As System.Type, ByVal project As Project, ByVal platform As Platforms.Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim resultResource As AdvancedConfigurableResource = Nothing
            ' Select Case True tests the Case expressions from top to bottom and runs only the
            ' first one that is True. If a source type could satisfy several rows, the earlier row
            ' wins. Each row combines a runtime TypeOf test on the source with IsAssignableFrom on
            ' the requested type, so a subclass of the named target type also selects that row.
            Select Case True
                Case TypeOf fromResource Is BacnetLightAndSunblindModuleInputResource AndAlso GetType(BacnetIPLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    ' Bacnet to IP, whole resources: the input, light output and sunblind output
                    ' converters each return the IP resource they wrote into.
                    resultResource = ConvertLightSunblindInputFromBacnet(DirectCast(fromResource, BacnetLightAndSunblindModuleInputResource), project, platform)
                Case TypeOf fromResource Is BacnetLightAndSunblindModuleInputObjectResource AndAlso GetType(BacnetIPLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    ' Object-level rows update an IP resource that already exists at a computed
                    ' index and leave resultResource at Nothing. ConvertResourceTo therefore
                    ' returns Nothing for them even when the copy succeeds.
                    ConvertLightSunblindInputObjectFromBacnet(DirectCast(fromResource, BacnetLightAndSunblindModuleInputObjectResource), project, platform)
                Case TypeOf fromResource Is BacnetLightOutputResource AndAlso GetType(BacnetIPLightOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertLightOutputFromBacnet(DirectCast(fromResource, BacnetLightOutputResource), project, platform)
                Case TypeOf fromResource Is BacnetLightOutputObjectResource AndAlso GetType(BacnetIPLightOutputResource).IsAssignableFrom(toRessourceType)
                    ConvertLightOutputObjectFromBacnet(DirectCast(fromResource, BacnetLightOutputObjectResource), project, platform)
                Case TypeOf fromResource Is BacnetSunblindOutputResource AndAlso GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertSunblindOutputFromBacnet(DirectCast(fromResource, BacnetSunblindOutputResource), project, platform)
                Case TypeOf fromResource Is BacnetSunblindOutputRotationObjectResource AndAlso GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    ' Rotation and translation objects share one converter. The enum value passed
                    ' here tells it which concrete Bacnet type to cast the source back to, and
                    ' which output object of the IP sunblind to fill.
                    ConvertSunblindOutputObjectFromBacnet(DirectCast(fromResource, BacnetObjectResource), BacnetIPSunblindOutputObjectType.Rotation, project, platform)
                Case (TypeOf fromResource Is BacnetSunblindOutputTranslationObjectResource OrElse TypeOf fromResource Is BacnetSunblindOutputTranslationObjectResource) AndAlso GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    ConvertSunblindOutputObjectFromBacnet(DirectCast(fromResource, BacnetObjectResource), BacnetIPSunblindOutputObjectType.Translation, project, platform)
                Case TypeOf fromResource Is ShortStack.ShortStackLightAndSunblindModuleInputResource AndAlso GetType(BacnetIPLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    ' ShortStack to IP uses the same module-and-programmer-name lookup as the
                    ' Bacnet rows. ShortStack objects have no row of their own, so they fall
                    ' through to Case Else.
                    resultResource = ConvertLightSunblindInputFromShortStack(DirectCast(fromResource, ShortStack.ShortStackLightAndSunblindModuleInputResource), project, platform)
                Case TypeOf fromResource Is ShortStack.ShortStackLightOutputResource AndAlso GetType(BacnetIPLightOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertLightOutputFromShortStack(DirectCast(fromResource, ShortStack.ShortStackLightOutputResource), project, platform)
                Case TypeOf fromResource Is ShortStack.ShortStackSunblindOutputResource AndAlso GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertSunblindOutputFromShortStack(DirectCast(fromResource, ShortStack.ShortStackSunblindOutputResource), project, platform)
                Case TypeOf fromResource Is BacnetIPLightAndSunblindModuleInputResource AndAlso GetType(BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    ' IP to Bacnet. The same IP source types also appear in the IP-to-ShortStack
                    ' rows below, so here the requested target type alone decides the direction.
                    resultResource = ConvertLightSunblindInputToBacnet(DirectCast(fromResource, BacnetIPLightAndSunblindModuleInputResource), project, platform)
                Case TypeOf fromResource Is BacnetIPLightOutputResource AndAlso GetType(BacnetLightOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertLightOutputToBacnet(DirectCast(fromResource, BacnetIPLightOutputResource), project, platform)
                Case TypeOf fromResource Is BacnetIPSunblindOutputResource AndAlso GetType(BacnetSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertSunblindOutputToBacnet(DirectCast(fromResource, BacnetIPSunblindOutputResource), project, platform)
                Case TypeOf fromResource Is BacnetIPSunblindOutputObjectResource AndAlso GetType(BacnetSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    ' An IP sunblind output object carries its own OutputObjectType, so the
                    ' reverse converter takes no enum argument. Like the other object rows, it
                    ' returns Nothing to the caller.
                    ConvertSunblindOutputObjectToBacnet(DirectCast(fromResource, BacnetIPSunblindOutputObjectResource), project, platform)
                Case TypeOf fromResource Is BacnetIPLightAndSunblindModuleInputResource AndAlso GetType(ShortStack.ShortStackLightAndSunblindModuleInputResource).IsAssignableFrom(toRessourceType)
                    ' IP to ShortStack. These rows are reached only when the target type is not
                    ' assignable to any Bacnet type tested above.
                    resultResource = ConvertLightSunblindInputToShortStack(DirectCast(fromResource, BacnetIPLightAndSunblindModuleInputResource), project, platform)
                Case TypeOf fromResource Is BacnetIPLightOutputResource AndAlso GetType(ShortStack.ShortStackLightOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertLightOutputToShortStack(DirectCast(fromResource, BacnetIPLightOutputResource), project, platform)
                Case TypeOf fromResource Is BacnetIPSunblindOutputResource AndAlso GetType(ShortStack.ShortStackSunblindOutputResource).IsAssignableFrom(toRessourceType)
                    resultResource = ConvertSunblindOutputToShortStack(DirectCast(fromResource, BacnetIPSunblindOutputResource), project, platform)
                Case Else
                    ' Any source/target pair not listed above ends here, including ShortStack to
                    ' Bacnet or the reverse. The message gives both full type names so the caller
                    ' can see which pair was asked for.
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toRessourceType.FullName))
            End Select
            Return resultResource
        End Function

#Region "Bacnet -> IP"
        ''' <summary>
        ''' Finds the IP input through the source's module identifier, module number and programmer
        ''' name, then copies only the name. Unlike most converters here, the copy is not wrapped in
        ''' Try, so an exception from the assignment or from Save reaches the caller.
        ''' </summary>
        Private Function ConvertLightSunblindInputFromBacnet(fromResource As BacnetLightAndSunblindModuleInputResource, project As Project, platform As Platform) As BacnetIPLightAndSunblindModuleInputResource
            Dim toResource As BacnetIPLightAndSunblindModuleInputResource = GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetIPLightAndSunblindModuleInputResource),
                                                                                                            project)
            ' Nothing here means one of two things: the module identifier is unknown or cannot run
            ' on the project's platform, or no child of the chosen module has the programmer name.
            ' In the second case the helper may already have created and saved a new module.
            If toResource Is Nothing Then Return Nothing
            ' SuspendEvents and ResumeEvents bracket both the property writes and the Save, so the
            ' target's events stay suspended until the saved state is in place.
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            ' Specific action
            ' Common action
            toResource.Name = fromResource.Name
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' Bacnet input objects are numbered as one flat list with four points per module (ppm). IP
        ''' inputs sit at 8000 + (module + 1) * 100 + 10 + point. Example: Index 6 gives module 1
        ''' (Floor(6/4)) and point 2 (6 Mod 4), so the target index is 8000 + 200 + 10 + 2 = 8212.
        ''' Only ObjectName and the two COV timing values are copied.
        ''' </summary>
        Private Sub ConvertLightSunblindInputObjectFromBacnet(fromResource As BacnetLightAndSunblindModuleInputObjectResource, project As Project, platform As Platform)
            Dim ppm As Integer = 4
            ' The / operator returns a Double, so Math.Floor removes the fraction before the
            ' Integer assignment. For Index 7, 7/4 = 1.75 floors to module 1.
            Dim fromModuleIndex As Integer = Math.Floor(fromResource.Index / ppm)
            Dim fromPointIndex As Integer = fromResource.Index Mod ppm
            ' Since the point is always below ppm for a non-negative index, the +10 input block
            ' stays clear of the +20 light-output and +30 sunblind blocks used by the sibling
            ' converters.
            Dim toIndex As Integer = 8000 + ((fromModuleIndex + 1) * 100) + 10 + fromPointIndex '10: lightSunblindInput object
            ' The target is looked up directly by the computed index. If no IP input answers at
            ' that index, the method returns quietly and creates nothing.
            Dim toLightSunblindInput As BacnetIPLightAndSunblindModuleInputResource = project.ResourceManager.GetResourceInfo(GetType(BacnetIPLightAndSunblindModuleInputResource), toIndex, True)
            If toLightSunblindInput Is Nothing Then Return
            toLightSunblindInput.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toLightSunblindInput.GetDefaultNameToDisplay())
            ' A failure while copying is only logged. The method still saves the target with
            ' whatever properties were assigned before the exception.
            Try
                ' Specific action
                toLightSunblindInput.ObjectName.Value = fromResource.ObjectName.Value
                toLightSunblindInput.CovMinSendTime.Value = fromResource.CovMinSendTime.Value
                toLightSunblindInput.CovPeriod.Value = fromResource.CovPeriod.Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toLightSunblindInput.GetDefaultNameToDisplay()), ex)
            End Try
            ' Common action
            ' Finalization
            toLightSunblindInput.Save()
            toLightSunblindInput.ResumeEvents()
        End Sub

        ''' <summary>
        ''' Copies a Bacnet light output onto the IP light output with the same module and
        ''' programmer name. Dimming settings are copied only when the source is a PWM or 0-10 V
        ''' dimming output; other output types leave the target's dimming and fade values unchanged.
        ''' </summary>
        Private Function ConvertLightOutputFromBacnet(fromResource As BacnetLightOutputResource, project As Project, platform As Platform) As BacnetIPLightOutputResource
            Dim toResource As BacnetIPLightOutputResource = GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetIPLightOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Specific action
                If fromResource.OutputType.Value = LightAndSunblindOutputType.PWM OrElse fromResource.OutputType.Value = LightAndSunblindOutputType.LightDimming0_10V Then
                    toResource.DimmingManagement.Value = fromResource.DimmingManagement.Value
                    ' The Bacnet FadeTime is read through Value, but the IP side is written
                    ' through BaseValue.
                    toResource.FadeTime.BaseValue = fromResource.FadeTime.Value
                End If
                ' Common action
                toResource.Name = fromResource.Name
                ' DefaultAction is copied whatever the output type, after the name.
                toResource.DefaultAction.Value = fromResource.DefaultAction.Value
                ' The Bacnet resource keeps the reverse flag as the first entry of its Options
                ' list. The IP resource holds it in its own ReverseAction property. If Options is
                ' empty, the indexer throws, the Catch logs the error, and Save still runs.
                toResource.ReverseAction.Value = fromResource.Options.Value(0).Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' Same index scheme as the input objects, with block offset 20. Example: Index 5 gives
        ''' module 1 and point 1, so the target is 8000 + 200 + 20 + 1 = 8221.
        ''' </summary>
        Private Sub ConvertLightOutputObjectFromBacnet(fromResource As BacnetLightOutputObjectResource, project As Project, platform As Platform)
            Dim ppm As Integer = 4
            Dim fromModuleIndex As Integer = Math.Floor(fromResource.Index / ppm)
            Dim fromPointIndex As Integer = fromResource.Index Mod ppm
            Dim toIndex As Integer = 8000 + ((fromModuleIndex + 1) * 100) + 20 + fromPointIndex '20: lightOutput object
            Dim toLightOutput As BacnetIPLightOutputResource = project.ResourceManager.GetResourceInfo(GetType(BacnetIPLightOutputResource), toIndex, True)
            If toLightOutput Is Nothing Then Return
            toLightOutput.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toLightOutput.GetDefaultNameToDisplay())
            Try
                ' Specific action
                If toLightOutput.OutputType.Value = LightAndSunblindOutputType.PWM OrElse toLightOutput.OutputType.Value = LightAndSunblindOutputType.LightDimming0_10V Then
                    toLightOutput.CovIncrement.Value = fromResource.CovIncrement.Value
                    toLightOutput.ObjectUnit.Value = fromResource.ObjectUnit.Value
                End If
                toLightOutput.ObjectName.Value = fromResource.ObjectName.Value
                toLightOutput.CovMinSendTime.Value = fromResource.CovMinSendTime.Value
                toLightOutput.CovPeriod.Value = fromResource.CovPeriod.Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toLightOutput.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toLightOutput.Save()
            toLightOutput.ResumeEvents()
        End Sub

        ''' <summary>
        ''' Copies every translation and rotation parameter of a Bacnet sunblind onto the matching
        ''' IP sunblind. BootDelay, TranslationTime, RotationTime and RotationStepDelay go through
        ''' BaseValue on both sides. Positions, steps and default actions go through Value.
        ''' </summary>
        Private Function ConvertSunblindOutputFromBacnet(fromResource As BacnetSunblindOutputResource, project As Project, platform As Platform) As BacnetIPSunblindOutputResource
            Dim toResource As BacnetIPSunblindOutputResource = GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetIPSunblindOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Specific action
                ' Common action
                toResource.Name = fromResource.Name
                toResource.BootDelay.BaseValue = fromResource.BootDelay.BaseValue
                toResource.TranslationTime.BaseValue = fromResource.TranslationTime.BaseValue
                toResource.TranslationMinPosition.Value = fromResource.TranslationMinPosition.Value
                toResource.TranslationMaxPosition.Value = fromResource.TranslationMaxPosition.Value
                toResource.TranslationDefaultAction.Value = fromResource.TranslationDefaultAction.Value
                ' The translation reverse flag comes from the first entry of TranslationOptions.
                ' The rotation reverse flag below likewise comes from RotationOptions.
                toResource.TranslationReverseAction.Value = fromResource.TranslationOptions.Value(0).Value
                toResource.RotationTime.BaseValue = fromResource.RotationTime.BaseValue
                toResource.RotationRealMinPosition.Value = fromResource.RotationRealMinPosition.Value
                toResource.RotationRealMaxPosition.Value = fromResource.RotationRealMaxPosition.Value
                toResource.RotationMinPosition.Value = fromResource.RotationMinPosition.Value
                toResource.RotationMaxPosition.Value = fromResource.RotationMaxPosition.Value
                toResource.RotationDefaultAction.Value = fromResource.RotationDefaultAction.Value
                toResource.RotationReverseAction.Value = fromResource.RotationOptions.Value(0).Value
                toResource.RotationSteps.Value = fromResource.RotationSteps.Value
                toResource.RotationStepDelay.BaseValue = fromResource.RotationStepDelay.BaseValue
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function


        ''' <summary>
        ''' Uses the same flat-index scheme with block offset 30. Example: Index 9 gives module 2
        ''' and point 1, so the target is 8000 + 300 + 30 + 1 = 8331. The rotation object and
        ''' translation object of one Bacnet sunblind both land on that one IP sunblind output, and
        ''' objectType separates them.
        ''' </summary>
        Private Sub ConvertSunblindOutputObjectFromBacnet(ByVal fromResource As BacnetObjectResource, ByVal objectType As BacnetIPSunblindOutputObjectType, project As Project, platform As Platform)
            Dim ppm As Integer = 4
            Dim fromModuleIndex As Integer = Math.Floor(fromResource.Index / ppm)
            Dim fromPointIndex As Integer = fromResource.Index Mod ppm
            Dim toIndex As Integer = 8000 + ((fromModuleIndex + 1) * 100) + 30 + fromPointIndex '30: sunblindOuput object
            Dim toSunblindOutput As BacnetIPSunblindOutputResource = project.ResourceManager.GetResourceInfo(GetType(BacnetIPSunblindOutputResource), toIndex, True)
            If toSunblindOutput Is Nothing Then Return
            toSunblindOutput.SuspendEvents()
            ' Fetches the output object of the requested kind from the IP sunblind. The COV and
            ' unit settings are written onto that child, and the child is what the info log names
            ' as the target.
            Dim objectResource As BacnetIPSunblindOutputObjectResource = toSunblindOutput.GetOutputObjectResource(objectType, True)
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), objectResource.GetDefaultNameToDisplay())
            Try
                ' The cast must match objectType. ConvertResourceTo passes Rotation only for
                ' rotation sources and Translation only for translation sources. A mismatched pair
                ' would raise InvalidCastException, which the Catch logs.
                If objectType = BacnetIPSunblindOutputObjectType.Rotation Then
                    ' Specific action
                    objectResource.ObjectName.Value = DirectCast(fromResource, BacnetSunblindOutputRotationObjectResource).ObjectName.Value
                    objectResource.CovMinSendTime.Value = DirectCast(fromResource, BacnetSunblindOutputRotationObjectResource).CovMinSendTime.Value
                    objectResource.CovPeriod.Value = DirectCast(fromResource, BacnetSunblindOutputRotationObjectResource).CovPeriod.Value
                    objectResource.CovIncrement.Value = DirectCast(fromResource, BacnetSunblindOutputRotationObjectResource).CovIncrement.Value
                    objectResource.ObjectUnit.Value = DirectCast(fromResource, BacnetSunblindOutputRotationObjectResource).ObjectUnit.Value
                Else
                    objectResource.ObjectName.Value = DirectCast(fromResource, BacnetSunblindOutputTranslationObjectResource).ObjectName.Value
                    objectResource.CovMinSendTime.Value = DirectCast(fromResource, BacnetSunblindOutputTranslationObjectResource).CovMinSendTime.Value
                    objectResource.CovPeriod.Value = DirectCast(fromResource, BacnetSunblindOutputTranslationObjectResource).CovPeriod.Value
                    objectResource.CovIncrement.Value = DirectCast(fromResource, BacnetSunblindOutputTranslationObjectResource).CovIncrement.Value
                    objectResource.ObjectUnit.Value = DirectCast(fromResource, BacnetSunblindOutputTranslationObjectResource).ObjectUnit.Value
                End If
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toSunblindOutput.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            objectResource.Save()
            toSunblindOutput.Save()
            toSunblindOutput.ResumeEvents()
        End Sub
#End Region

#Region "IP -> Bacnet"
        ''' <summary>
        ''' Copies an IP input onto the Bacnet input with the same module and programmer name. The
        ''' name goes on the Bacnet resource itself. ObjectName and the COV timings go on its object
        ''' resource through GetObjectResource, whereas on the IP side they sit directly on the
        ''' input.
        ''' </summary>
        Private Function ConvertLightSunblindInputToBacnet(fromResource As BacnetIPLightAndSunblindModuleInputResource, project As Project, platform As Platform) As BacnetLightAndSunblindModuleInputResource
            Dim toResource As BacnetLightAndSunblindModuleInputResource = GetLightSunblindBacnetResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetLightAndSunblindModuleInputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Common action
                toResource.Name = fromResource.Name
                ' Specific action
                toResource.GetObjectResource().ObjectName.Value = fromResource.ObjectName.Value
                toResource.GetObjectResource().CovMinSendTime.Value = fromResource.CovMinSendTime.Value
                toResource.GetObjectResource().CovPeriod.Value = fromResource.CovPeriod.Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' Copies an IP light output onto the Bacnet one. For PWM or 0-10 V outputs it copies
        ''' dimming management, fade time, COV increment and unit. For every output type it copies
        ''' name, default action, reverse flag, object name and COV timings.
        ''' </summary>
        Private Function ConvertLightOutputToBacnet(fromResource As BacnetIPLightOutputResource, project As Project, platform As Platform) As BacnetLightOutputResource
            Dim toResource As BacnetLightOutputResource = GetLightSunblindBacnetResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetLightOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Specific action
                If fromResource.OutputType.Value = LightAndSunblindOutputType.PWM OrElse fromResource.OutputType.Value = LightAndSunblindOutputType.LightDimming0_10V Then
                    toResource.DimmingManagement.Value = fromResource.DimmingManagement.Value
                    ' The Bacnet FadeTime may or may not be a ScalarWithUnitsProperty. When it is,
                    ' the IP base value is copied across. Otherwise the IP displayed Value is
                    ' assigned to the plain property.
                    Dim bacnetFadeTimeRes As ScalarWithUnitsProperty = TryCast(toResource.FadeTime, ScalarWithUnitsProperty)
                    If (bacnetFadeTimeRes IsNot Nothing) Then
                        bacnetFadeTimeRes.BaseValue = fromResource.FadeTime.BaseValue
                    Else
                        toResource.FadeTime.Value = fromResource.FadeTime.Value
                    End If
                    ' COV increment and unit are written only for dimming outputs. This matches
                    ' the gate in the Bacnet-to-IP object converter, which copies these two values
                    ' only for the same output types.
                    toResource.GetObjectResource().CovIncrement.Value = fromResource.CovIncrement.Value
                    toResource.GetObjectResource().ObjectUnit.Value = fromResource.ObjectUnit.Value
                End If
                ' Common action
                toResource.Name = fromResource.Name
                toResource.DefaultAction.Value = fromResource.DefaultAction.Value
                ' The reverse flag is written both into the first Options entry and into
                ' ReverseAction, so the two Bacnet views hold the same value after the copy.
                toResource.Options.Value(0).Value = fromResource.ReverseAction.Value
                toResource.ReverseAction.Value = fromResource.ReverseAction.Value
                ' Specific action
                toResource.GetObjectResource().ObjectName.Value = fromResource.ObjectName.Value
                toResource.GetObjectResource().CovMinSendTime.Value = fromResource.CovMinSendTime.Value
                toResource.GetObjectResource().CovPeriod.Value = fromResource.CovPeriod.Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' Copies an IP sunblind onto the Bacnet sunblind with the same module and programmer name.
        ''' In this direction BootDelay, RotationTime and RotationStepDelay are copied through
        ''' Value, while TranslationTime is still copied through BaseValue.
        ''' </summary>
        Private Function ConvertSunblindOutputToBacnet(fromResource As BacnetIPSunblindOutputResource, project As Project, platform As Platform) As BacnetSunblindOutputResource
            Dim toResource As BacnetSunblindOutputResource = GetLightSunblindBacnetResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetSunblindOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Common action
                toResource.Name = fromResource.Name
                toResource.BootDelay.Value = fromResource.BootDelay.Value
                toResource.TranslationTime.BaseValue = fromResource.TranslationTime.BaseValue
                toResource.TranslationMinPosition.Value = fromResource.TranslationMinPosition.Value
                toResource.TranslationMaxPosition.Value = fromResource.TranslationMaxPosition.Value
                toResource.TranslationDefaultAction.Value = fromResource.TranslationDefaultAction.Value
                ' Each reverse flag is written both into its Options list's first entry and into
                ' its ReverseAction property, here for translation and below for rotation.
                toResource.TranslationOptions.Value(0).Value = fromResource.TranslationReverseAction.Value
                toResource.TranslationReverseAction.Value = fromResource.TranslationReverseAction.Value
                ' Specific action
                toResource.RotationTime.Value = fromResource.RotationTime.Value
                toResource.RotationRealMinPosition.Value = fromResource.RotationRealMinPosition.Value
                toResource.RotationRealMaxPosition.Value = fromResource.RotationRealMaxPosition.Value
                toResource.RotationMinPosition.Value = fromResource.RotationMinPosition.Value
                toResource.RotationMaxPosition.Value = fromResource.RotationMaxPosition.Value
                toResource.RotationDefaultAction.Value = fromResource.RotationDefaultAction.Value
                toResource.RotationOptions.Value(0).Value = fromResource.RotationReverseAction.Value
                toResource.RotationReverseAction.Value = fromResource.RotationReverseAction.Value
                toResource.RotationSteps.Value = fromResource.RotationSteps.Value
                toResource.RotationStepDelay.Value = fromResource.RotationStepDelay.Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' Reverses the flat-index scheme to find the Bacnet sunblind that owns this IP output
        ''' object. It then copies name, COV timings, COV increment and unit into that sunblind's
        ''' rotation or translation object.
        ''' </summary>
        Private Sub ConvertSunblindOutputObjectToBacnet(ByVal fromResource As BacnetIPSunblindOutputObjectResource, project As Project, platform As Platform)
            ' Recovers the zero-based module index from the hundreds block above 8000. Example:
            ' Index 8242 gives Floor(242/100) - 1 = 1.
            Dim toIndex As Integer = Math.Floor(((fromResource.Index - 8000) / 100)) - 1
            ' The object offset depends on the numeric value of OutputObjectType. A value of 0
            ' gives 30 + 1 * 10 = 40; a value of 1 gives 30 + 2 * 10 = 50.
            Dim outputObjectOffset As Integer = 30 + CInt(fromResource.OutputObjectType.Value + 1) * 10
            ' Taking away the base, the module block and the object offset leaves the point
            ' number. For 8242 with a type value of 0: 8242 - 8000 - 200 - 40 = 2.
            Dim toPointIndex As Integer = fromResource.Index - 8000 - ((toIndex + 1) * 100) - outputObjectOffset
            ' The module index is used as the index of a Bacnet light-and-sunblind module in the
            ' resource manager. If no module is there, the conversion ends quietly with nothing
            ' changed.
            Dim toSunblindModule As BacnetLightAndSunblindModuleResource = project.ResourceManager.GetResourceInfo(GetType(BacnetLightAndSunblindModuleResource), toIndex, True)
            If toSunblindModule Is Nothing Then Return
            ' The module's sunblind outputs are taken in the order GetRelationsAsSource returns
            ' them. The point number then chooses one by position in that list.
            Dim toSunblinds As List(Of ResourceRelationship) = toSunblindModule.GetRelationsAsSource(GetType(BacnetSunblindOutputResource))
            ' A point number beyond the last related sunblind ends the conversion without changing
            ' anything.
            If toPointIndex > toSunblinds.Count - 1 Then Return
            Dim toSunblind As BacnetSunblindOutputResource = toSunblinds(toPointIndex).ToResource
            toSunblind.SuspendEvents()
            Try
                ' The IP object's own type decides whether the rotation or the translation object
                ' of the Bacnet sunblind receives the values.
                If fromResource.OutputObjectType.Value = BacnetIPSunblindOutputObjectType.Rotation Then
                    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toSunblind.GetRotationObjectResource().GetDefaultNameToDisplay())
                    toSunblind.GetRotationObjectResource().ObjectName.Value = fromResource.ObjectName.Value
                    toSunblind.GetRotationObjectResource().CovMinSendTime.Value = fromResource.CovMinSendTime.Value
                    toSunblind.GetRotationObjectResource().CovPeriod.Value = fromResource.CovPeriod.Value
                    toSunblind.GetRotationObjectResource().CovIncrement.Value = fromResource.CovIncrement.Value
                    toSunblind.GetRotationObjectResource().ObjectUnit.Value = fromResource.ObjectUnit.Value
                    ' Each output object is saved on its own before the owning sunblind is saved.
                    toSunblind.GetRotationObjectResource().Save()
                Else
                    LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toSunblind.GetTranslationObjectResource().GetDefaultNameToDisplay())
                    toSunblind.GetTranslationObjectResource().ObjectName.Value = fromResource.ObjectName.Value
                    toSunblind.GetTranslationObjectResource().CovMinSendTime.Value = fromResource.CovMinSendTime.Value
                    toSunblind.GetTranslationObjectResource().CovPeriod.Value = fromResource.CovPeriod.Value
                    toSunblind.GetTranslationObjectResource().CovIncrement.Value = fromResource.CovIncrement.Value
                    toSunblind.GetTranslationObjectResource().ObjectUnit.Value = fromResource.ObjectUnit.Value
                    toSunblind.GetTranslationObjectResource().Save()
                End If
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toSunblind.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toSunblind.Save()
            toSunblind.ResumeEvents()

        End Sub
#End Region

#Region "ShortStack -> IP"
        ''' <summary>
        ''' Only finds the IP input, possibly creating its module along the way, and logs. It does
        ''' not suspend events, copy properties or save the target before returning it.
        ''' </summary>
        Private Function ConvertLightSunblindInputFromShortStack(fromResource As ShortStack.ShortStackLightAndSunblindModuleInputResource, project As Project, platform As Platform) As BacnetIPLightAndSunblindModuleInputResource
            Dim toResource As BacnetIPLightAndSunblindModuleInputResource = GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetIPLightAndSunblindModuleInputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            ' Specific action
            ' Common action
            ' Finalization
            Return toResource
        End Function

        ''' <summary>
        ''' Same mapping as the Bacnet-to-IP light output converter. Dimming and fade values are
        ''' copied only for PWM or 0-10 V outputs, fade time goes into the IP BaseValue, and the
        ''' reverse flag is read from the first Options entry.
        ''' </summary>
        Private Function ConvertLightOutputFromShortStack(fromResource As ShortStack.ShortStackLightOutputResource, project As Project, platform As Platform) As BacnetIPLightOutputResource
            Dim toResource As BacnetIPLightOutputResource = GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetIPLightOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Specific action
                If fromResource.OutputType.Value = LightAndSunblindOutputType.PWM OrElse fromResource.OutputType.Value = LightAndSunblindOutputType.LightDimming0_10V Then
                    toResource.DimmingManagement.Value = fromResource.DimmingManagement.Value
                    toResource.FadeTime.BaseValue = fromResource.FadeTime.Value
                End If
                ' Common action
                toResource.Name = fromResource.Name
                toResource.DefaultAction.Value = fromResource.DefaultAction.Value
                toResource.ReverseAction.Value = fromResource.Options.Value(0).Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' Same one-to-one copy as the Bacnet-to-IP sunblind converter. Time-like values go through
        ''' BaseValue on both sides, and reverse flags come from the first entry of each Options
        ''' list.
        ''' </summary>
        Private Function ConvertSunblindOutputFromShortStack(fromResource As ShortStack.ShortStackSunblindOutputResource, project As Project, platform As Platform) As BacnetIPSunblindOutputResource
            Dim toResource As BacnetIPSunblindOutputResource = GetLightSunblindIPResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(BacnetIPSunblindOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Specific action
                ' Common action
                toResource.Name = fromResource.Name
                toResource.BootDelay.BaseValue = fromResource.BootDelay.BaseValue
                toResource.TranslationTime.BaseValue = fromResource.TranslationTime.BaseValue
                toResource.TranslationMinPosition.Value = fromResource.TranslationMinPosition.Value
                toResource.TranslationMaxPosition.Value = fromResource.TranslationMaxPosition.Value
                toResource.TranslationDefaultAction.Value = fromResource.TranslationDefaultAction.Value
                toResource.TranslationReverseAction.Value = fromResource.TranslationOptions.Value(0).Value
                toResource.RotationTime.BaseValue = fromResource.RotationTime.BaseValue
                toResource.RotationRealMinPosition.Value = fromResource.RotationRealMinPosition.Value
                toResource.RotationRealMaxPosition.Value = fromResource.RotationRealMaxPosition.Value
                toResource.RotationMinPosition.Value = fromResource.RotationMinPosition.Value
                toResource.RotationMaxPosition.Value = fromResource.RotationMaxPosition.Value
                toResource.RotationDefaultAction.Value = fromResource.RotationDefaultAction.Value
                toResource.RotationReverseAction.Value = fromResource.RotationOptions.Value(0).Value
                toResource.RotationSteps.Value = fromResource.RotationSteps.Value
                toResource.RotationStepDelay.BaseValue = fromResource.RotationStepDelay.BaseValue
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function
#End Region

#Region "IP -> ShortStack"
        ''' <summary>
        ''' Copies only the name onto the ShortStack input with the same module and programmer name.
        ''' The ShortStack input receives no object or COV settings.
        ''' </summary>
        Private Function ConvertLightSunblindInputToShortStack(fromResource As BacnetIPLightAndSunblindModuleInputResource, project As Project, platform As Platform) As ShortStack.ShortStackLightAndSunblindModuleInputResource
            Dim toResource As ShortStack.ShortStackLightAndSunblindModuleInputResource = GetLightSunblindShortStackResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(ShortStack.ShortStackLightAndSunblindModuleInputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Common action
                toResource.Name = fromResource.Name
                ' Specific action
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' For PWM or 0-10 V outputs, copies dimming management and fade time, with fade time going
        ''' through plain Value on both sides. The reverse flag is written into both the first
        ''' Options entry and ReverseAction of the ShortStack output.
        ''' </summary>
        Private Function ConvertLightOutputToShortStack(fromResource As BacnetIPLightOutputResource, project As Project, platform As Platform) As ShortStack.ShortStackLightOutputResource
            Dim toResource As ShortStack.ShortStackLightOutputResource = GetLightSunblindShortStackResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(ShortStack.ShortStackLightOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Specific action
                If fromResource.OutputType.Value = LightAndSunblindOutputType.PWM OrElse fromResource.OutputType.Value = LightAndSunblindOutputType.LightDimming0_10V Then
                    toResource.DimmingManagement.Value = fromResource.DimmingManagement.Value
                    toResource.FadeTime.Value = fromResource.FadeTime.Value
                End If
                ' Common action
                toResource.Name = fromResource.Name
                toResource.DefaultAction.Value = fromResource.DefaultAction.Value
                toResource.Options.Value(0).Value = fromResource.ReverseAction.Value
                toResource.ReverseAction.Value = fromResource.ReverseAction.Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function

        ''' <summary>
        ''' Mirrors the IP-to-Bacnet sunblind converter. BootDelay, RotationTime and
        ''' RotationStepDelay are copied through Value, TranslationTime through BaseValue, and each
        ''' reverse flag into both its Options entry and its ReverseAction property.
        ''' </summary>
        Private Function ConvertSunblindOutputToShortStack(fromResource As BacnetIPSunblindOutputResource, project As Project, platform As Platform) As ShortStack.ShortStackSunblindOutputResource
            Dim toResource As ShortStack.ShortStackSunblindOutputResource = GetLightSunblindShortStackResource(fromResource.ModuleIdentifier.Value,
                                                                                                            fromResource.ModuleNumber.Value,
                                                                                                            fromResource.ProgrammerName.Value,
                                                                                                            GetType(ShortStack.ShortStackSunblindOutputResource),
                                                                                                            project)
            If toResource Is Nothing Then Return Nothing
            toResource.SuspendEvents()
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())
            Try
                ' Common action
                toResource.Name = fromResource.Name
                toResource.BootDelay.Value = fromResource.BootDelay.Value
                toResource.TranslationTime.BaseValue = fromResource.TranslationTime.BaseValue
                toResource.TranslationMinPosition.Value = fromResource.TranslationMinPosition.Value
                toResource.TranslationMaxPosition.Value = fromResource.TranslationMaxPosition.Value
                toResource.TranslationDefaultAction.Value = fromResource.TranslationDefaultAction.Value
                toResource.TranslationOptions.Value(0).Value = fromResource.TranslationReverseAction.Value
                toResource.TranslationReverseAction.Value = fromResource.TranslationReverseAction.Value
                ' Specific action
                toResource.RotationTime.Value = fromResource.RotationTime.Value
                toResource.RotationRealMinPosition.Value = fromResource.RotationRealMinPosition.Value
                toResource.RotationRealMaxPosition.Value = fromResource.RotationRealMaxPosition.Value
                toResource.RotationMinPosition.Value = fromResource.RotationMinPosition.Value
                toResource.RotationMaxPosition.Value = fromResource.RotationMaxPosition.Value
                toResource.RotationDefaultAction.Value = fromResource.RotationDefaultAction.Value
                toResource.RotationOptions.Value(0).Value = fromResource.RotationReverseAction.Value
                toResource.RotationReverseAction.Value = fromResource.RotationReverseAction.Value
                toResource.RotationSteps.Value = fromResource.RotationSteps.Value
                toResource.RotationStepDelay.Value = fromResource.RotationStepDelay.Value
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay()), ex)
            End Try
            ' Finalization
            toResource.Save()
            toResource.ResumeEvents()
            Return toResource
        End Function
#End Region

#Region "Relations"
        ''' <summary>
        ''' Finds the IP child resource of toResourceType that belongs to the light-and-sunblind
        ''' module with the given identifier and carries resourceProgrammerName, creating the module
        ''' when none exists. Returns Nothing when the module cannot be used on the project's
        ''' platform or when no matching child is found.
        ''' </summary>
        Private Function GetLightSunblindIPResource(moduleIdentifier As Integer, moduleNumber As Integer, resourceProgrammerName As String, toResourceType As System.Type, project As Project) As IPResource
            Dim platform As Platform = project.DevicePlatform
            ' Check if the platform supports this module
            Dim [module] As Common.LightAndSunblindModuleInfo = Common.LightAndSunblindModuleManager.GetLightAndSunblindModule(moduleIdentifier)
            If [module] Is Nothing OrElse (Not [module].IsPlatformCompatible(platform)) Then Return Nothing
            ' Get the module list
            Dim bacnetModules As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleResource), True)
            Dim bacnetModulesWithIdentifier As List(Of BacnetIPLightAndSunblindModuleResource) = New List(Of BacnetIPLightAndSunblindModuleResource)
            ' The typed loop variable casts each ResourceUsageInfo element to the IP module type.
            ' An element of another type would raise InvalidCastException.
            For Each bacnetModule As BacnetIPLightAndSunblindModuleResource In bacnetModules
                If bacnetModule.ModuleIdentifier.Value = moduleIdentifier Then
                    bacnetModulesWithIdentifier.Add(bacnetModule)
                End If
            Next
            Dim toHvacResource As IPResource = Nothing
            ' Three cases by how many modules share the identifier: none creates one, one uses it,
            ' several pick by number.
            If bacnetModulesWithIdentifier.Count = 0 Then
                ' The new module is created, registered with the resource manager, given the
                ' identifier and number, and saved before it is searched. The child search then
                ' depends on whatever relations the module has at that point.
                Dim newIPModuleResource As BacnetIPLightAndSunblindModuleResource = project.ResourceManager.CreateNextResource(GetType(BacnetIPLightAndSunblindModuleResource), Nothing, String.Empty, True)
                project.ResourceManager.AddResourceInfo(newIPModuleResource)
                newIPModuleResource.ModuleIdentifier.Value = moduleIdentifier
                newIPModuleResource.Number.Value = moduleNumber
                newIPModuleResource.Save()
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, newIPModuleResource)
            ElseIf bacnetModulesWithIdentifier.Count = 1 Then
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, bacnetModulesWithIdentifier.Item(0))
            Else
                ' Let's consider that we link to the first one
                Dim bacnetModule As BacnetIPLightAndSunblindModuleResource = bacnetModulesWithIdentifier.Item(0)
                ' Among several modules with the identifier, the first whose Number equals
                ' moduleNumber wins; if none matches, the first in list order is kept. Example:
                ' numbers 2, 5, 5 with moduleNumber 5 pick the second module; with moduleNumber 7
                ' they pick the first.
                For Each possibleBacnetModule As BacnetIPLightAndSunblindModuleResource In bacnetModulesWithIdentifier
                    If possibleBacnetModule.Number.Value = moduleNumber Then
                        bacnetModule = possibleBacnetModule
                        Exit For
                    End If
                Next
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, bacnetModule)
            End If
            Return toHvacResource
        End Function
        ''' <summary>
        ''' Bacnet counterpart of the IP lookup. It uses the same platform check, the same selection
        ''' of zero, one or several modules by identifier and number, and the same search by
        ''' programmer name, but over Bacnet light-and-sunblind modules.
        ''' </summary>
        Private Function GetLightSunblindBacnetResource(moduleIdentifier As Integer, moduleNumber As Integer, resourceProgrammerName As String, toResourceType As System.Type, project As Project) As BacnetResource
            Dim platform As Platform = project.DevicePlatform
            ' Check if the platform supports this module
            Dim [module] As Common.LightAndSunblindModuleInfo = Common.LightAndSunblindModuleManager.GetLightAndSunblindModule(moduleIdentifier)
            If [module] Is Nothing OrElse (Not [module].IsPlatformCompatible(platform)) Then Return Nothing
            ' Get the module list
            Dim bacnetModules As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(BacnetLightAndSunblindModuleResource), True)
            Dim bacnetModulesWithIdentifier As List(Of BacnetLightAndSunblindModuleResource) = New List(Of BacnetLightAndSunblindModuleResource)
            For Each bacnetModule As BacnetLightAndSunblindModuleResource In bacnetModules
                If bacnetModule.ModuleIdentifier.Value = moduleIdentifier Then
                    bacnetModulesWithIdentifier.Add(bacnetModule)
                End If
            Next
            Dim toHvacResource As BacnetResource = Nothing
            If bacnetModulesWithIdentifier.Count = 0 Then
                ' As on the IP side, a missing Bacnet module is created, registered, numbered and
                ' saved before its children are searched.
                Dim newBacnetModuleResource As BacnetLightAndSunblindModuleResource = project.ResourceManager.CreateNextResource(GetType(BacnetLightAndSunblindModuleResource), Nothing, String.Empty, True)
                project.ResourceManager.AddResourceInfo(newBacnetModuleResource)
                newBacnetModuleResource.ModuleIdentifier.Value = moduleIdentifier
                newBacnetModuleResource.Number.Value = moduleNumber
                newBacnetModuleResource.Save()
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, newBacnetModuleResource)
            ElseIf bacnetModulesWithIdentifier.Count = 1 Then
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, bacnetModulesWithIdentifier.Item(0))
            Else
                ' Let's consider that we link to the first one
                Dim bacnetModule As BacnetLightAndSunblindModuleResource = bacnetModulesWithIdentifier.Item(0)
                For Each possibleBacnetModule As BacnetLightAndSunblindModuleResource In bacnetModulesWithIdentifier
                    If possibleBacnetModule.Number.Value = moduleNumber Then
                        bacnetModule = possibleBacnetModule
                        Exit For
                    End If
                Next
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, bacnetModule)
            End If
            Return toHvacResource
        End Function
        ''' <summary>
        ''' ShortStack counterpart of the same lookup. Modules are filtered by identifier, created
        ''' if absent, preferred by matching Number when several exist, then searched by programmer
        ''' name.
        ''' </summary>
        Private Function GetLightSunblindShortStackResource(moduleIdentifier As Integer, moduleNumber As Integer, resourceProgrammerName As String, toResourceType As System.Type, project As Project) As ShortStack.ShortStackResource
            Dim platform As Platform = project.DevicePlatform
            ' Check if the platform supports this module
            Dim [module] As Common.LightAndSunblindModuleInfo = Common.LightAndSunblindModuleManager.GetLightAndSunblindModule(moduleIdentifier)
            If [module] Is Nothing OrElse (Not [module].IsPlatformCompatible(platform)) Then Return Nothing
            ' Get the module list
            Dim shortStackModules As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(ShortStack.ShortStackLightAndSunblindModuleResource), True)
            Dim shortStackModulesWithIdentifier As List(Of ShortStack.ShortStackLightAndSunblindModuleResource) = New List(Of ShortStack.ShortStackLightAndSunblindModuleResource)
            For Each shortStackModule As ShortStack.ShortStackLightAndSunblindModuleResource In shortStackModules
                If shortStackModule.ModuleIdentifier.Value = moduleIdentifier Then
                    shortStackModulesWithIdentifier.Add(shortStackModule)
                End If
            Next
            Dim toHvacResource As ShortStack.ShortStackResource = Nothing
            If shortStackModulesWithIdentifier.Count = 0 Then
                Dim newShortStackModuleResource As ShortStack.ShortStackLightAndSunblindModuleResource = project.ResourceManager.CreateNextResource(GetType(ShortStack.ShortStackLightAndSunblindModuleResource), Nothing, String.Empty, True)
                project.ResourceManager.AddResourceInfo(newShortStackModuleResource)
                newShortStackModuleResource.ModuleIdentifier.Value = moduleIdentifier
                newShortStackModuleResource.Number.Value = moduleNumber
                newShortStackModuleResource.Save()
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, newShortStackModuleResource)
            ElseIf shortStackModulesWithIdentifier.Count = 1 Then
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, shortStackModulesWithIdentifier.Item(0))
            Else
                ' Let's consider that we link to the first one
                Dim shortStackModule As ShortStack.ShortStackLightAndSunblindModuleResource = shortStackModulesWithIdentifier.Item(0)
                For Each possibleShortStackModule As ShortStack.ShortStackLightAndSunblindModuleResource In shortStackModulesWithIdentifier
                    If possibleShortStackModule.Number.Value = moduleNumber Then
                        shortStackModule = possibleShortStackModule
                        Exit For
                    End If
                Next
                toHvacResource = FindResourceFromModule(resourceProgrammerName, toResourceType, shortStackModule)
            End If
            Return toHvacResource
        End Function
        ''' <summary>
        ''' Scans the module's relations to children of resourceType and returns the first child
        ''' whose ProgrammerName equals programmerName. The comparison uses the invariant culture
        ''' and ignores case, so "Out1" matches "OUT1". Returns Nothing when no child matches or the
        ''' module has no such relations.
        ''' </summary>
        Private Function FindResourceFromModule(programmerName As String, resourceType As System.Type, [module] As BacnetIPLightAndSunblindModuleResource) As IPResource
            ' Try to find the resource with the same programmer name in the old module
            For Each relationship As ResourceRelationship In [module].GetRelationsAsSource(resourceType)
                ' Each child is read as an AdvancedConfigurableResource so its ProgrammerName
                ' property can be fetched by key. A child whose lookup yields Nothing is skipped.
                Dim programmerNameProperty As ObjectProperty = DirectCast(relationship.ToResource, AdvancedConfigurableResource).Properties("ProgrammerName")
                If (programmerNameProperty IsNot Nothing) AndAlso (String.Equals(CStr(programmerNameProperty.Value), programmerName, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return relationship.ToResource
                End If
            Next
            ' Not found
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search for a Bacnet module. VB chooses this overload from the static type of the
        ''' module argument, which is why each Get helper passes its own concrete module type.
        ''' </summary>
        Private Function FindResourceFromModule(programmerName As String, resourceType As System.Type, [module] As BacnetLightAndSunblindModuleResource) As BacnetResource
            ' Try to find the resource with the same programmer name in the old module
            For Each relationship As ResourceRelationship In [module].GetRelationsAsSource(resourceType)
                Dim programmerNameProperty As ObjectProperty = DirectCast(relationship.ToResource, AdvancedConfigurableResource).Properties("ProgrammerName")
                If (programmerNameProperty IsNot Nothing) AndAlso (String.Equals(CStr(programmerNameProperty.Value), programmerName, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return relationship.ToResource
                End If
            Next
            ' Not found
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search for a ShortStack module, returning the matching child as a
        ''' ShortStackResource, or Nothing if no child's programmer name matches.
        ''' </summary>
        Private Function FindResourceFromModule(programmerName As String, resourceType As System.Type, [module] As ShortStack.ShortStackLightAndSunblindModuleResource) As ShortStack.ShortStackResource
            ' Try to find the resource with the same programmer name in the old module
            For Each relationship As ResourceRelationship In [module].GetRelationsAsSource(resourceType)
                Dim programmerNameProperty As ObjectProperty = DirectCast(relationship.ToResource, AdvancedConfigurableResource).Properties("ProgrammerName")
                If (programmerNameProperty IsNot Nothing) AndAlso (String.Equals(CStr(programmerNameProperty.Value), programmerName, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return relationship.ToResource
                End If
            Next
            ' Not found
            Return Nothing
        End Function
#End Region
    End Class
End Namespace
