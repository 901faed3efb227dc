' Models a light-and-sunblind module as a resource that owns child resources: module inputs, light
' outputs and sunblind outputs, built from the module definition that
' LightAndSunblindModuleManager returns for ModuleIdentifier. Setting ModuleIdentifier reconciles
' the owned children against that definition, and setting Number copies the module address into
' every owned child. Before anything is written, validation checks that the address is unique and
' nonzero and that the output totals across all modules fit the platform limits. Device
' configuration then writes three fixed-length tables into memory-mapped device files, one per
' child type, and deletion queues device-side delete tasks for the table slots this module frees.
Imports System.Runtime.Serialization

Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet
	''' <summary>
	''' The class keeps no binary data of its own, since every property is excluded from the binary
	''' stream. Its device footprint comes entirely from the child resources it owns.
	''' </summary>
	<Serializable(),
	ComponentModel.Description("Light Sunblind Module"),
	DefaultResourceMode(ResourceMode.Dynamic Or ResourceMode.InactiveAllowed Or ResourceMode.SharingAllowed Or ResourceMode.MultipleResources Or ResourceMode.MultipleIndexes Or ResourceMode.AlwaysActive),
	ResourceConfigurationInfo("LightAndSunblindModule"),
	ResourceConfiguratorEligibility(True)>
	Public Class BacnetLightAndSunblindModuleResource
		Inherits BacnetResource

#Region "Property Declarations"

		''' <summary>
		''' Selects the module definition. It defaults to -1, which is the same identifier used as
		''' the fallback definition when a module is incompatible with the platform.
		''' </summary>
		Public ReadOnly Property ModuleIdentifier() As ScalarProperty
			Get
				Return CType(Properties("ModuleIdentifier"), ScalarProperty)
			End Get
		End Property

		''' <summary>
		''' The module address. It is copied into ModuleNumber on each owned child, and validation
		''' rejects 0 and any value shared with another module.
		''' </summary>
		Public ReadOnly Property Number As ScalarProperty
			Get
				Return CType(Properties("Number"), ScalarProperty)
			End Get
		End Property

		''' <summary>
		''' Set from IsNew at initialization and cleared by the first ConfigureProperties call, so
		''' only the first configuration treats the module as new.
		''' </summary>
		Public ReadOnly Property IsNewLightAndSunblindModule As BooleanProperty
			Get
				Return CType(Properties("IsNewLightAndSunblindModule"), BooleanProperty)
			End Get
		End Property

#End Region

		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeProperties()
			' The three properties must be added before they are read back through the Properties
			' lookup below.
			Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))
			Properties.Add(New ScalarProperty(Me, "Number", ScalarPropertyType.UnsignedInteger8Bits))
			Properties.Add(New BooleanProperty(Me, "IsNewLightAndSunblindModule"))
			ModuleIdentifier.Value = -1
			Number.Value = 0
			IsNewLightAndSunblindModule.Value = IsNew

			For Each t In Properties
				' This excludes every property added above from the binary stream.
				CType(t, ResourceProperty).IncludeInBinaryStream = False
			Next

			' The flag is not serialized, so it is not stored with the resource.
			IsNewLightAndSunblindModule.CanBeSerialized = False
			MyBase.Save()
		End Sub

