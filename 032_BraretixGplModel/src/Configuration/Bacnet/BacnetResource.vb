' Common base for BACnet configurable resources. It finds each resource's block in a device file
' through the memory-map entry named by the class's ResourceConfigurationInfo attribute, and reads
' or writes that block in big-endian order. The read, write and delete paths share one gate: the
' entry must exist, the device version must reach the entry's minimum unless running a debug
' build, and the platform must meet the entry's requirements. Offsets follow FileOffset + Index ×
' ElementLength + OffsetBefore, and delete tasks add terms that locate an object's type property.
' Delete helpers build DeleteBacnetObjectTask instances and queue them on the project's task
' manager.
Imports System.IO
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data

Namespace Configuration.Bacnet
	<Serializable(), PlatformResource(GetType(Platforms.Bacnet.BacnetPlatform))> _
	Public MustInherit Class BacnetResource
		Inherits BinaryConfigurableResource

		REM Bacnet is Big-Endian
		Public Overrides ReadOnly Property ConfigurationEndianness As Braretix.Shared.Tools.Endianness
			Get
				Return Braretix.Shared.Tools.Endianness.BigEndian
			End Get
		End Property

		Protected Sub New(ByVal index As Int32)
			MyBase.New(index)
		End Sub

		REM deserialization constructor
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		REM Gets the BACnet resource configuration data
		Protected Overrides Function GetConfigurationDataFromDevice(ByVal platform As Platform) As IResourceConfigurationData
			REM Fetch the raw data from the device
			REM gets access to bacnet components
			Dim bacnetService = platform.Device.GetService(Of Braretix.Network.Data.Bacnet.Services.IBacnetService)()

			' Stays empty, and is returned without error, when the attribute, entry, version,
			' requirements or device file check fails.
			Dim result As Byte() = New Byte() {}

			REM We grab the class name attribute
			If Me.GetType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
				REM ... read on device
				Dim custAttribs As Object() = Me.GetType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)
				' Only the first attribute found, inherited ones included, supplies the component
				' name.
				Dim attribute As ResourceConfigurationInfoAttribute = TryCast(custAttribs(0), ResourceConfigurationInfoAttribute)

				Dim templateEntry As Platforms.Common.DeviceTemplates.MemoryMapEntry = CType(DirectCast(platform, ISupportsDeviceTemplate).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent).GetEntry(attribute.ComponentName)
				If templateEntry IsNot Nothing Then
					If Platforms.Platform.IsDebugVersion OrElse platform.DeviceVersion >= templateEntry.MinimumVersion Then
						If platform.SupportsRequirements(templateEntry.Requirements) Then

							Dim file As Braretix.Network.Data.Bacnet.DeviceFile = bacnetService.GetObject(Of Braretix.Network.Data.Bacnet.DeviceFile)(templateEntry.FileId)

							REM Compute the offset
							Dim fileOffset As Integer = CInt(templateEntry.FileOffset + (Me.Index * templateEntry.ElementLength) + templateEntry.OffsetBefore)

							REM the read will not be able to work unless partioning is set to true
							If file IsNot Nothing Then
								' Reads TotalLength bytes from the computed offset. For example,
								' FileOffset 100, Index 3, ElementLength 20 and OffsetBefore 2
								' give 100 + 60 + 2 = 162.
								result = file.ReadFile(fileOffset, templateEntry.TotalLength, True)
							End If
						End If
					End If
				End If
			End If

			Return New BinaryResourceConfigurationData(result)
		End Function

		REM Writes the configuration data to the device
		Protected Overrides Sub WriteConfigurationDataToDevice(ByVal platform As Platforms.Platform, ByVal data As IResourceConfigurationData)
			REM gets access to bacnet components
			Dim bacnetService = platform.Device.GetService(Of Braretix.Network.Data.Bacnet.Services.IBacnetService)()

			Dim binData As IBinaryResourceConfigurationData = TryCast(data, IBinaryResourceConfigurationData)
			' Non-binary data is rejected before anything is sent to the device.
			If binData Is Nothing Then
				Throw New ArgumentException(String.Format("Incompatible data type. Expected: {0}, Actual: {1}.", GetType(IBinaryResourceConfigurationData).Name, data.GetType().Name))
			End If

			REM We grab the class name attribute
			If Me.GetType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
				REM ... write on device
				Dim custAttributesWrite As Object() = Me.GetType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)
				Dim attribute As ResourceConfigurationInfoAttribute = TryCast(custAttributesWrite(0), ResourceConfigurationInfoAttribute)

				Dim memoryMap As Platforms.Common.DeviceTemplates.MemoryMapEntry = CType(DirectCast(platform, ISupportsDeviceTemplate).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent).GetEntry(attribute.ComponentName)
				If memoryMap IsNot Nothing Then
					If Platforms.Platform.IsDebugVersion OrElse platform.DeviceVersion >= memoryMap.MinimumVersion Then
						If platform.SupportsRequirements(memoryMap.Requirements) Then

							Dim file As Braretix.Network.Data.Bacnet.DeviceFile = bacnetService.GetObject(Of Braretix.Network.Data.Bacnet.DeviceFile)(memoryMap.FileId)

							REM Compute the offset
							Dim fileOffset As Integer = CInt(memoryMap.FileOffset + (Me.Index * memoryMap.ElementLength) + memoryMap.OffsetBefore)
							'Write Fw configuration
							If file IsNot Nothing Then
								' The write goes through the platform's ConfigurationWriter, using
								' the same offset formula as the read path.
								DirectCast(platform, Platforms.Bacnet.BacnetPlatform).ConfigurationWriter.WriteFile(file, fileOffset, True, binData.BinaryData)
							End If
						End If
					End If
				End If
			End If

			' Runs after the gated block whether or not a file write took place.
			Me.OnSuccessfulConfigurationWrite(platform)
		End Sub

		''' <summary>
		''' Inside a device-task configuration context the object list is rebuilt asynchronously;
		''' otherwise it is rebuilt synchronously.
		''' </summary>
		Protected Sub RefreshDeviceObjectListUponConfigurationWrite(platform As Platform)
			Dim configContext As DeviceConfigurationContext = Nothing
			DeviceConfigurationContextInjectionMonitor.TryGetConfigurationContext(configContext)

			If TypeOf configContext Is DeviceTaskConfigurationContext Then
				DirectCast(platform, Platforms.Bacnet.BacnetPlatform).ConfigurationWriter.RebuildObjectListAsync()
			Else
				DirectCast(platform, Platforms.Bacnet.BacnetPlatform).ConfigurationWriter.RebuildObjectList()
			End If
		End Sub

		''' <summary>
		''' Queues the task only when one could be built; otherwise returns Nothing.
		''' </summary>
		Protected Function AddDeleteObjectResourceTask(platform As Platforms.Platform, resource As BacnetResource, objResource As BacnetObjectResource, offset As Int32) As DeleteResourceTask
			'Delete resource in device
			Dim deleteObjectTask As DeleteBacnetObjectTask = Nothing
			If Me.TryGetDeleteObjectResourceTask(platform, resource, objResource, offset, deleteObjectTask) Then
				Me.Project.TaskManager.AddTask(deleteObjectTask)
			End If
			Return deleteObjectTask
		End Function

		Protected Function TryGetDeleteObjectResourceTask(platform As Platforms.Platform, resource As BacnetResource, objResource As BacnetObjectResource, offset As Int32, ByRef result As DeleteBacnetObjectTask) As Boolean
			' Uses the object resource's own index and display index.
			Return TryGetDeleteObjectResourceTask(platform, resource, objResource, offset, objResource.Index, objResource.GetIndexToDisplay(), result)
		End Function

		''' <summary>
		''' The memory-map entry comes from the owning resource's attribute, but the index and
		''' display name come from the object resource. The offset adds the owner's
		''' ConfigurationBinarySize, the memory offset of the object's ObjectType property and the
		''' caller's offset to the usual entry terms.
		''' </summary>
		Protected Function TryGetDeleteObjectResourceTask(platform As Platforms.Platform, resource As BacnetResource, objResource As BacnetObjectResource, offset As Int32, objectIndex As Integer, indexTodisplay As Integer, ByRef result As DeleteBacnetObjectTask) As Boolean
			Dim memoryMap = CType(DirectCast(platform, ISupportsDeviceTemplate).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent)
			Dim infoAttribute As ResourceConfigurationInfoAttribute = CType(resource.GetType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
			Dim templateEntry As Platforms.Common.DeviceTemplates.MemoryMapEntry = memoryMap.GetEntry(infoAttribute.ComponentName)


			If templateEntry IsNot Nothing Then
				If Platforms.Platform.IsDebugVersion OrElse platform.DeviceVersion >= templateEntry.MinimumVersion Then
					If platform.SupportsRequirements(templateEntry.Requirements) Then

						Dim ressourceItemName As String = String.Format("Resource {0} {1}", Configuration.ResourceManager.GetResourceDisplayName(objResource.GetType), indexTodisplay)
						Dim fileOffset As Integer = templateEntry.FileOffset + (templateEntry.ElementLength * objectIndex) + resource.ConfigurationBinarySize + objResource.GetPropertyMemoryOffset(objResource.ObjectType) + offset + templateEntry.OffsetBefore
						result = New DeleteBacnetObjectTask(ressourceItemName, platform, templateEntry.FileId, fileOffset, objResource.GetType, objectIndex)
						Return True
					End If
				End If
			End If
			Return False
		End Function

		Protected Function AddDeleteObjectResourceTask(platform As Platforms.Platform, resource As BacnetResource) As DeleteResourceTask
			'Delete resource in device
			Dim deleteObjectTask As DeleteBacnetObjectTask = Nothing
			' A built task is queued only if the resource is also supported in the device at its
			' current index.
			If TryGetDeleteObjectResourceTask(platform, resource, deleteObjectTask) AndAlso IsResourceSupportedInDevice(resource) Then
				Me.Project.TaskManager.AddTask(deleteObjectTask)
			End If
			Return deleteObjectTask
		End Function

		''' <summary>
		''' Returns False when the platform is Nothing. The offset is FileOffset + ElementLength ×
		''' Index + the ObjectType property's memory offset + OffsetBefore, while the task label
		''' uses this instance's type and display index.
		''' </summary>
		Protected Function TryGetDeleteObjectResourceTask(platform As Platform, resource As BacnetObjectResource, ByRef result As DeleteBacnetObjectTask) As Boolean
			If platform IsNot Nothing Then
				Dim memoryMap As Platforms.Common.DeviceTemplates.MemoryMapComponent = CType(DirectCast(platform, ISupportsDeviceTemplate).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent)

				'We grab the class name attribute
				If resource.GetType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
					'... then read on device
					Dim custAttribs As Object() = resource.GetType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)
					Dim infoAttrib As ResourceConfigurationInfoAttribute = TryCast(custAttribs(0), ResourceConfigurationInfoAttribute)

					Dim templateEntry As Platforms.Common.DeviceTemplates.MemoryMapEntry = memoryMap.GetEntry(infoAttrib.ComponentName)


					If templateEntry IsNot Nothing Then
						If Platforms.Platform.IsDebugVersion OrElse platform.DeviceVersion >= templateEntry.MinimumVersion Then
							If platform.SupportsRequirements(templateEntry.Requirements) Then

								Dim ressourceItemName As String = String.Format("Resource {0} {1}", Configuration.ResourceManager.GetResourceDisplayName(Me.GetType), Me.GetIndexToDisplay)
								Dim fileOffset As Integer = templateEntry.FileOffset + (templateEntry.ElementLength * resource.Index) + resource.ObjectType.GetMemoryOffset() + templateEntry.OffsetBefore
								result = New DeleteBacnetObjectTask(ressourceItemName, platform, templateEntry.FileId, fileOffset, resource.GetType(), resource.Index)
								Return True
							End If
						End If
					End If
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' The base returns Nothing; BacnetObjectResource overrides it to queue a delete task.
		''' </summary>
		Public Overridable Function DeleteDeviceResourceAsync(platform As Platforms.Platform) As DeleteResourceTask
			Return Nothing
		End Function

		''' <summary>
		''' Check if resource is supported on platform
		''' </summary>
		Protected Function IsResourceSupportedInDevice(ByVal resource As BacnetResource) As Boolean
			' The type must be supported and the index must be from 0 up to one less than the
			' device maximum. For example, a maximum of 10 allows indexes 0 to 9, and an inactive
			' index of -1 fails.
			Return Me.DevicePlatform.IsResourceSupported(resource.GetType) AndAlso
				resource.Index >= 0 AndAlso Me.DevicePlatform.GetMaximumNumberOfResource(resource.GetType) > resource.Index
		End Function

	End Class
End Namespace
