' Represents one light and sunblind module in a device configuration, keeping a set of owned
' module input, light output and sunblind output resources in step with the module description
' returned by LightAndSunblindModuleManager. Setting ModuleIdentifier looks up that description
' and reconciles the owned child resources by TypeId, while setting Number copies the module
' address into every owned child as ModuleNumber. Validation rejects a zero or duplicated address
' and output totals above the platform maximum, counted across all modules. Writing to the device
' first validates, then, if the device is online, sends one binary image per child resource type
' built from every platform index.
Imports System.ComponentModel

Imports Braretix.Common
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Children are attached through SingleOwnership relations in the Assign methods, and the
    ''' property-changed handler and AssignResourcesMacAddress later find them again through
    ''' GetRelationsAsSource.
    ''' </summary>
    <Serializable()>
    <Description("Light Sunblind Module")>
    <DefaultResourceMode(ResourceMode.InactiveAllowed Or ResourceMode.AlwaysActive Or ResourceMode.SharingAllowed Or ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("LightAndSunblindModule")>
    <ResourceConfiguratorEligibility(True)>
    Public Class ShortStackLightAndSunblindModuleResource
        Inherits ShortStackResource

#Region "Properties"

        ''' <summary>
        ''' Signed 8-bit key into LightAndSunblindModuleManager; it starts at -1, and changing it
        ''' while a ResourceManager is attached rebuilds the owned child resources.
        ''' </summary>
        Public ReadOnly Property ModuleIdentifier As ScalarProperty
            Get
                Return DirectCast(Me.Properties.Item("ModuleIdentifier"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Unsigned 8-bit module address that starts at 0, which ValidateMacAddressUsage rejects,
        ''' so every module needs a nonzero, unique Number before validation passes.
        ''' </summary>
        Public ReadOnly Property Number As ScalarProperty
            Get
                Return DirectCast(Me.Properties.Item("Number"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Starts as IsNew and is cleared by the first ConfigureProperties call, so it is true only
        ''' until the module has been configured once; it is excluded from serialization.
        ''' </summary>
        Public ReadOnly Property IsNewLightAndSunblindModule As BooleanProperty
            Get
                Return DirectCast(Me.Properties.Item("IsNewLightAndSunblindModule"), BooleanProperty)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Creates a new instance of this component.
        ''' </summary>
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Creates a new instance of this component.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            ' Deserialization constructor used by the runtime serializer; it passes the stored
            ' data to the base without extra handling.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The property getters above look up entries by name in Properties, so these three entries
        ''' must be added before any getter is used, including the default assignments below.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Me.Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))
            Me.Properties.Add(New ScalarProperty(Me, "Number", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BooleanProperty(Me, "IsNewLightAndSunblindModule"))

            ' -1 matches the identifier that AssignLightAndSunblindResources falls back to when a
            ' module model is not compatible with the platform.
            Me.ModuleIdentifier.Value = -1
            Me.Number.Value = 0
            Me.IsNewLightAndSunblindModule.Value = Me.IsNew

            ' None of these values goes into the binary stream; the data sent to the device comes
            ' from the child resources in the ConfigureDevice methods.
            For Each resourceProperty As ResourceProperty In Me.Properties
                resourceProperty.IncludeInBinaryStream = False
            Next

            'Ignore not binary properties.
            Me.IsNewLightAndSunblindModule.CanBeSerialized = False

            Me.Save()
        End Sub

        ''' <summary>
        ''' A ModuleIdentifier change is handled only when a ResourceManager is present, because
        ''' reconciliation creates children and adds relations through it. A Number change only
        ''' updates existing children. Both run before the base handler.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            If e.Property Is Me.ModuleIdentifier AndAlso Me.ResourceManager IsNot Nothing Then
                Me.AssignLightAndSunblindResources()
            ElseIf e.Property Is Me.Number Then
                Me.AssignResourcesMacAddress()
            End If

            MyBase.OnResourcePropertyChanged(e)
        End Sub

        Private Sub AssignLightAndSunblindResources()
            ' An identifier the manager does not know returns Nothing, and then the existing
            ' children and properties stay as they are.
            Dim moduleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(Me.ModuleIdentifier.Value))

            If moduleInfo IsNot Nothing Then
                ' An incompatible model is replaced by the description for identifier -1, so the
                ' children are rebuilt from that fallback instead of the selected model.
                If moduleInfo.IsPlatformCompatible(Me.DevicePlatform) = False Then
                    moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(-1)
                End If

                'Reconfigure resource properties based on information form the xml.
                Me.ConfigureProperties(moduleInfo)

                'Create light and sunblind resources.
                AssignModuleInputResources(moduleInfo)
                ' Each child type is reconciled on its own from its own list in moduleInfo; the
                ' order of these three calls does not affect the result.
                AssignLightResources(moduleInfo)
                AssignSunblindResources(moduleInfo)
            End If
        End Sub

        ''' <summary>
        ''' Reconciles owned module inputs with moduleInfo.ModuleInputs by TypeId. Example: existing
        ''' TypeIds {1, 2, 5} and configured {1, 2, 3} give 1 and 2 updated in place, 5 deleted and
        ''' a new resource created for 3. Because a match is removed from the candidate list, one
        ''' existing resource can satisfy only one configured entry, so a second configured entry
        ''' with the same TypeId gets a newly created resource.
        ''' </summary>
        Private Sub AssignModuleInputResources(moduleInfo As LightAndSunblindModuleInfo)
            Dim existingResources As New PowerList(Of ShortStackLightAndSunblindModuleInputResource)

            ' Add existing module input resources.
            For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackLightAndSunblindModuleInputResource))
                existingResources.Add(DirectCast(relation.ToResource, ShortStackLightAndSunblindModuleInputResource))
            Next

            Dim missingResources As New PowerList(Of ModuleInputInfo)

            ' Make sure existing resources match the target configuration, create missing resources.
            For Each configuredInput As ModuleInputInfo In moduleInfo.ModuleInputs
                ' PowerList.Find takes a property filter expression, so matching is by the child's
                ' TypeId value only.
                Dim moduleInputResource As ShortStackLightAndSunblindModuleInputResource = existingResources.Find(String.Format("TypeId.Value={0}", configuredInput.TypeId))

                If moduleInputResource IsNot Nothing Then
                    'Assign new values set by xml configuration.
                    moduleInputResource.ModuleNumber.Value = Me.Number.Value
                    moduleInputResource.ModuleIdentifier.Value = moduleInfo.Identifier
                    ' Removing the match leaves only unmatched resources in the list, and the loop
                    ' below deletes exactly those.
                    existingResources.Remove(moduleInputResource)
                Else
                    missingResources.Add(configuredInput)
                End If
            Next

            ' Remove spare module input resources.
            For Each spareResource In existingResources
                ' Spare resources are deleted before any new resource is created.
                spareResource.Delete()
            Next

            ' Create missing module input resources.
            For Each moduleInputInfoConfigured In missingResources
                'Create module input resource when existing one doesn't match the target typeId.
                Dim moduleInputResource As ShortStackLightAndSunblindModuleInputResource = DirectCast(MyBase.ResourceManager.CreateNextResource(GetType(ShortStackLightAndSunblindModuleInputResource), Nothing), ShortStackLightAndSunblindModuleInputResource)

                ' The TypeId is set from the configuration so that the next reconciliation can
                ' match this resource again instead of recreating it.
                moduleInputResource.TypeId.Value = moduleInputInfoConfigured.TypeId
                moduleInputResource.ModuleNumber.Value = Me.Number.Value
                moduleInputResource.ModuleIdentifier.Value = moduleInfo.Identifier
                moduleInputResource.ProgrammerName.Value = moduleInputInfoConfigured.Name

                'Initialize customizable properites
                moduleInputResource.ConfigureProperties(moduleInputInfoConfigured)

                ' The relation is added after Save, and it is what makes GetRelationsAsSource
                ' return this resource in later reconciliations and address updates.
                moduleInputResource.Save()
                MyBase.ResourceManager.AddRelation(Me, moduleInputResource, ResourceRelationshipType.SingleOwnership)
            Next

        End Sub

        ''' <summary>
        ''' Same TypeId reconciliation as AssignModuleInputResources, applied to light outputs from
        ''' moduleInfo.LightOutputs: matched resources get the current address and identifier,
        ''' unmatched existing ones are deleted and missing ones are created and owned.
        ''' </summary>
        Private Sub AssignLightResources(moduleInfo As LightAndSunblindModuleInfo)
            Dim existingResources As New PowerList(Of ShortStackLightOutputResource)

            ' Add existing light resources.
            For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackLightOutputResource))
                existingResources.Add(DirectCast(relation.ToResource, ShortStackLightOutputResource))
            Next

            Dim missingResources As New PowerList(Of LightOutputInfo)

            ' Make sure existing resources match the target configuration, create missing resources.
            For Each configuredLight As LightOutputInfo In moduleInfo.LightOutputs

                'get the proper light resource from resource's parent information.
                Dim lightResource As ShortStackLightOutputResource = existingResources.Find(String.Format("TypeId.Value={0}", configuredLight.TypeId))

                If lightResource IsNot Nothing Then
                    ' Assign new values set by xml configuration.
                    lightResource.ModuleNumber.Value = Me.Number.Value
                    lightResource.ModuleIdentifier.Value = moduleInfo.Identifier
                    existingResources.Remove(lightResource)
                Else
                    missingResources.Add(configuredLight)
                End If
            Next

            ' Remove spare light resources.
            For Each spareResource In existingResources
                spareResource.Delete()
            Next

            ' Create missing light resources.
            For Each ligthInfoConfigured In missingResources
                'Create light resource when existing one doesn't match the target typeId.
                Dim lightResource As ShortStackLightOutputResource = DirectCast(MyBase.ResourceManager.CreateNextResource(GetType(ShortStackLightOutputResource), Nothing), ShortStackLightOutputResource)

                ' A new light output gets its TypeId, address, identifier and programmer name from
                ' the configuration before its customizable properties are set.
                lightResource.TypeId.Value = ligthInfoConfigured.TypeId
                lightResource.ModuleNumber.Value = Me.Number.Value
                lightResource.ModuleIdentifier.Value = moduleInfo.Identifier
                lightResource.ProgrammerName.Value = ligthInfoConfigured.Name

                'Initialize customizable properites
                lightResource.ConfigureProperties(ligthInfoConfigured)

                lightResource.Save()
                MyBase.ResourceManager.AddRelation(Me, lightResource, ResourceRelationshipType.SingleOwnership)
            Next
        End Sub

        ''' <summary>
        ''' Same TypeId reconciliation as AssignModuleInputResources, applied to sunblind outputs
        ''' from moduleInfo.SunblindOutputs.
        ''' </summary>
        Private Sub AssignSunblindResources(moduleInfo As LightAndSunblindModuleInfo)
            Dim existingResources As New PowerList(Of ShortStackSunblindOutputResource)

            ' Add existing sunblind resources.
            For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackSunblindOutputResource))
                existingResources.Add(DirectCast(relation.ToResource, ShortStackSunblindOutputResource))
            Next

            Dim missingResources As New PowerList(Of SunblindOutputInfo)

            ' Make sure existing resources match the target configuration, create missing resources.
            For Each configuredSunblind As SunblindOutputInfo In moduleInfo.SunblindOutputs

                Dim sunblindResource As ShortStackSunblindOutputResource = existingResources.Find(String.Format("TypeId.Value={0}", configuredSunblind.TypeId))

                If sunblindResource IsNot Nothing Then
                    'Assign new values set by xml configuration.
                    sunblindResource.ModuleNumber.Value = Me.Number.Value
                    sunblindResource.ModuleIdentifier.Value = moduleInfo.Identifier
                    existingResources.Remove(sunblindResource)
                Else
                    missingResources.Add(configuredSunblind)
                End If
            Next

            ' Remove spare sunblind resources.
            For Each spareResource In existingResources
                spareResource.Delete()
            Next

            ' Create missing sunblind resources.
            For Each sunblindInfoConfigured In missingResources
                'Create sunblind resource when existing one doesn't match the target typeId.
                Dim sunblindResource As ShortStackSunblindOutputResource = DirectCast(MyBase.ResourceManager.CreateNextResource(GetType(ShortStackSunblindOutputResource), Nothing), ShortStackSunblindOutputResource)

                ' A new sunblind output gets its TypeId, address, identifier and programmer name
                ' from the configuration before its customizable properties are set.
                sunblindResource.TypeId.Value = sunblindInfoConfigured.TypeId
                sunblindResource.ModuleNumber.Value = Me.Number.Value
                sunblindResource.ModuleIdentifier.Value = moduleInfo.Identifier
                sunblindResource.ProgrammerName.Value = sunblindInfoConfigured.Name

                'Initialize customizable properites
                sunblindResource.ConfigureProperties(sunblindInfoConfigured)

                sunblindResource.Save()
                MyBase.ResourceManager.AddRelation(Me, sunblindResource, ResourceRelationshipType.SingleOwnership)
            Next
        End Sub

        ''' <summary>
        ''' Copies Number into ModuleNumber of every owned input, light and sunblind resource;
        ''' TypeId and ModuleIdentifier stay unchanged, and no child is created or deleted.
        ''' </summary>
        Private Sub AssignResourcesMacAddress()
            For Each moduleInputRelation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackLightAndSunblindModuleInputResource))
                Dim moduleInputResource As ShortStackLightAndSunblindModuleInputResource = DirectCast(moduleInputRelation.ToResource, ShortStackLightAndSunblindModuleInputResource)
                moduleInputResource.ModuleNumber.Value = Me.Number.Value
            Next

            For Each lightRelation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackLightOutputResource))
                Dim lightResource As ShortStackLightOutputResource = DirectCast(lightRelation.ToResource, ShortStackLightOutputResource)
                lightResource.ModuleNumber.Value = Me.Number.Value
            Next

            For Each sunblindRelation As ResourceRelationship In Me.GetRelationsAsSource(GetType(ShortStackSunblindOutputResource))
                Dim sunblindResource As ShortStackSunblindOutputResource = DirectCast(sunblindRelation.ToResource, ShortStackSunblindOutputResource)
                sunblindResource.ModuleNumber.Value = Me.Number.Value
            Next
        End Sub

        ''' <summary>
        ''' IsConfigurationSupported always returns True, so the result is whatever the base check
        ''' returns.
        ''' </summary>
        Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
            If MyBase.CanCopyTo(resource) = False Then Return False

            Return Me.IsConfigurationSupported(resource)
        End Function

        ''' <summary>
        ''' The base checks run first, then the address check, then the output limits; the first
        ''' failure throws and stops the remaining checks.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platform)
            MyBase.ValidateConfiguration(platform)

            Me.ValidateMacAddressUsage()
            Me.ValidateOutputResourceUsageLimitation()
        End Sub

        ''' <summary>
        ''' Compares this module's Number with every other module returned by the ResourceManager.
        ''' Example: two modules both numbered 3 raise a Critical error. The zero check comes after
        ''' the loop, so two modules both left at 0 report the duplicate address rather than the
        ''' invalid one.
        ''' </summary>
        Public Sub ValidateMacAddressUsage()
            Dim moduleList As List(Of ShortStackLightAndSunblindModuleResource) = Me.ResourceManager.GetResources(Of ShortStackLightAndSunblindModuleResource)(True)

            For Each moduleResource As ShortStackLightAndSunblindModuleResource In moduleList
                If moduleResource IsNot Me AndAlso moduleResource.Number.Value = Me.Number.Value Then Throw New InvalidConfigurationException("More than one light and sunblind module shares the same address.", Nothing, Compilation.ErrorSeverity.Critical)
            Next

            If Me.Number.Value = 0 Then Throw New InvalidConfigurationException("Invalid module address.")
        End Sub

        ''' <summary>
        ''' Totals the outputs that every module's description declares, not the child resources
        ''' that actually exist. Example: a platform maximum of 8 light outputs with modules
        ''' declaring 6 and 4 gives 10 &gt; 8; a module declaring light outputs fails, while a
        ''' module with no light outputs does not fail on lights.
        ''' </summary>
        Public Sub ValidateOutputResourceUsageLimitation()
            Dim lightSum As Integer = 0
            Dim sunblindSum As Integer = 0
            Dim tempCurrentModuleInfo As LightAndSunblindModuleInfo = Nothing

            For Each tempModule As ShortStackLightAndSunblindModuleResource In Me.ResourceManager.GetResources(Of ShortStackLightAndSunblindModuleResource)(True)
                Dim tempModuleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(tempModule.ModuleIdentifier.Value))
                ' Outputs are counted as AssignLightAndSunblindResources builds them: nothing for an
                ' unknown identifier, and those of the fallback -1 for an incompatible model.
                If tempModuleInfo Is Nothing Then Continue For
                If tempModuleInfo.IsPlatformCompatible(Me.DevicePlatform) = False Then tempModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(-1)

                lightSum += tempModuleInfo.LightOutputs.Count
                sunblindSum += tempModuleInfo.SunblindOutputs.Count

                If tempModule Is Me Then tempCurrentModuleInfo = tempModuleInfo
            Next
            ' When this module's own identifier is unknown, there is no description to check, so
            ' the limits are not enforced for this module.
            If tempCurrentModuleInfo Is Nothing Then Return

            ' In the message, {1} is the summed count and {0} is the platform maximum.
            If Me.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackLightOutputResource)) < lightSum AndAlso tempCurrentModuleInfo.LightOutputs.Count > 0 Then Throw New InvalidConfigurationException(String.Format("Light outputs needed ({1}) are over limits and the maximum number is {0}.", Me.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackLightOutputResource)), lightSum), Nothing, Compilation.ErrorSeverity.Critical)

            ' Checks the sunblind total the same way as the light total, and throws only when this
            ' module declares at least one sunblind output.
            If Me.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackSunblindOutputResource)) < sunblindSum AndAlso tempCurrentModuleInfo.SunblindOutputs.Count > 0 Then Throw New InvalidConfigurationException(String.Format("Sunblind outputs needed ({1}) are over limits and the maximum number is {0}.", Me.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackSunblindOutputResource)), sunblindSum), Nothing, Compilation.ErrorSeverity.Critical)
        End Sub

        ''' <summary>
        ''' Returns True for any resource, so CanCopyTo never adds a restriction of its own.
        ''' </summary>
        Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Applies the description's module properties through the manager, passing the current
        ''' new-module flag. The measurement system is then applied and the flag is cleared, so only
        ''' the first call after creation passes True.
        ''' </summary>
        Public Sub ConfigureProperties(moduleInfo As LightAndSunblindModuleInfo)
            LightAndSunblindModuleManager.ConfigureResourceProperties(Me, moduleInfo.LightAndSunblindModuleProperties, Me.IsNewLightAndSunblindModule.Value)

            Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
            Me.IsNewLightAndSunblindModule.Value = False
        End Sub