#Region "Property Changed"

		Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
			' Rebuilding children needs ResourceManager to create resources and add relations.
			' Without it, a change to ModuleIdentifier only reaches the base handler.
			If e.Property Is ModuleIdentifier AndAlso ResourceManager IsNot Nothing Then
				AssignLightAndSunblindResources()
			ElseIf e.Property Is Number Then
				' A change of address only renumbers existing children. It creates and deletes
				' nothing.
				AssignResourcesMacAddress()
			End If

			MyBase.OnResourcePropertyChanged(e)
		End Sub

		Private Sub AssignLightAndSunblindResources()
			' An unknown identifier returns Nothing and leaves every existing child untouched.
			Dim moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(ModuleIdentifier.Value))

			If moduleInfo Is Nothing Then
				Return
			Else
				If Not moduleInfo.IsPlatformCompatible(DevicePlatform) Then
					' An incompatible model is replaced by the -1 definition.
					' ValidateOutputResourceUsageLimitation counts outputs with the same
					' substitution.
					moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(-1)
				End If

				' The module's own properties are configured first, then the three child sets are
				' reconciled, each independently of the others.
				ConfigureProperties(moduleInfo)
				AssignModuleInputResources(moduleInfo)
				AssignLightResources(moduleInfo)
				AssignSunblindResources(moduleInfo)
			End If
		End Sub

		''' <summary>
		''' Reconciles owned inputs by TypeId. For example, with existing children of types 1, 2 and
		''' 3 and a definition listing 2, 3 and 4, types 2 and 3 are kept and updated, type 1 is
		''' deleted and type 4 is created.
		''' </summary>
		Private Sub AssignModuleInputResources(ByVal moduleInfo As LightAndSunblindModuleInfo)
			'get the existing module input resources
			Dim existingModuleInputResources = New PowerList(Of BacnetLightAndSunblindModuleInputResource)

			For Each relation In GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputResource))
				existingModuleInputResources.Add(CType(relation.ToResource, BacnetLightAndSunblindModuleInputResource))
			Next

			'list the module inputs of the module information which do not have an existing resource
			Dim moduleInputsToCreate = New PowerList(Of ModuleInputInfo)

			For Each moduleInput In moduleInfo.ModuleInputs
				' Matching is done with a filter expression on TypeId.Value, so the match key is
				' the type id and not the name or the index.
				Dim resource = existingModuleInputResources.Find("TypeId.Value=" & moduleInput.TypeId)

				If resource IsNot Nothing Then
					'module input exists, just update module number value
					resource.ModuleNumber.Value = Number.Value
					resource.ModuleIdentifier.Value = moduleInfo.Identifier

					' Removing a match means each existing child is reused at most once. Whatever
					' remains in the list is then treated as obsolete.
					existingModuleInputResources.Remove(resource)
				Else
					moduleInputsToCreate.Add(moduleInput)
				End If
			Next

			'delete any module inputs not needed anymore
			For Each resource In existingModuleInputResources
				resource.Delete()
			Next

			'create new module input resources
			For Each moduleInput In moduleInputsToCreate
				' Each new child takes the next free index from the manager. It is given the
				' module address and identifier before its own properties are configured from the
				' definition.
				Dim resource = CType(ResourceManager.CreateNextResource(GetType(BacnetLightAndSunblindModuleInputResource), Nothing), BacnetLightAndSunblindModuleInputResource)

				resource.TypeId.Value = moduleInput.TypeId
				resource.ModuleNumber.Value = Number.Value
				resource.ModuleIdentifier.Value = moduleInfo.Identifier
				resource.ProgrammerName.Value = moduleInput.Name

				resource.ConfigureProperties(moduleInput)
				resource.Save()
				' Single ownership makes the child visible to GetRelationsAsSource, which is how
				' later reconciliations and address changes find it again.
				ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)
			Next
		End Sub

		''' <summary>
		''' Follows the same TypeId reconciliation as the module inputs, applied to light outputs.
		''' </summary>
		Private Sub AssignLightResources(ByVal moduleInfo As LightAndSunblindModuleInfo)
			'get the existing  resources
			Dim existingLightResources = New PowerList(Of BacnetLightOutputResource)

			For Each relation In GetRelationsAsSource(GetType(BacnetLightOutputResource))
				existingLightResources.Add(CType(relation.ToResource, BacnetLightOutputResource))
			Next

			'list the light outputs of the module information which do not have an existing resource
			Dim lightOutputsToCreate = New PowerList(Of LightOutputInfo)

			For Each moduleOutput In moduleInfo.LightOutputs
				Dim resource = existingLightResources.Find("TypeId.Value=" & moduleOutput.TypeId)

				If resource IsNot Nothing Then
					'output exists, just update
					resource.ModuleNumber.Value = Number.Value
					resource.ModuleIdentifier.Value = moduleInfo.Identifier

					existingLightResources.Remove(resource)
				Else
					lightOutputsToCreate.Add(moduleOutput)
				End If
			Next

			'delete any light outputs not needed anymore
			For Each resource In existingLightResources
				resource.Delete()
			Next

			'create new resources
			For Each moduleOutput In lightOutputsToCreate
				Dim resource = CType(ResourceManager.CreateNextResource(GetType(BacnetLightOutputResource), Nothing), BacnetLightOutputResource)

				resource.TypeId.Value = moduleOutput.TypeId
				resource.ModuleNumber.Value = Number.Value
				resource.ModuleIdentifier.Value = moduleInfo.Identifier
				resource.ProgrammerName.Value = moduleOutput.Name
				resource.ConfigureProperties(moduleOutput)
				resource.Save()
				ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)
			Next
		End Sub

		''' <summary>
		''' Follows the same TypeId reconciliation as the module inputs, applied to sunblind
		''' outputs.
		''' </summary>
		Private Sub AssignSunblindResources(ByVal moduleInfo As LightAndSunblindModuleInfo)
			'get the existing  resources
			Dim existingSunblindResources = New PowerList(Of BacnetSunblindOutputResource)

			For Each relation In GetRelationsAsSource(GetType(BacnetSunblindOutputResource))
				existingSunblindResources.Add(CType(relation.ToResource, BacnetSunblindOutputResource))
			Next

			'list the sunblind outputs of the module information which do not have an existing resource
			Dim sunblindOutputsToCreate = New PowerList(Of SunblindOutputInfo)

			For Each moduleOutput In moduleInfo.SunblindOutputs
				Dim resource = existingSunblindResources.Find("TypeId.Value=" & moduleOutput.TypeId)

				If resource IsNot Nothing Then
					'output exists, just update
					resource.ModuleNumber.Value = Number.Value
					resource.ModuleIdentifier.Value = moduleInfo.Identifier

					existingSunblindResources.Remove(resource)
				Else
					sunblindOutputsToCreate.Add(moduleOutput)
				End If
			Next

			'delete any sunblind outputs not needed anymore
			For Each resource In existingSunblindResources
				resource.Delete()
			Next

			'create new resources
			For Each moduleOutput In sunblindOutputsToCreate
				Dim resource = CType(ResourceManager.CreateNextResource(GetType(BacnetSunblindOutputResource), Nothing), BacnetSunblindOutputResource)

				resource.TypeId.Value = moduleOutput.TypeId
				resource.ModuleNumber.Value = Number.Value
				resource.ModuleIdentifier.Value = moduleInfo.Identifier
				resource.ProgrammerName.Value = moduleOutput.Name
				resource.ConfigureProperties(moduleOutput)
				resource.Save()
				ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)
			Next
		End Sub

		''' <summary>
		''' Only ModuleNumber changes here. TypeId, ModuleIdentifier and each child's configured
		''' properties are left as they are.
		''' </summary>
		Private Sub AssignResourcesMacAddress()
			'change address of all module input
			For Each relation In GetRelationsAsSource(GetType(BacnetLightAndSunblindModuleInputResource))
				CType(relation.ToResource, BacnetLightAndSunblindModuleInputResource).ModuleNumber.Value = Number.Value
			Next

			'change address of all light outputs
			For Each relation In GetRelationsAsSource(GetType(BacnetLightOutputResource))
				CType(relation.ToResource, BacnetLightOutputResource).ModuleNumber.Value = Number.Value
			Next

			'change addresses of sunblind output
			For Each relation In GetRelationsAsSource(GetType(BacnetSunblindOutputResource))
				CType(relation.ToResource, BacnetSunblindOutputResource).ModuleNumber.Value = Number.Value
			Next
		End Sub

