Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Configuration.IP2.Synchronization.SmartSense

	''' <summary>
	''' Data source type and data source are not read from the JSON. They are derived from the
	''' bindings and gfx references held in the scoped caches.
	''' </summary>
	<ObjectAttributeProvider(GetType(IP2SmartSenseValueJsonAttributeProvider))>
	Public MustInherit Class IP2SmartSenseValueJsonReader
		Inherits IP2SmartSenseComponentEntityJsonReader

		''' <summary>
		''' Keeps track of whether the data source type was read or not. The data source type is used in <see cref="ShouldReadProperty"/>
		''' </summary>
		''' <remarks>
		''' It is valid to change the data source type after reading is done (not during).
		''' </remarks>
		Private m_DataSourceTypeWasRead As Boolean = False

		Public Shadows Property ObjectToRead() As SmartSenseValue
			Get
				Return DirectCast(MyBase.ObjectToRead, SmartSenseValue)
			End Get
			Set(ByVal value As SmartSenseValue)
				MyBase.ObjectToRead = value
			End Set
		End Property

		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(SmartSenseValue).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Function ShouldReadProperty(ByVal prop As ObjectProperty) As Boolean
			If Not MyBase.ShouldReadProperty(prop) Then
				Return False
			End If

			If Not ObjectToRead.IsConfigurableByUser Then
				Return prop Is ObjectToRead.Name
			End If

			Select Case True
				Case prop Is ObjectToRead.DataSourceType
					' Only allow changing the data source type once to prevent the data source from being read twice or more.
					Return Not m_DataSourceTypeWasRead
				' Depends on the data source type already being set, which
				' ReadPropertiesFromJObject ensures by reading it first.
				Case prop Is ObjectToRead.DataSource
					Return ObjectToRead.DataSourceType.Value = SmartSenseValueDataSourceType.GlobalValue
				Case prop Is ObjectToRead.AccessType
					' Access type should be read only for RAM values.
					Return ObjectToRead.DataSourceType.Value = SmartSenseValueDataSourceType.RamValue

				Case Else
					Return True
			End Select
		End Function


		Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)
			' Data source type needs to be read first in order to know what properties need to be read.
			TryReadPropertyFromJObject(ObjectToRead.DataSourceType, node)
			MyBase.ReadPropertiesFromJObject(node)
		End Sub

		Protected Overrides Sub ReadPropertyFromJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
			Select Case True
				Case prop Is ObjectToRead.DataSourceType
					ReadDataSourceType()

				Case prop Is ObjectToRead.DataSource
					ReadDataSource()

				Case prop Is ObjectToRead.AccessType
					ReadAccessTypeFromJObject(node)

				Case Else
					MyBase.ReadPropertyFromJObject(prop, node)
			End Select
		End Sub

		Private Sub ReadDataSourceType()
			' The data source type is implicit: if there is a device binding, the data source is a global value.
			If HasDeviceBinding(GetSmartSenseValueBindingPath(ObjectToRead)) Then
				ObjectToRead.DataSourceType.FastSetValue(SmartSenseValueDataSourceType.GlobalValue)
			Else
				ObjectToRead.DataSourceType.FastSetValue(SmartSenseValueDataSourceType.RamValue)
			End If

			m_DataSourceTypeWasRead = True
		End Sub

		Private Sub ReadDataSource()
			' Only a SmartSenseValueDataSourceResource is filled. Any other data source, or a
			' missing binding or gfx reference, leaves it unchanged.
			Dim dataSource = TryCast(ObjectToRead.DataSource.Value, SmartSenseValueDataSourceResource)
			If dataSource Is Nothing Then
				Return
			End If

			' The data source is implicitly stored in the device binding: the data source is the gfx configuration of the device
			' resource that is bound to the value. For performance, the resource type index and instance are read directly
			' so the Gfx configuration does not need to be read.
			Dim binding = GetDeviceBinding(GetSmartSenseValueBindingPath(ObjectToRead))
			If binding Is Nothing Then
				Return
			End If

			' The URI in ElementA must match a reference path exactly; the first gfx configuration
			' listing it is used.
			Dim gfxReference = TryCast(GetGfxConfigurationReferenceInfo(binding.ElementA.Value), Platforms.IP2.Rest.GfxServiceDeviceConfigurationReferenceInfo)
			If gfxReference Is Nothing Then
				Return
			End If

			' The id splits at its last hyphen before trailing digits: "room-sensor-3" gives name
			' "room-sensor" and id "3". An id without that form yields Nothing and the data source
			' is left as is.
			Dim deviceName = GetDeviceResourceNameFromGfxConfigurationId(gfxReference.Id)
			Dim deviceId = GetDeviceResourceIdFromGfxConfigurationId(gfxReference.Id)

			If Not String.IsNullOrEmpty(deviceName) AndAlso Not String.IsNullOrEmpty(deviceId) Then
				Dim resourceTypeIndex As Integer = GetResourceTypeIndexFromDeviceResourceName(deviceName)
				Dim resourceInstance As Integer = GetResourceInstanceFromDeviceResourceId(deviceId)
				' Defaults to 16 when the synchronization carries no control-element options.
				Dim writePriority As Integer = GetWritePriorityFromBindingSynchronization(binding.SyncBToA.Value)
				' Values are set only when a resource type matches the device name.
				If resourceTypeIndex > -1 Then
					Dim propertyValidatorsEnabled = dataSource.PropertyValidatorsEnabled
					' Validators are off while the three values are set. They are restored to
					' their previous state even if a set throws.
					dataSource.PropertyValidatorsEnabled = False
					Try
						dataSource.ResourceTypeIndex.FastSetValue(resourceTypeIndex)
						dataSource.ResourceInstance.FastSetValue(resourceInstance)
						dataSource.WritePriority.FastSetValue(writePriority)
					Finally
						dataSource.PropertyValidatorsEnabled = propertyValidatorsEnabled
					End Try
				End If
			End If
		End Sub


		Private Sub ReadAccessTypeFromJObject(ByVal node As JContainer)
			Dim propName = AttributeResolver.GetJsonPropertyName(ObjectToRead.AccessType)
			Dim accessTypeAsString As String = Nothing
			' A missing or empty access type keeps the current value, and an unknown name throws.
			' Enum.TryParse here is case-sensitive and also accepts numeric strings.
			If JsonTools.ReadIfAvailable(node, propName, accessTypeAsString) AndAlso Not String.IsNullOrEmpty(accessTypeAsString) Then
				Dim accessType As SmartSenseValueAccessType
				If [Enum].TryParse(accessTypeAsString, accessType) Then
					ObjectToRead.AccessType.FastSetValue(accessType)
				Else
					Throw New JSonReadException(node, propName, $"{accessTypeAsString} is not a valid {GetType(SmartSenseValueAccessType).Name} enum member")
				End If
			End If
		End Sub

		Private Function HasDeviceBinding(valueBindingPath As String) As Boolean
			Return GetDeviceBinding(valueBindingPath) IsNot Nothing
		End Function

		Private Function GetDeviceBinding(valueBindingPath As String) As Binding
			Dim bindingCache As BindingResolutionCache = Nothing
			If Not BindingResolutionCacheInjectionMonitor.TryGetResolutionCache(bindingCache) Then
				Return Nothing
			End If

			' Matches ElementB exactly, or as a path with further segments below it. When several
			' bindings match, the first one in cache order is used.
			Return bindingCache.Bindings.FirstOrDefault(Function(b) b.ElementB.Value = valueBindingPath OrElse b.ElementB.Value.StartsWith(valueBindingPath & "/"))
		End Function

		Private Function GetSmartSenseValueBindingPath(value As SmartSenseValue) As String
			Dim parentManager = ObjectToRead.ValueManager
			' The Write request URI of the common resource, without its trailing slash, plus
			' "/global-values/" and the 1-based index. For example, Index 4 gives
			' ".../global-values/5".
			Dim commonResourceUri = Platforms.IP2.DeviceTemplates.DeviceRestComponent.MakeAbsoluteUri(Platforms.IP2.DeviceTemplates.DeviceRestComponent.GetComponentRequestFromObject(parentManager.DevicePlatform, parentManager.CommonResource, "Write").Uri).TrimEnd("/"c)

			Return (New StringBuilder($"{commonResourceUri}/global-values/{value.Index + 1}")).ToString()
		End Function

		Private Function GetWritePriorityFromBindingSynchronization(bindingSynchronization As BindingSynchronization) As Integer
			Dim syncOptions = TryCast(bindingSynchronization, ControlElementSynchronization)?.Options.Value
			Return If(syncOptions Is Nothing, 16, syncOptions.WritePriority.Value)
		End Function

		Private Function GetGfxConfigurationReferenceInfo(absoluteUri As String) As Object
			Dim gfxCache As Platforms.IP2.Rest.GfxServiceDeviceConfigurationReferenceInfoResolutionCache = Nothing
			If Not Platforms.IP2.Rest.GfxServiceDeviceConfigurationReferenceInfoResolutionCacheInjectionMonitor.TryGetResolutionCache(gfxCache) Then
				Return Nothing
			End If

			Return gfxCache.GfxConfigurations.FirstOrDefault(Function(c) c.ReferencePaths.Contains(absoluteUri))
		End Function

		Private Function GetDeviceResourceNameFromGfxConfigurationId(gfxConfigurationId As String) As String
			Dim re = New Regex("^(?<deviceName>[a-zA-Z0-9-]+)\-(?<id>\d+)$")
			Dim m = re.Match(gfxConfigurationId)
			Return If(m.Success, m.Groups("deviceName").Value, Nothing)
		End Function

		Private Function GetDeviceResourceIdFromGfxConfigurationId(gfxConfigurationId As String) As String
			Dim re = New Regex("^(?<deviceName>[a-zA-Z0-9-]+)\-(?<id>\d+)$")
			Dim m = re.Match(gfxConfigurationId)
			Return If(m.Success, m.Groups("id").Value, Nothing)
		End Function

		''' <summary>
		''' Gets the resource type index from the device resource name.
		''' </summary>
		''' <returns>The resource type index corresponding to the <paramref name="deviceResourceName"/> or <c>-1</c> if not found.</returns>
		Private Function GetResourceTypeIndexFromDeviceResourceName(deviceResourceName As String) As Integer
			' Without a manager, an IP2 platform or a resource type manager this returns -1, and
			' ReadDataSource then skips the data source.
			Dim parentManager = ObjectToRead.ValueManager
			If parentManager Is Nothing Then
				Return -1
			End If

			Dim deviceContext = TryCast(parentManager.DevicePlatform, Platforms.IP2.IP2Platform)
			If deviceContext Is Nothing Then
				Return -1
			End If

			Dim resourcesManager = parentManager.DataSourceResourceTypeManager
			If resourcesManager Is Nothing Then
				Return -1
			End If

			For Each dataSourceResourceType In resourcesManager.DataSourceResourceTypes
				Dim resourceDeviceName = AdvancedConfigurableResource.GetResourceTypeDeviceResourceName(dataSourceResourceType.ResourceType, deviceContext)
				If String.Equals(resourceDeviceName, deviceResourceName, StringComparison.OrdinalIgnoreCase) Then
					' Position of the first resource type whose device resource name matches
					' case-insensitively.
					Return resourcesManager.DataSourceResourceTypes.IndexOf(dataSourceResourceType)
				End If
			Next

			Return -1
		End Function

		''' <summary>
		''' Gets the resource instance corresponding to the <paramref name="deviceResourceId"/>.
		''' </summary>
		''' <param name="deviceResourceId">The device resource id.</param>
		''' <returns>The resource instance or <c>-1</c> if the device resource id is not a valid integer.</returns>
		Private Function GetResourceInstanceFromDeviceResourceId(deviceResourceId As String) As Integer
			Dim id As Integer
			If Integer.TryParse(deviceResourceId, id) Then
				' Device ids are 1-based and instances are 0-based, so "1" gives 0.
				Return id - 1
			Else
				Return -1
			End If
		End Function
	End Class
End Namespace