#Region "Configuration"

        '''<Summary>
        '''  Configures the device with the current configuration.
        ''' </Summary>
        '''<param name="platform"> the platform configured in the resource.</param> 
        Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
            ' Validation comes before the online check, so an invalid configuration throws even
            ' when nothing would be written.
            Me.ValidateConfiguration(platform)

            ' With the device offline the method returns early, and OnSuccessfulConfigurationWrite
            ' is not called.
            If platform.DeviceIsOnline = False Then Exit Sub
            ' Write light and sunblind modules input configuration to device.

            Me.ConfigureDeviceModuleInputs(platform)

            ' Write light output configuration to device.

            Me.ConfigureDeviceLightOutputs(platform)

            ' Write sunblind output configuration to device.
            Me.ConfigureDeviceSunblindOutputs(platform)

            ' Configuration relation with this resource.
            Me.ConfigureDeviceForRelations(Me.DevicePlatform)

            ' Reached only when every write and the relation configuration have finished without
            ' throwing.
            Me.OnSuccessfulConfigurationWrite(platform)
        End Sub

        ''' <summary>
        ''' Builds one image covering every module-input index from 0 to the platform maximum minus
        ''' 1, taken from the whole ResourceManager rather than only this module's children. An
        ''' empty index is filled with a blank resource. Example: a maximum of 4 with inputs at
        ''' indexes 0 and 2 gives the data of 0, blank, 2, blank, written in a single WriteFtpFile
        ''' call.
        ''' </summary>
        Private Sub ConfigureDeviceModuleInputs(platform As Platforms.Platform)
            Dim emptyModuleInput As New ShortStackLightAndSunblindModuleInputResource(-1)

            ' The blank resource is given the project's ResourceManager before it is asked for
            ' configuration data.
            emptyModuleInput.SetResourceManager(Me.ResourceManager, False)

            Dim mergedBytes As New List(Of Byte)

            For resourceIndex As Integer = 0 To Me.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackLightAndSunblindModuleInputResource)) - 1
                Dim tempResource As ShortStackLightAndSunblindModuleInputResource = DirectCast(Me.ResourceManager.GetResourceInfo(GetType(ShortStackLightAndSunblindModuleInputResource), resourceIndex, True), ShortStackLightAndSunblindModuleInputResource)
                If tempResource Is Nothing Then tempResource = emptyModuleInput
                mergedBytes.AddRange(DirectCast(tempResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            Next

            ' The platform must be a ShortStackPlatform, or DirectCast throws; the file ID and
            ' offset come from the device template's "LightSunblindInput" memory map entry.
            Dim memoryMapEntry As MemoryMapEntry = DirectCast(DirectCast(platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("LightSunblindInput")
            Dim fileOffset As Integer = memoryMapEntry.FileOffset
            'Write the new configuration.
            CType(platform.Device, Braretix.Network.Data.INetworkObject).GetService(Of ILonService).WriteFtpFile(memoryMapEntry.FileId, fileOffset, mergedBytes.ToArray)
        End Sub

        ''' <summary>
        ''' Same full-range image as ConfigureDeviceModuleInputs, built from light output resources
        ''' and written at the "LightOutput" memory map entry.
        ''' </summary>
        Private Sub ConfigureDeviceLightOutputs(platform As Platforms.Platform)
            Dim emptyModuleInput As New ShortStackLightOutputResource(-1)
            emptyModuleInput.SetResourceManager(Me.ResourceManager, False)

            Dim mergedBytes As New List(Of Byte)

            For resourceIndex As Integer = 0 To Me.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackLightOutputResource)) - 1
                Dim tempResource As ShortStackLightOutputResource = DirectCast(Me.ResourceManager.GetResourceInfo(GetType(ShortStackLightOutputResource), resourceIndex, True), ShortStackLightOutputResource)
                If tempResource Is Nothing Then tempResource = emptyModuleInput
                mergedBytes.AddRange(DirectCast(tempResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            Next

            Dim memoryMapEntry As MemoryMapEntry = DirectCast(DirectCast(platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("LightOutput")
            Dim fileOffset As Integer = memoryMapEntry.FileOffset
            ' Write the new configuration.
            CType(platform.Device, Braretix.Network.Data.INetworkObject).GetService(Of ILonService).WriteFtpFile(memoryMapEntry.FileId, fileOffset, mergedBytes.ToArray)
        End Sub

        ''' <summary>
        ''' Same full-range image as ConfigureDeviceModuleInputs, built from sunblind output
        ''' resources and written at the "SunblindOutput" memory map entry.
        ''' </summary>
        Private Sub ConfigureDeviceSunblindOutputs(platform As Platforms.Platform)
            Dim emptyModuleInput As New ShortStackSunblindOutputResource(-1)
            emptyModuleInput.SetResourceManager(Me.ResourceManager, False)

            Dim mergedBytes As New List(Of Byte)

            For resourceIndex As Integer = 0 To Me.DevicePlatform.GetMaximumNumberOfResource(GetType(ShortStackSunblindOutputResource)) - 1
                Dim tempResource As ShortStackSunblindOutputResource = DirectCast(Me.ResourceManager.GetResourceInfo(GetType(ShortStackSunblindOutputResource), resourceIndex, True), ShortStackSunblindOutputResource)
                If tempResource Is Nothing Then tempResource = emptyModuleInput
                mergedBytes.AddRange(DirectCast(tempResource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
            Next

            Dim memoryMapEntry As MemoryMapEntry = DirectCast(DirectCast(platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("SunblindOutput")
            Dim fileOffset As Integer = memoryMapEntry.FileOffset
            ' Write the new configuration.
            CType(platform.Device, Braretix.Network.Data.INetworkObject).GetService(Of ILonService).WriteFtpFile(memoryMapEntry.FileId, fileOffset, mergedBytes.ToArray)
        End Sub

#End Region

    End Class
End Namespace