#End Region

#Region "Copy"

		Public Overrides Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
			If Not MyBase.CanCopyTo(resource) Then
				Return False
			End If

			' IsConfigurationSupported returns True, so copying is allowed whenever the base check
			' allows it.
			Return IsConfigurationSupported(resource)
		End Function

#End Region

#Region "Validation"

		Public Overrides Sub ValidateConfiguration(ByVal platform As Platforms.Platform)
			' The address check runs before the output limits, so an address error is reported
			' first.
			MyBase.ValidateConfiguration(platform)
			ValidateMacAddressUsage()
			ValidateOutputResourceUsageLimitation()
		End Sub

		''' <summary>
		''' Sums the light and sunblind outputs defined by every module in the project and compares
		''' the totals with the platform maxima. For example, with a limit of 8 light outputs and
		''' two modules defining 6 each, the total of 12 exceeds 8 and an exception is thrown, but
		''' only if this module itself defines light outputs.
		''' </summary>
		Public Sub ValidateOutputResourceUsageLimitation()
			Dim numLightOutputs As Integer = 0
			Dim numSunblindOutputs As Integer = 0
			Dim moduleInfo As LightAndSunblindModuleInfo = Nothing

			' Every module is checked against this module's DevicePlatform, not its own.
			For Each resource In ResourceManager.GetResources(Of BacnetLightAndSunblindModuleResource)(True)
				Dim m = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(resource.ModuleIdentifier.Value))

				' An unknown identifier builds no children, so it adds no outputs.
				If m Is Nothing Then
					Continue For
				End If

				' Children of an incompatible model were built from the fallback definition.
				If Not m.IsPlatformCompatible(DevicePlatform) Then
					m = LightAndSunblindModuleManager.GetLightAndSunblindModule(-1)
				End If

				'light
				numLightOutputs += m.LightOutputs.Count

				'sunblind
				numSunblindOutputs += m.SunblindOutputs.Count

				'if it is this resource -> store this module definition
				If resource Is Me Then
					moduleInfo = m
				End If
			Next

			' If this resource is not among the enumerated modules, or its identifier is unknown,
			' no limit is enforced.
			If moduleInfo Is Nothing Then
				Return
			End If

			'check light output
			If DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetLightOutputResource)) < numLightOutputs AndAlso moduleInfo.LightOutputs.Count > 0 Then
				Throw New Gpl.Model.Configuration.InvalidConfigurationException(String.Format("Light outputs needed ({1}) are over limits and the maximum number is {0}.", DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetLightOutputResource)), numLightOutputs), Nothing, ErrorSeverity.Critical)
			End If

			'check sunblind output
			If DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetSunblindOutputResource)) < numSunblindOutputs AndAlso moduleInfo.SunblindOutputs.Count > 0 Then
				Throw New Gpl.Model.Configuration.InvalidConfigurationException(String.Format("Sunblind outputs needed ({1}) are over limits and the maximum number is {0}.", DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetSunblindOutputResource)), numSunblindOutputs), Nothing, ErrorSeverity.Critical)
			End If
		End Sub

		''' <summary>
		''' Throws on the first other module with the same Number. Number defaults to 0, so two
		''' unaddressed modules report a shared address before the zero check is reached.
		''' </summary>
		Public Sub ValidateMacAddressUsage()
			For Each resource In ResourceManager.GetResources(Of BacnetLightAndSunblindModuleResource)(True)
				If resource IsNot Me AndAlso resource.Number.Value = Number.Value Then
					Throw New Gpl.Model.Configuration.InvalidConfigurationException("More than one light and sunblind module shares the same address.", Nothing, ErrorSeverity.Critical)
				End If
			Next

			' 0 is the default from InitializeProperties, so a new module fails validation until
			' it is given an address.
			If Number.Value = 0 Then
				Throw New Gpl.Model.Configuration.InvalidConfigurationException("Invalid module address.")
			End If
		End Sub

		Private Function IsConfigurationSupported(ByVal resource As ConfigurableResource) As Boolean
			Return True
		End Function

