' Models one BACnet sensor module with four input objects (temperature, humidity, CO2, motion),
' each carrying object and alarm parameters, a per-object alarm-enable flag, a model type, a MAC
' address and register bindings kept as XML. Setup associates a SmartVueResource whose
' SceneManager turns BindingsXml into the RegisterBindings list, and InternalSave writes the
' cleaned list back to BindingsXml. Which objects are visible, and their object types, are derived
' from ModelType and Index. They are recomputed on load, on ModelType change and before
' configuration data is produced. Default object names follow "<Description> <Index+1> <Kind>" and
' are renumbered on copy and on index change only while they still match that form.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Info.VisibilityDependency
Imports Braretix.Shared.Serialization
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Serialization.Xml
Imports System.IO
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms

Namespace Configuration.Bacnet

	''' <summary>
	''' The Description value "ComSensor" is read back by reflection at runtime to build the default
	''' object names and the renaming patterns.
	''' </summary>
	<Serializable, Description("ComSensor"), IncludeInStatistics(True), DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic), ResourceConfigurationInfo("SmartVueModule")>
	Public Class BacnetSmartVueModuleResource
		Inherits BacnetResource
		Implements IBacnetAlarmEnabledResolver

		''' <summary>
		''' Instance id = 5000 + Index * 100 + (input type value + 1); for Index 2 and an input type
		''' whose value is 1 this gives 5000 + 200 + 2 = 5202.
		''' </summary>
		Public Const ObjectInstanceIdOffset As Integer = 5000
		Public Const IndexOffsetMultiplier As Integer = 100

		''' <summary>
		''' Returns the target of the first relation where this resource is the source, or Nothing
		''' when it has none; the binding list can only be loaded while this is non-Nothing.
		''' </summary>
		Public ReadOnly Property Config As SmartVueResource
			Get
				Dim relations = Me.GetRelationsAsSource()
				If (relations.Count > 0) Then
					Return CType(relations(0).ToResource, SmartVueResource)
				Else
					Return Nothing
				End If
			End Get
		End Property

		Public ReadOnly Property ModelType As ScalarProperty
			Get
				Return CType(Me.Properties("ModelType"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property MacAddress As ScalarProperty
			Get
				Return CType(Me.Properties("MacAddress"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property ModuleObjects As ArrayProperty(Of BacnetObjectAndAlarmParametersProperty)
			Get
				Return CType(Me.Properties("ModuleObjects"), ArrayProperty(Of BacnetObjectAndAlarmParametersProperty))
			End Get
		End Property

		Public ReadOnly Property ModuleAlarmsEnable As ArrayProperty(Of BooleanProperty)
			Get
				Return CType(Me.Properties("ModuleAlarmsEnable"), ArrayProperty(Of BooleanProperty))
			End Get
		End Property

		''' <summary>
		''' Not serialized: the list is persisted through BindingsXml in InternalSave and rebuilt
		''' from it in InternalSetupResource and UpdateRegisterBindings.
		''' </summary>
		<NonSerialized>
		Private m_RegisterBindings As New List(Of SmartVueBindingInfo)
		Public ReadOnly Property RegisterBindings As List(Of SmartVueBindingInfo)
			Get
				Return m_RegisterBindings
			End Get
		End Property

		Public ReadOnly Property BindingsXml As StringProperty
			Get
				Return CType(Me.Properties("BindingsXml"), StringProperty)
			End Get
		End Property


		Protected Overrides ReadOnly Property ManageRelationsFirst As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' After the base copy, each of the target's four object names is renumbered with the
		''' target's Index + 1, but only if it still matches the default pattern (case-insensitive);
		''' names a user changed are kept. A source name "ComSensor 1 Temp" copied to a target with
		''' Index 3 becomes "ComSensor 4 Temp".
		''' </summary>
		Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
			MyBase.CopyTo(resource)

			Dim attr = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)

			' Elements 0 to 3 are Temp, Humid, CO2 and Motion, the same order InitializeProperties
			' fills.
			Dim prop As BacnetObjectAndAlarmParametersProperty = CType(CType(resource, BacnetSmartVueModuleResource).ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty)
			' The interpolated "\d+" is inserted literally, so the pattern accepts any number
			' between the description and the kind.
			Dim pattern As String = $"^{attr.Description} {"\d+"} Temp$"
			If Regex.IsMatch(prop.ObjectName.Value, pattern, RegexOptions.CultureInvariant Or RegexOptions.IgnoreCase) Then
				prop.ObjectName.Value = $"{attr.Description} {resource.Index + 1} Temp"
				prop.ObjectName.Save()
			End If

			prop = CType(CType(resource, BacnetSmartVueModuleResource).ModuleObjects.Elements(1), BacnetObjectAndAlarmParametersProperty)
			pattern = $"^{attr.Description} {"\d+"} Humid$"
			If Regex.IsMatch(prop.ObjectName.Value, pattern, RegexOptions.CultureInvariant Or RegexOptions.IgnoreCase) Then
				prop.ObjectName.Value = $"{attr.Description} {resource.Index + 1} Humid"
				prop.ObjectName.Save()
			End If

			prop = CType(CType(resource, BacnetSmartVueModuleResource).ModuleObjects.Elements(2), BacnetObjectAndAlarmParametersProperty)
			pattern = $"^{attr.Description} {"\d+"} CO2$"
			If Regex.IsMatch(prop.ObjectName.Value, pattern, RegexOptions.CultureInvariant Or RegexOptions.IgnoreCase) Then
				prop.ObjectName.Value = $"{attr.Description} {resource.Index + 1} CO2"
				prop.ObjectName.Save()
			End If

			prop = CType(CType(resource, BacnetSmartVueModuleResource).ModuleObjects.Elements(3), BacnetObjectAndAlarmParametersProperty)
			pattern = $"^{attr.Description} {"\d+"} Motion$"
			If Regex.IsMatch(prop.ObjectName.Value, pattern, RegexOptions.CultureInvariant Or RegexOptions.IgnoreCase) Then
				prop.ObjectName.Value = $"{attr.Description} {resource.Index + 1} Motion"
				prop.ObjectName.Save()
			End If

		End Sub


		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub


		''' <summary>
		''' BindingsXml is stored wrapped together with a per-index file path; Index 0 gives
		''' ComSensorBindings1.xml. All other properties use the base behaviour.
		''' </summary>
		Protected Overrides Sub SerializeProperty(ByVal prop As [Shared].Properties.ObjectProperty, ByVal info As SerializationInfo)
			If prop Is BindingsXml Then
				info.AddValue(BindingsXml.Name, New OuterableObject($"Config\Bacnet\ComSensors\ComSensorBindings{Me.Index + 1}.xml", BindingsXml.GetSerializedValue(String.Empty)))
			Else
				MyBase.SerializeProperty(prop, info)
			End If
		End Sub

		''' <summary>
		''' ModuleObjects needs special handling because stored data may have the smaller layout
		''' without alarm parameters; ModelType gets a default when it is absent.
		''' </summary>
		Protected Overrides Sub DeserializeProperty(ByVal prop As [Shared].Properties.ObjectProperty, ByVal info As SerializationInfo)
			If (prop Is Me.ModuleObjects) Then
				'Deserialize module objects
				Dim binary As String = String.Empty

				If (SerializationTools.TryGetElementInSerializationInfo(info, prop.Name, binary)) Then
					' Stored data shorter than the current BinarySize is read as an array of
					' parameters without alarm data. Its fields are copied one by one into the
					' current elements, so their alarm parameters keep their initialized values.
					If (Convert.FromBase64String(binary).Length < Me.ModuleObjects.BinarySize) Then
						Dim arrayParams = New ArrayProperty(Of BacnetObjectParametersProperty)(Me, "ModuleObjectsWithoutAlarms", ModuleObjects.Elements.Count)
						arrayParams.SetSerializedValue(binary)
						For i As Integer = 0 To ModuleObjects.Elements.Count - 1
							Dim objWithAlarmParam = CType(arrayParams.Elements(i), BacnetObjectParametersProperty)
							Dim objParam = CType(ModuleObjects.Elements(i), BacnetObjectAndAlarmParametersProperty)
							objParam.ObjectName.Value = objWithAlarmParam.ObjectName.Value
							objParam.ObjectUnit.Value = objWithAlarmParam.ObjectUnit.Value
							objParam.CovPeriod.Value = objWithAlarmParam.CovPeriod.Value
							objParam.CovMinSendTime.Value = objWithAlarmParam.CovMinSendTime.Value
							objParam.CovIncrement.Value = objWithAlarmParam.CovIncrement.Value
							objParam.ObjectType.Value = objWithAlarmParam.ObjectType.Value
							objParam.Visible.Value = objWithAlarmParam.Visible.Value
						Next
					Else
						' Full-size data is restored by the base class as is.
						MyBase.DeserializeProperty(prop, info)
					End If

					' The recomputed values replace the Visible and ObjectType values just
					' restored, so the stored ones do not survive loading.
					Me.SetInputObjectTypeAndVisibilities()
				End If
				' CO2
				Dim oAndAprop As BacnetObjectAndAlarmParametersProperty = CType(Me.ModuleObjects.Elements(2), BacnetObjectAndAlarmParametersProperty)
				' Motion
				Dim propMotion As BacnetObjectAndAlarmParametersProperty = CType(Me.ModuleObjects.Elements(3), BacnetObjectAndAlarmParametersProperty)

				' The default-name fill-in below runs even when no ModuleObjects entry was found,
				' so the CO2 and Motion objects always end up with a name.
				Dim myDesc As DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)

				' An empty CO2 name gets the default name, and its unit is reset to parts per
				' million at the same time.
				If (String.IsNullOrEmpty(oAndAprop.ObjectName.Value)) Then
					oAndAprop.ObjectName.Value = $"{myDesc.Description} {Index + 1} CO2"
					oAndAprop.ObjectUnit.Value = EngineeringUnits.PartsPerMillion
				End If

				If (String.IsNullOrEmpty(propMotion.ObjectName.Value)) Then
					propMotion.ObjectName.Value = $"{myDesc.Description} {Index + 1} Motion"
				End If

			Else
				' When the stored info has no ModelType entry, the serialized value 7 is applied
				' instead of keeping the initialized value.
				If (prop Is Me.ModelType) Then
					Dim value = String.Empty
					If (SerializationTools.TryGetElementInSerializationInfo(info, prop.Name, value)) Then
						CType(prop, ResourceProperty).SetSerializedValue(value)
					Else
						CType(prop, ResourceProperty).SetSerializedValue(CStr(7))
					End If
				Else
					MyBase.DeserializeProperty(prop, info)
				End If
			End If
		End Sub

		''' <summary>
		''' Initialize the properties that are saved in the resource info file.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			' The base properties are created first so the resource's own properties are appended
			' after them.
			MyBase.InitializeProperties()

			Me.Properties.Add(New ScalarProperty(Me, "ModelType", ScalarPropertyType.UnsignedInteger8Bits))

			Me.Properties.Add(New ScalarProperty(Me, "MacAddress", ScalarPropertyType.UnsignedInteger8Bits))

			Me.Properties.Add(New ArrayProperty(Of BacnetObjectAndAlarmParametersProperty)(Me, "ModuleObjects", 4))

			' Must follow the ModuleObjects line, since its length is read from
			' ModuleObjects.Elements.Count (4), which keeps one flag per module object.
			Me.Properties.Add(New ArrayProperty(Of BooleanProperty)(Me, "ModuleAlarmsEnable", ModuleObjects.Elements.Count))

			Me.Properties.Add(New StringProperty(Me, "BindingsXml"))

			For Each module_obj As BacnetObjectAndAlarmParametersProperty In Me.ModuleObjects.Elements
				' Each object's alarm parameters are tied to the "Alarms" requirement, the same
				' requirement checked before alarm data is validated or written.
				module_obj.AlarmParameters.Requirements.Add("Alarms")
			Next

			Dim attr = CType(GetType(BacnetSmartVueModuleResource).GetCustomAttributes(GetType(DescriptionAttribute), False)(0), DescriptionAttribute)

			' With Index 0 the defaults are "ComSensor 1 Temp", "ComSensor 1 Humid", "ComSensor 1
			' CO2" and "ComSensor 1 Motion". The temperature unit is set later in
			' InternalSetupResource from the project's measurement system.
			CType(Me.ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty).ObjectName.Value = $"{attr.Description} {Index + 1} Temp"
			CType(Me.ModuleObjects.Elements(1), BacnetObjectAndAlarmParametersProperty).ObjectName.Value = $"{attr.Description} {Index + 1} Humid"
			CType(Me.ModuleObjects.Elements(1), BacnetObjectAndAlarmParametersProperty).ObjectUnit.Value = EngineeringUnits.PercentRelativeHumidity
			CType(Me.ModuleObjects.Elements(2), BacnetObjectAndAlarmParametersProperty).ObjectName.Value = $"{attr.Description} {Index + 1} CO2"
			CType(Me.ModuleObjects.Elements(2), BacnetObjectAndAlarmParametersProperty).ObjectUnit.Value = EngineeringUnits.PartsPerMillion
			CType(Me.ModuleObjects.Elements(3), BacnetObjectAndAlarmParametersProperty).ObjectName.Value = $"{attr.Description} {Index + 1} Motion"

			' An Index of -1 gets MAC 255; otherwise the MAC is Index + 1, so Index 0 gives 1.
			If (Index = -1) Then
				MacAddress.Value = 255
			Else
				MacAddress.Value = Index + 1
			End If

			Me.ModelType.ResourceDrivenUserTrigger = True
			' ModelType, BindingsXml and ModuleAlarmsEnable are excluded from the binary stream;
			' the alarm flags reach the device only through the notification class rewrite in
			' WriteDataPropertyToStream.
			Me.ModelType.IncludeInBinaryStream = False

			' MacAddress is not serialized, so loaded resources recompute it from Index in
			' InternalSetupResource.
			Me.MacAddress.KeepDefaultOnClone = True
			Me.MacAddress.CanBeSerialized = False

			Me.BindingsXml.Encoding = CharacterEncoding.UTF8
			Me.BindingsXml.IncludeInBinaryStream = False

			Me.ModuleAlarmsEnable.IncludeInBinaryStream = False
			Me.SetInputObjectTypeAndVisibilities()
			Me.Save()
		End Sub

		''' <summary>
		''' Set all the objects type without changing the obejct names
		''' </summary>
		Private Sub SetInputObjectTypeAndVisibilities()
			' The module has objects for the first input types only, SpaceTemp to Motion.
			For Each inputType As SmartVueInputType In [Enum].GetValues(GetType(SmartVueInputType)).Cast(Of SmartVueInputType)().Take(Me.ModuleObjects.Elements.Count)
				Dim objectParams = CType(Me.ModuleObjects.Elements(CInt(inputType)), BacnetObjectAndAlarmParametersProperty)
				objectParams.Visible.Value = (Me.SupportsInputType(inputType) AndAlso Me.Index >= 0)
				objectParams.ObjectType.Value = If(objectParams.Visible.Value, If(inputType = SmartVueInputType.Motion, 1, 0), &HFF)
			Next
			Me.ModuleObjects.Save()
		End Sub

		''' <summary>
		''' Setup the resource data post-creation or post-load.
		''' </summary>
		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()

			Dim scene = CType(Me.ResourceManager.CreateNextResource(GetType(SmartVueResource), Nothing), SmartVueResource)
			Me.ResourceManager.AddRelation(Me, scene, ResourceRelationshipType.Association)
			If (Config IsNot Nothing) Then
				m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, Config.SceneManager)
			End If

			If (IsNew) Then
				' Only new resources get the temperature unit from the project's measurement
				' system: Celsius for metric, Fahrenheit otherwise.
				CType(Me.ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty).ObjectUnit.Value = IIf(Me.Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
				Me.Save()
			Else
				' Loaded resources recompute the MAC from Index, since MacAddress is never
				' serialized.
				MacAddress.Value = Me.Index + 1
				MacAddress.Save()
			End If
		End Sub

		Protected Overrides Sub OnSuccessfulConfigurationWrite(ByVal platform As Platforms.Platform)
			Me.RefreshDeviceObjectListUponConfigurationWrite(platform)
		End Sub

		''' <summary>
		''' The list is cleaned against the resource manager before being written, so BindingsXml
		''' always mirrors the cleaned list after a save.
		''' </summary>
		Protected Overrides Sub InternalSave()
			MyBase.InternalSave()
			If (RegisterBindings IsNot Nothing) Then
				SmartVueBindingInfoObjectHelper.CleanRegisterBindingsInfo(RegisterBindings, Me.ResourceManager)
				BindingsXml.Value = SmartVueBindingInfoObjectHelper.SaveRegisterBindingsToXml(RegisterBindings)
				BindingsXml.Save()
			End If
		End Sub

		''' <summary>
		''' Returns the configuration data.
		''' </summary>
		Public Overrides Function GetConfigurationData() As IResourceConfigurationData
			' Recomputed first so the data sent reflects the current ModelType and Index even
			' without a prior change event.
			Me.SetInputObjectTypeAndVisibilities()
			Return MyBase.GetConfigurationData()
		End Function


		''' <summary>
		''' Checks run in order: platform type, base validation, MAC uniqueness (critical),
		''' associated configuration, then binding compilation. The first failure throws.
		''' </summary>
		Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
			If Not TypeOf platform Is BacnetPlatform Then
				Throw New InvalidConfigurationException("The SmartVue object used is not supported by the current device.")
			End If

			MyBase.ValidateConfiguration(platform)

			If (Me.IsMacAddressAlreadyInUse()) Then
				Throw New InvalidConfigurationException($"More than one ComSensor share the same {Me.MacAddress.DisplayName}.", Nothing, ErrorSeverity.Critical)
			End If

			Me.Config.ValidateConfiguration(platform)

			Dim output As New BacnetSmartVueCompilationOutput()
			Me.CompileRegisterBindings(output)

			'generate an exception when the compilation has been failed
			If output.CompilationFailed Then
				' The message is pluralised by count: 1 gives "1 error", 3 gives "3 errors".
				Throw New InvalidConfigurationException($"There are {output.NumberOfFatalErrors} error{IIf(output.NumberOfFatalErrors = 1, String.Empty, "s")} in the ComSensor which prevent the configuration from being sent to the device.")
			End If
		End Sub

		''' <summary>
		''' Returns True when any other module resource (compared by reference) has the same
		''' MacAddress. Two resources with Index 0 and 1 get MACs 1 and 2 and do not clash. The
		''' ordering by MAC does not change whether a match is found.
		''' </summary>
		Public Function IsMacAddressAlreadyInUse() As Boolean
			Dim otherDevices As List(Of BacnetSmartVueModuleResource) = Me.ResourceManager.GetResources(Of BacnetSmartVueModuleResource)(True).FindAll(
			Function(res As BacnetSmartVueModuleResource)
				Return Not res Is Me
			End Function)

			Return otherDevices.OrderBy(Function(res As BacnetSmartVueModuleResource)
											Return CInt(res.MacAddress.Value)
										End Function).FirstOrDefault(Function(otherDevice As BacnetSmartVueModuleResource)
																		Return otherDevice.MacAddress.Value = Me.MacAddress.Value
																	End Function) IsNot Nothing
		End Function

		''' <summary>
		''' Try to compile all register bindings in this SmartVue resource
		''' </summary>
		Public Sub CompileRegisterBindings(output As SmartVueCompilationOutput)
			' Nothing entries are skipped. A binding whose object identifier no longer resolves to
			' a resource name is reported as critical, unless its numeric identifier equals
			' UInteger.MaxValue.
			For Each registerBinding In m_RegisterBindings
				If (registerBinding IsNot Nothing) Then
					registerBinding.GetResourceFromObjectIdentifier(Me.ResourceManager)
					Dim resource_name = registerBinding.GetResourceNameFromObjectIdentifier(Me.ResourceManager)
					If String.IsNullOrEmpty(resource_name) AndAlso registerBinding.NumericObjectIdentifier.Value <> UInteger.MaxValue Then
						output.AddError("The BACnet object is no longer available.", ErrorSeverity.Critical, CType(registerBinding.Register.Value, ISmartVueEntity))
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' Runs only where the platform supports alarms. For objects of type 0 whose low limit
		''' exceeds the high limit (low 30, high 20), Cancel is called on both limits; equal limits
		''' pass.
		''' </summary>
		Public Sub ValidateAlarmLimits()
			If (DevicePlatform.SupportsRequirement("Alarms")) Then
				'When device type is AI, validate LowLimit and HighLimit
				For Each moduleObject As BacnetObjectAndAlarmParametersProperty In ModuleObjects.Elements
					If (moduleObject.ObjectType.Value = 0 AndAlso moduleObject.AlarmParameters.LowLimit.Value > moduleObject.AlarmParameters.HighLimit.Value) Then
						moduleObject.AlarmParameters.LowLimit.Cancel()
						moduleObject.AlarmParameters.HighLimit.Cancel()
					End If
				Next
			End If
		End Sub

		Protected Overrides Sub WriteDataPropertyToStream(ByVal stream As MemoryStream, ByVal prop As ResourceProperty)
			Dim res_prop As ResourceProperty = prop

			' With alarm support, ModuleObjects is written through a copy built from its
			' little-endian binary data, so changes made for the device never touch the stored
			' configuration.
			If (DevicePlatform.SupportsRequirement("Alarms") AndAlso prop Is Me.ModuleObjects) Then
				Dim objectsCopy = New ArrayProperty(Of BacnetObjectAndAlarmParametersProperty)(Me, "ModuleObjectsCopy", ModuleObjects.Elements.Count)
				objectsCopy.SetBinaryData(prop.GetBinaryData([Shared].Tools.Endianness.LittleEndian), [Shared].Tools.Endianness.LittleEndian, True, False)
				For i As Integer = 0 To objectsCopy.Elements.Count - 1 Step 1
					' An object whose alarm flag is off gets notification class 255 in the copy;
					' ModuleAlarmsEnable entry i matches element i.
					If Not CType(ModuleAlarmsEnable.Elements(i), BooleanProperty).Value Then
						CType(objectsCopy.Elements(i), BacnetObjectAndAlarmParametersProperty).AlarmParameters.NotificationClassInstance.Value = 255
					End If

					' Visible is taken from the original element rather than from the binary copy.
					CType(objectsCopy.Elements(i), BacnetObjectAndAlarmParametersProperty).Visible.Value = CType(ModuleObjects.Elements(i), BacnetObjectAndAlarmParametersProperty).Visible.Value
				Next
				res_prop = objectsCopy
			End If

			MyBase.WriteDataPropertyToStream(stream, res_prop)
		End Sub

		Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
			' An edited BindingsXml reloads the list, and a new ModelType recomputes visibility
			' and object types, before the base handler runs.
			If e.Property Is Me.BindingsXml Then
				Me.UpdateRegisterBindings()
			ElseIf e.Property Is Me.ModelType Then
				SetInputObjectTypeAndVisibilities()
			End If
			MyBase.OnResourcePropertyChanged(e)
		End Sub

		''' <summary>
		''' Update List(Of SmartVueBindingInfo) for current ComSensor
		''' </summary>
		Friend Sub UpdateRegisterBindings()
			' When no associated configuration exists, the current list is left unchanged.
			If Config IsNot Nothing Then
				m_RegisterBindings = SmartVueBindingInfoObjectHelper.LoadRegisterBindingsFromXml(BindingsXml.Value, Config.SceneManager)
			End If
		End Sub

#Region "Measurement system"

		''' <summary>
		''' Change the reference temperature unit according to the measurement system.
		''' </summary>
		Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
			' Only the temperature object (element 0) follows the measurement system.
			' Resource-driven users are updated before that element is saved.
			MyBase.ChangeMeasurementSystem(newSystem)

			Dim unit = If(newSystem = MeasurementSystem.Metric, EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesFahrenheit)
			CType(Me.ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty).ObjectUnit.Value = unit
			Me.UpdateResourceDrivenUsers()
			CType(Me.ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty).Save()
		End Sub

#End Region

#Region "Helpens - get property/object linked to hardware input"

		''' <summary>
		''' return the object instance of a given input type
		''' </summary>
		Public Function GetObjectInstanceId(inputType As SmartVueInputType) As Integer
			' Index 0 with an input type whose value is 3 gives 5000 + 0 + 4 = 5004.
			Return (ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier) + (CInt(inputType) + 1))
		End Function

		''' <summary>
		''' return the object identifer of a given input type
		''' </summary>
		Public Function GetObjectIdentifier(inputType As SmartVueInputType) As ObjectIdentifier
			' Motion maps to a BinaryInput and every other input to an AnalogInput; the instance
			' id uses the same formula in both cases.
			Dim instanceId As Integer = Me.GetObjectInstanceId(inputType)
			Dim objType As ObjectType = If(inputType = SmartVueInputType.Motion, ObjectType.BinaryInput, ObjectType.AnalogInput)
			Return New ObjectIdentifier(objType, instanceId)
		End Function

		''' <summary>
		''' Get if the smartVue support an input type
		''' </summary>
		''' <param name="inputType">the input type to verify</param>
		Public Function SupportsInputType(inputType As SmartVueInputType) As Boolean
			' The numeric ModelType is turned into its SmartVueModelType member name, and that
			' field's SupportedSmartVueInputTypeAttribute entries are searched. A member without
			' such attributes supports no input.
			Dim modelTypeString As String = [Enum].GetName(GetType(SmartVueModelType), CInt(ModelType.Value))
			Dim fi = GetType(SmartVueModelType).GetField(modelTypeString)
			If fi.IsDefined(GetType(SupportedSmartVueInputTypeAttribute), False) Then
				For Each attr As SupportedSmartVueInputTypeAttribute In fi.GetCustomAttributes(GetType(SupportedSmartVueInputTypeAttribute), False)
					If attr.InputType = inputType Then
						Return True
					End If
				Next
			End If
			Return False
		End Function

#End Region

		Public Overrides Sub Delete()
			' The device deletion task is queued before the base delete, while Index and the
			' module properties are still in place.
			Me.DeleteDeviceResourceAsync(DevicePlatform)

			MyBase.Delete()

			Dim resources = Me.ResourceManager?.GetResources(Me.GetType())

			' Once no resource of this type remains, the associated configuration is reset.
			If resources Is Nothing OrElse resources.Count = 0 Then
				If Config IsNot Nothing Then
					Config.ResetConfiguration()
				End If
			End If
		End Sub

		''' <summary>
		''' Delete this resource from the device (the sent configuration is deleted)
		''' </summary>
		Public Overrides Function DeleteDeviceResourceAsync(platform As Platforms.Platform) As DeleteResourceTask
			Dim deleteTask As DeleteResourceTask = Nothing
			' Returns Nothing unless the platform is given, the resource is supported, a memory
			' map entry exists, the version is high enough (or this is a debug build) and the
			' entry's requirements are met.
			If platform IsNot Nothing AndAlso Me.IsResourceSupportedInDevice(Me) Then
				Dim device_config = CType(CType(platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
				Dim module_objects = CType(Me.ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty)
				Dim info = CType(Me.GetType().GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
				Dim entry = device_config.GetEntry(info.ComponentName)

				If (entry IsNot Nothing) AndAlso (Platforms.Platform.IsDebugVersion OrElse platform.DeviceVersion >= entry.MinimumVersion) AndAlso platform.SupportsRequirements(entry.Requirements) Then
					Dim displayName As String = $"Resource {Configuration.ResourceManager.GetResourceDisplayName(Me.GetType())} {Me.GetIndexToDisplay()}"
					' Offset = FileOffset + ElementLength * Index + ObjectType's offset in element
					' 0 + OffsetBefore. FileOffset 100, ElementLength 40, Index 2, type offset 4
					' and OffsetBefore 0 give 184.
					Dim offset As Integer = entry.FileOffset + (entry.ElementLength * Me.Index) + module_objects.ObjectType.GetMemoryOffset() + entry.OffsetBefore
					' One element's binary size and the element count are passed along with that
					' offset.
					deleteTask = New DeleteBacnetComSensorTask(displayName, platform, entry.FileId, offset, module_objects.BinarySize, ModuleObjects.Elements.Count, Me.GetType(), Me.Index)
					Me.Project.TaskManager.AddTask(deleteTask)
				End If
			End If

			Return deleteTask
		End Function

#Region "IBacnetAlarmEnableResolver implementation"
		Public Function ResolveEnabled(value As Object) As Boolean Implements IBacnetAlarmEnabledResolver.ResolveEnabled
			If value IsNot Nothing AndAlso TypeOf value Is [Shared].Properties.ObjectProperty Then
				Dim pptyOwner = CType(value, [Shared].Properties.ObjectProperty).Owner
				' The position of value inside its owning structure selects the ModuleAlarmsEnable
				' flag, so position 2 reads the third flag. Nothing, a non-property value, a
				' non-structure owner or a value the owner lacks all give False.
				Dim elementIndex As Integer = If(TypeOf pptyOwner Is StructureProperty, CType(pptyOwner, StructureProperty).Elements.IndexOf(CType(value, ResourceProperty)), -1)
				If (elementIndex >= 0) Then
					Return CBool(Me.ModuleAlarmsEnable.Elements(elementIndex).Value)
				End If
			End If
			Return False
		End Function
#End Region
		''' <summary>
		''' Raised when index has changed
		''' </summary>
		''' <param name="oldIndex">the old index</param>
		''' <param name="newIndex">the new index</param>
		Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
			MyBase.OnIndexChanged(oldIndex, newIndex)
			' Default-form object names are renumbered to the new index; custom names are kept.
			UpdateObjectNames(oldIndex, newIndex)
		End Sub

		Private Sub UpdateObjectNames(oldIndex As Integer, newIndex As Integer)
			Dim attr As DescriptionAttribute = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(DescriptionAttribute), False), DescriptionAttribute)

			UpdateObjectName(CType(Me.ModuleObjects.Elements(0), BacnetObjectAndAlarmParametersProperty), "Temp", attr.Description, oldIndex, newIndex)
			UpdateObjectName(CType(Me.ModuleObjects.Elements(1), BacnetObjectAndAlarmParametersProperty), "Humid", attr.Description, oldIndex, newIndex)
			UpdateObjectName(CType(Me.ModuleObjects.Elements(2), BacnetObjectAndAlarmParametersProperty), "CO2", attr.Description, oldIndex, newIndex)
			UpdateObjectName(CType(Me.ModuleObjects.Elements(3), BacnetObjectAndAlarmParametersProperty), "Motion", attr.Description, oldIndex, newIndex)
		End Sub

		''' <summary>
		''' The comparison is exact and case-sensitive, unlike the case-insensitive pattern CopyTo
		''' uses. Going from index 0 to index 2 turns "ComSensor 1 CO2" into "ComSensor 3 CO2",
		''' while "comsensor 1 CO2" stays as it is.
		''' </summary>
		Private Sub UpdateObjectName(ByVal prop As BacnetObjectAndAlarmParametersProperty, ByVal typename As String, ByVal description As String, ByVal oldindex As Integer, ByVal newindex As Integer)
			If (prop.ObjectName.Value.Equals($"{description} {oldindex + 1} {typename}")) Then
				prop.ObjectName.Value = $"{description} {newindex + 1} {typename}"
				prop.ObjectName.Save()
			End If
		End Sub
	End Class

End Namespace