#End Region

#Region "Binary Configuration"

		Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)
			' Validation exceptions propagate from here, so an invalid configuration writes
			' nothing to the device.
			ValidateConfiguration(platform)
			If Not platform.DeviceIsOnline Then
				' When the device is offline the method returns silently, and
				' OnSuccessfulConfigurationWrite is not called.
				Return
			End If

			'' write module inputs
			ConfigureDeviceModuleInputs(platform)

			'' write light outputs
			ConfigureDeviceLightOutputs(platform)

			''write sunblind outputs
			ConfigureDeviceSunblindOutputs(platform)

			OnSuccessfulConfigurationWrite(platform)
		End Sub

		''' <summary>
		''' Builds one table covering every platform slot, filling empty slots with a default
		''' resource's bytes so the written block always has full length. For example, with 4 slots
		''' and only slots 0 and 2 used, the order is data 0, default, data 2, default.
		''' </summary>
		Private Sub ConfigureDeviceModuleInputs(ByVal platform As Platforms.Platform)
			'create default module input
			Dim defaultModuleInput = New BacnetLightAndSunblindModuleInputResource(-1)
			defaultModuleInput.SetResourceManager(ResourceManager, False)

			'create configuration array entries
			Dim deviceConfig As New List(Of Byte)

			For i As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetLightAndSunblindModuleInputResource)) - 1
				' The lookup is by type and slot index across the manager, so inputs owned by
				' other modules are written too.
				Dim moduleInput = CType(Me.ResourceManager.GetResourceInfo(GetType(BacnetLightAndSunblindModuleInputResource), i, True), BacnetLightAndSunblindModuleInputResource)

				If moduleInput Is Nothing Then
					moduleInput = defaultModuleInput
				End If

				'add config data
				deviceConfig.AddRange(CType(moduleInput.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
			Next

			'write configuration in file
			Dim mme = CType(CType(platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
			' The memory-map entry gives the file id and the offset at which the table starts.
			Dim fileEntry = mme.GetEntry("LightSunblindInput")
			Dim file = platform.Device.GetService(Of Services.IBacnetService)().GetObject(Of Braretix.Network.Data.Bacnet.DeviceFile)(fileEntry.FileId)
			Dim addressInFile = fileEntry.FileOffset

			' If the device file cannot be obtained, the table is skipped without an error.
			If file IsNot Nothing Then
				CType(platform, BacnetPlatform).ConfigurationWriter.WriteFile(file, addressInFile, True, deviceConfig.ToArray)
			End If
		End Sub

		''' <summary>
		''' Uses the same full-table layout as ConfigureDeviceModuleInputs, written to the
		''' LightOutput map entry.
		''' </summary>
		Private Sub ConfigureDeviceLightOutputs(ByVal platform As Platforms.Platform)
			'create default output
			Dim defaultLightOutputResource = New BacnetLightOutputResource(-1)
			defaultLightOutputResource.SetResourceManager(ResourceManager, False)

			'create configuration array entries
			Dim deviceConfig As New List(Of Byte)

			For j As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetLightOutputResource)) - 1
				Dim resource = CType(Me.ResourceManager.GetResourceInfo(GetType(BacnetLightOutputResource), j, True), BacnetLightOutputResource)

				If resource Is Nothing Then
					resource = defaultLightOutputResource
				End If

				'add config data
				deviceConfig.AddRange(CType(resource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
			Next

			'write configuration in file
			Dim mme = CType(CType(platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
			Dim fileEntry = mme.GetEntry("LightOutput")
			Dim file = platform.Device.GetService(Of Services.IBacnetService)().GetObject(Of Braretix.Network.Data.Bacnet.DeviceFile)(fileEntry.FileId)
			Dim addressInFile = fileEntry.FileOffset

			If file IsNot Nothing Then
				CType(platform, BacnetPlatform).ConfigurationWriter.WriteFile(file, addressInFile, True, deviceConfig.ToArray)
			End If
		End Sub

		''' <summary>
		''' Uses the same full-table layout, written to the SunblindOutput map entry.
		''' </summary>
		Private Sub ConfigureDeviceSunblindOutputs(ByVal platform As Platforms.Platform)
			'create default output
			Dim defaultOutputResource = New BacnetSunblindOutputResource(-1)
			defaultOutputResource.SetResourceManager(ResourceManager, False)

			'create configuration array entries
			Dim deviceConfig As New List(Of Byte)

			For j As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetSunblindOutputResource)) - 1
				Dim resource = CType(Me.ResourceManager.GetResourceInfo(GetType(BacnetSunblindOutputResource), j, True), BacnetSunblindOutputResource)

				If resource Is Nothing Then
					resource = defaultOutputResource
				End If

				'add config data
				deviceConfig.AddRange(CType(resource.GetConfigurationData(), IBinaryResourceConfigurationData).BinaryData)
			Next

			'write configuration in file
			Dim mme = CType(CType(platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
			Dim fileEntry = mme.GetEntry("SunblindOutput")
			Dim file = platform.Device.GetService(Of Services.IBacnetService)().GetObject(Of Braretix.Network.Data.Bacnet.DeviceFile)(fileEntry.FileId)
			Dim addressInFile = fileEntry.FileOffset

			If file IsNot Nothing Then
				CType(platform, BacnetPlatform).ConfigurationWriter.WriteFile(file, addressInFile, True, deviceConfig.ToArray)
			End If
		End Sub

		''' <summary>
		''' After a write, the device object list is refreshed so that it reflects the new tables.
		''' </summary>
		Protected Overrides Sub OnSuccessfulConfigurationWrite(ByVal platform As Platforms.Platform)
			RefreshDeviceObjectListUponConfigurationWrite(platform)
		End Sub

#End Region

#Region "Configuration"

		Public Sub ConfigureProperties(ByVal moduleInfo As Common.LightAndSunblindModuleInfo)
			' The new-module flag is passed in before it is cleared below, so the manager can
			' treat a first configuration differently.
			LightAndSunblindModuleManager.ConfigureResourceProperties(Me, moduleInfo.LightAndSunblindModuleProperties, IsNewLightAndSunblindModule.Value)
			ChangeMeasurementSystem(ResourceManager.Project.MeasurementSystem)
			IsNewLightAndSunblindModule.Value = False
		End Sub

#End Region

#Region "Delete"

		Public Overrides Sub Delete()
			' The device deletion tasks are queued before the base deletion, while ResourceManager
			' and the slot data are still available for building them.
			DeleteDeviceResourceAsync(DevicePlatform)
			MyBase.Delete()
		End Sub

		''' <summary>
		''' Returns Nothing when there is no platform or the resource is not supported in the
		''' device. Otherwise it returns one composite task, wrapping the per-slot subtasks, that is
		''' also registered with the project's task manager.
		''' </summary>
		Public Overrides Function DeleteDeviceResourceAsync(ByVal platform As Gpl.Model.Platforms.Platform) As DeleteResourceTask
			Dim task As DeleteResourceTask = Nothing

			'check platform and support
			If platform Is Nothing OrElse Not IsResourceSupportedInDevice(Me) Then
				Return task
			End If

			Dim tasks As New List(Of DeleteResourceTask)

			DeleteDeviceModuleInputs(platform, tasks)
			DeleteDeviceLightOutputs(platform, tasks)
			DeleteDeviceSunblindOutputs(platform, tasks)
			' The task name combines the type's display name with the displayed index, for example
			' "Resource <display name> <index>".
			task = New DeleteBacnetResourceTask(String.Format("Resource {0} {1}", ResourceManager.GetResourceDisplayName(MyBase.GetType()), GetIndexToDisplay()), platform, MyBase.GetType, Index, tasks)

			Project.TaskManager.AddTask(task)

			Return task
		End Function

		''' <summary>
		''' Queues a delete for each slot that is empty, carries this module's address, or has a
		''' ModuleNumber of 0 or less. For example, with Number 3, a slot at address 5 is kept,
		''' while a slot at address 3 and an empty slot are both deleted.
		''' </summary>
		Private Sub DeleteDeviceModuleInputs(ByVal platform As Platforms.Platform, ByVal tasks As List(Of DeleteResourceTask))
			'create different objects
			Dim defaultReso = New BacnetLightAndSunblindModuleInputResource(-1)
			defaultReso.SetResourceManager(ResourceManager, False)
			defaultReso.GetObjectResource()

			'variable for parameter in function declaration
			Dim task As DeleteResourceTask = Nothing

			'delete memory map
			For i As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetLightAndSunblindModuleInputResource)) - 1
				Dim r = CType(Me.ResourceManager.GetResourceInfo(GetType(BacnetLightAndSunblindModuleInputResource), i, True), BacnetLightAndSunblindModuleInputResource)

				If r Is Nothing OrElse (r.ModuleNumber.Value = Me.Number.Value) OrElse r.ModuleNumber.Value <= 0 Then
					' The default resource describes the object, and the slot range i to i+1
					' limits each task to one slot.
					If (TryGetDeleteObjectResourceTask(DevicePlatform, defaultReso, defaultReso.GetObjectResource(), 0, i, i + 1, task)) Then
						tasks.Add(task)
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' Applies the same slot-selection rule as the module inputs, for light outputs.
		''' </summary>
		Private Sub DeleteDeviceLightOutputs(ByVal platform As Platforms.Platform, ByVal tasks As List(Of DeleteResourceTask))
			'create different objects
			Dim defaultReso = New BacnetLightOutputResource(-1)
			defaultReso.SetResourceManager(ResourceManager, False)
			defaultReso.GetObjectResource()

			'variable for parameter in function declaration
			Dim task As DeleteResourceTask = Nothing

			'delete memory map
			For i As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetLightOutputResource)) - 1
				Dim r = CType(Me.ResourceManager.GetResourceInfo(GetType(BacnetLightOutputResource), i, True), BacnetLightOutputResource)

				If r Is Nothing OrElse (r.ModuleNumber.Value = Me.Number.Value) OrElse r.ModuleNumber.Value <= 0 Then
					If (TryGetDeleteObjectResourceTask(DevicePlatform, defaultReso, defaultReso.GetObjectResource(), 0, i, i + 1, task)) Then
						tasks.Add(task)
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' A sunblind slot holds two object resources, translation and rotation, and each gets its
		''' own delete task.
		''' </summary>
		Private Sub DeleteDeviceSunblindOutputs(ByVal platform As Platforms.Platform, ByVal tasks As List(Of DeleteResourceTask))
			'create different objects
			Dim defaultReso = New BacnetSunblindOutputResource(-1)
			defaultReso.SetResourceManager(ResourceManager, False)
			Dim defaultReso_io_translation = defaultReso.GetTranslationObjectResource()
			Dim defaultReso_io_rotation = defaultReso.GetRotationObjectResource()

			'variable for parameter in function declaration
			Dim task As DeleteResourceTask = Nothing

			'delete memory map
			For i As Integer = 0 To DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetSunblindOutputResource)) - 1
				Dim r = CType(Me.ResourceManager.GetResourceInfo(GetType(BacnetSunblindOutputResource), i, True), BacnetSunblindOutputResource)

				If r Is Nothing OrElse (r.ModuleNumber.Value = Me.Number.Value) OrElse r.ModuleNumber.Value <= 0 Then
					If (TryGetDeleteObjectResourceTask(DevicePlatform, defaultReso, defaultReso_io_translation, 0, i, i + 1, task)) Then
						tasks.Add(task)
					End If

					' The rotation part follows the translation part within the slot, so its
					' offset is the translation's binary size rather than 0.
					If (TryGetDeleteObjectResourceTask(DevicePlatform, defaultReso, defaultReso_io_rotation, defaultReso_io_translation.ConfigurationBinarySize, i, i + 1, task)) Then
						tasks.Add(task)
					End If
				End If
			Next
		End Sub

#End Region

	End Class
End Namespace
