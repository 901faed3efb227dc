' Gives configurable resources a named collection of property objects, and manages them through
' the resource's lifecycle: commit and rollback, binary and XML serialization, copying to another
' resource, validation and configuring a device. Property change notifications arrive through the
' IObjectPropertyContainer Notify methods and are re-raised as container events; matching
' properties can also refresh resource-driven users. ManageRelationsFirst sets whether related
' resources are handled before or after this resource's own properties in Cancel, Save, device
' reads and device configuration. Validators stay off while a deserialization or a copy is in
' progress and are turned back on when it finishes. After a copy, the target may rename itself so
' its name does not clash with others of its kind.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Network.Data

Namespace Configuration
	<Serializable()>
	<ObjectXmlReader(GetType(AdvancedConfigurableResourceXmlReader))>
	<ObjectXmlWriter(GetType(AdvancedConfigurableResourceXmlWriter))>
	<ObjectJsonReader(GetType(AdvancedConfigurableResourceJsonReader))>
	<ObjectJsonWriter(GetType(AdvancedConfigurableResourceJsonWriter))>
	Public MustInherit Class AdvancedConfigurableResource
		Inherits ConfigurableResource
		Implements IObjectPropertyContainer
		Implements IPropertyValidationHandler
		Implements IWritableAware
		Implements IReadableAware
		Implements IChangeableMeasurementSystem
		Implements IWritableObject
		Implements IReadableObject

#Region " Fields  "

		<NonSerialized>
		Private WithEvents m_Properties As ObjectPropertyCollection(Of ObjectProperty)
		<NonSerialized>
		Private m_InDeserializationProcess As Boolean
		<NonSerialized>
		Private m_InCopy As Boolean
		<NonSerialized>
		Private m_PropertyValidatorsEnabled As Boolean
		<NonSerialized>
		Private m_PropertyValidatorsEnabledBeforeCopy As Boolean
		<NonSerialized>
		Private m_DeviceResourceName As String

#End Region

#Region " Properties "

		Private Property IObjectPropertyContainer_Name As String Implements IObjectPropertyContainer.Name
			Get
				Return Name
			End Get
			Set(value As String)
				Name = value
			End Set
		End Property

		Public ReadOnly Property Properties As ObjectPropertyCollection(Of ObjectProperty)
			Get
				Return m_Properties
			End Get
		End Property

		''' <summary>
		''' When True, relations are cancelled, saved, read and configured before this resource's
		''' own properties; when False, after them.
		''' </summary>
		Protected Overridable ReadOnly Property ManageRelationsFirst As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overridable Property PropertyValidatorsEnabled As Boolean Implements IPropertyValidationHandler.PropertyValidatorsEnabled
			Get
				Return m_PropertyValidatorsEnabled
			End Get
			Set(value As Boolean)
				m_PropertyValidatorsEnabled = value
			End Set
		End Property

		Protected ReadOnly Property InDeserializationProcess As Boolean
			Get
				Return m_InDeserializationProcess
			End Get
		End Property

		Protected ReadOnly Property InCopy As Boolean
			Get
				Return m_InCopy
			End Get
		End Property

#End Region

#Region " Events "

		Private Event IObjectPropertyContainer_PropertyValueChanging(sender As Object, e As PropertyValueChangingEventArgs) Implements IObjectPropertyContainer.PropertyValueChanging
		Public Event ResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
		Private Event IObjectPropertyContainer_PropertyChanged(sender As Object, e As PropertyValueChangedEventArgs) Implements IObjectPropertyContainer.PropertyChanged
		Private Event IObjectPropertyContainer_PropertyChangeCancelled(sender As Object, e As PropertyValueChangeCancelledEventArgs) Implements IObjectPropertyContainer.PropertyChangeCancelled

#End Region

#Region " New "

		Protected Sub New(index As Integer)
			MyBase.New(index)
			' The collection is created before InitializeProperties, because overrides of that
			' method add to it.
			m_Properties = New ObjectPropertyCollection(Of ObjectProperty)()
			InitializeProperties()
			m_PropertyValidatorsEnabled = True
			m_PropertyValidatorsEnabledBeforeCopy = True
		End Sub

		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
			' The deserialization context may come in the streaming context; failing that, the
			' injection monitor is asked for one.
			Dim deserializationStreamingContext As DeserializationStreamingContext = TryCast(context.Context, DeserializationStreamingContext)
			If deserializationStreamingContext Is Nothing Then
				DeserializationStreamingContextInjectionMonitor.TryGetDeserializationStreamingContext(deserializationStreamingContext)
			End If
			' With a context present, validators stay disabled until the registered callback fires
			' at the end of the whole deserialization process.
			If deserializationStreamingContext IsNot Nothing Then
				m_InDeserializationProcess = True
				deserializationStreamingContext.RegisterDeserializationProcessCompletedCallback(AddressOf OnDeserializationProcessCompleted)
			End If
			m_Properties = New ObjectPropertyCollection(Of ObjectProperty)()
			InitializeProperties()
			If Not m_InDeserializationProcess Then
				m_PropertyValidatorsEnabled = True
				m_PropertyValidatorsEnabledBeforeCopy = True
			End If
		End Sub

		Protected Overridable Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
			'Force Save for list type properties
			SaveListPropertiesAfterDeserialization()
			m_InDeserializationProcess = False
			m_PropertyValidatorsEnabled = True
			m_PropertyValidatorsEnabledBeforeCopy = True
		End Sub

		Private Sub SaveListPropertiesAfterDeserialization()
			'Force Save for list type properties
			For Each prop As ObjectProperty In Properties
				' Picks out properties whose value type implements IList.
				If GetType(IList).IsAssignableFrom(prop.ValueType) Then
					prop.Save()
				End If
			Next
		End Sub

		Protected Overridable Sub InitializeProperties()
		End Sub

		Protected Overrides Sub OnResourceManagerChanged(oldManager As ResourceManager, newManager As ResourceManager)
			' The device resource name may depend on the manager's platform, so the cached name is
			' cleared before the base class reacts.
			ForgetDeviceResourceName()
			MyBase.OnResourceManagerChanged(oldManager, newManager)
		End Sub

		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()
			ForgetDeviceResourceName()
		End Sub

#End Region

#Region " Cancel & Save "

		Public Overrides Sub Cancel() Implements IObjectPropertyContainer.Cancel
			' BeginUpdate/EndUpdate bracket the rollback, and the Finally block makes EndUpdate
			' run even if a property or relation cancel throws.
			BeginUpdate()
			Try
				If ManageRelationsFirst Then
					CancelRelations()
				End If
				InternalCancel()
				If Not ManageRelationsFirst Then
					CancelRelations()
				End If
			Finally
				EndUpdate()
			End Try
		End Sub

		Protected Overridable Sub InternalCancel()
			For Each prop As ObjectProperty In Properties
				prop.Cancel()
			Next
		End Sub

		Public Overrides Sub Save() Implements IObjectPropertyContainer.Save
			' While this resource or its project is still deserializing, only the property values
			' are committed; the lock and the relation saves are skipped.
			If Deserializing OrElse (Project IsNot Nothing AndAlso Project.InDeserializationProcess) Then
				For Each prop As ObjectProperty In Properties
					prop.Save()
				Next
			Else
				SyncLock SyncRoot
					If ManageRelationsFirst Then
						SaveRelations()
					End If
					InternalSave()
					If Not ManageRelationsFirst Then
						SaveRelations()
					End If
				End SyncLock
			End If
		End Sub

		Protected Overridable Sub InternalSave()
			For Each prop As ObjectProperty In Properties
				prop.Save()
			Next
		End Sub

		Public Overridable Function HasChanged() As Boolean Implements IObjectPropertyContainer.HasChanged
			For Each prop As ObjectProperty In Properties
				' Stops at the first changed property; a resource with no properties reports
				' False.
				If prop.HasChanged() Then Return True
			Next
			Return False
		End Function

#End Region

#Region " Configuration management "

		Public Overrides Sub ReadConfigurationFromDevice(platform As Platforms.Platform)
			' Relations are read before or after this resource depending on ManageRelationsFirst,
			' the same ordering used by Save and Cancel.
			If ManageRelationsFirst Then
				ReadConfigurationFromDeviceForRelations(platform)
			End If
			Dim data As IResourceConfigurationData = GetConfigurationDataFromDevice(platform)
			' saveAfter is passed as False, so the data assigned from the device is not committed
			' here.
			AssignConfigurationData(data, False)
			If Not ManageRelationsFirst Then
				ReadConfigurationFromDeviceForRelations(platform)
			End If
		End Sub

		Protected Overridable Function GetConfigurationDataFromDevice(platform As Platforms.Platform) As IResourceConfigurationData
			Return Nothing
		End Function

		Public Overridable Sub AssignConfigurationData(data As IResourceConfigurationData, saveAfter As Boolean)
			'To override and implement on specific resource level.
		End Sub

		Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
			SyncLock SyncRoot
				' Validation runs first, so an invalid configuration throws before anything is
				' written to the device or to relations.
				ValidateConfiguration(platform)
				If ManageRelationsFirst Then
					ConfigureDeviceForRelations(platform)
				End If
				' Data is written only to an online device, and only when GetConfigurationData
				' returns something; the base implementation returns Nothing, so nothing is
				' written unless a subclass overrides it.
				If platform.DeviceIsOnline Then
					Dim configData As IResourceConfigurationData = GetConfigurationData()
					If configData IsNot Nothing Then
						WriteConfigurationDataToDevice(platform, configData)
					End If
				End If
				If Not ManageRelationsFirst Then
					ConfigureDeviceForRelations(platform)
				End If
			End SyncLock
			' Save runs after the lock is released, so pending property values are committed once
			' configuration succeeds, whether or not the device was online.
			Save()
		End Sub

		Public Overridable Function ShouldConfigureDevice() As Boolean
			Return True
		End Function

		Protected Overridable Sub WriteConfigurationDataToDevice(platform As Platforms.Platform, data As IResourceConfigurationData)
		End Sub

		Protected Overridable Sub OnSuccessfulConfigurationWrite(platform As Platforms.Platform)
		End Sub

		''' <summary>
		''' Serialize data for configuration.
		''' </summary>
		''' <returns>Null to bypass default behavior. This implementation returns null.</returns>
		Public Overridable Function GetConfigurationData() As IResourceConfigurationData
			Return Nothing
		End Function

		Protected Overridable Sub ValidateDeviceRequirements(platform As Platforms.Platform)
			' Skipped when the platform has no requirement manager.
			If platform.DeviceRequirementManager IsNot Nothing Then
				platform.DeviceRequirementManager.ValidateRequirements(Me)
			End If
		End Sub

#End Region

#Region " Serialization "

		Protected Overrides Sub SetObjectData(info As SerializationInfo)
			MyBase.SetObjectData(info)
			For Each prop As ObjectProperty In Properties
				' The same filter is used when reading and writing, so the set of keys stored
				' matches the set expected.
				If Not ShouldSerializeProperty(prop) Then Continue For
				DeserializeProperty(prop, info)
			Next
		End Sub

		Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
			MyBase.GetObjectData(info, context)
			For Each prop As ObjectProperty In Properties
				If Not ShouldSerializeProperty(prop) Then Continue For
				SerializeProperty(prop, info)
			Next
		End Sub

		Protected Overridable Sub SerializeProperty(prop As ObjectProperty, info As SerializationInfo)
			prop.Serialize(info)
		End Sub

		Protected Overridable Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
			prop.Deserialize(info)
		End Sub

		Protected Overridable Function ShouldSerializeProperty(prop As ObjectProperty) As Boolean
			'Check if the property is serializable in its definition, serializable by default
			Dim serializableAttribute As SerializablePropertyAttribute = prop.GetAttribute(Of SerializablePropertyAttribute)(True)
			'Serializable by default if serializableAttribute is nothing
			Return (serializableAttribute Is Nothing OrElse serializableAttribute.Serializable)
		End Function

#End Region

#Region " Copy "

		Public Overrides Sub CopyTo(resource As ConfigurableResource)
			' Copying to a resource that is not an AdvancedConfigurableResource, or to itself,
			' does nothing.
			If TypeOf resource Is AdvancedConfigurableResource AndAlso resource IsNot Me Then
				Dim target As AdvancedConfigurableResource = DirectCast(resource, AdvancedConfigurableResource)
				target.BeginUpdate()
				Try
					' The target's validator setting is read before BeginCopyFrom turns it off, so
					' validation after the copy happens only if it was on beforehand.
					Dim appendToTargetWasValidatingProperty As Boolean = target.PropertyValidatorsEnabled
					target.BeginCopyFrom(Me)
					SyncLock resource.SyncRoot
						For Each property1 As ObjectProperty In Properties
							' Properties marked with NetworkAccessAttribute are never copied.
							If property1.GetAttribute(Of NetworkAccessAttribute)() Is Nothing Then

								Dim targetProperty As ObjectProperty = target.Properties(property1.Name)
								' A value is copied only when the target has a property of the
								' same name and the same runtime type, that property is writable,
								' and it is not marked to keep its default on clone; each copied
								' value is committed right away.
								If targetProperty IsNot Nothing AndAlso Not targetProperty.IsReadOnly AndAlso Not targetProperty.KeepDefaultOnClone AndAlso targetProperty.GetType() Is property1.GetType() Then
									property1.CopyTo(targetProperty)
									targetProperty.Save()
								End If
							End If
						Next
					End SyncLock
					If appendToTargetWasValidatingProperty Then target.ValidateProperties()
				Catch ex As Exception
					' On failure, uncommitted target values are rolled back and the exception is
					' rethrown; the Finally block still ends the copy and the update.
					target.Cancel()
					Throw
				Finally
					target.EndCopyFrom(Me)
					target.EndUpdate()
				End Try
				' Related resources are copied only after the target's own properties have copied
				' successfully.
				CopyRelationsTo(resource)
			End If
		End Sub

		Protected Overridable Sub BeginCopyFrom(source As AdvancedConfigurableResource)
			m_InCopy = True
			m_PropertyValidatorsEnabledBeforeCopy = m_PropertyValidatorsEnabled
			m_PropertyValidatorsEnabled = False
		End Sub

		Protected Overridable Sub EndCopyFrom(source As AdvancedConfigurableResource)
			Try
				' During deserialization neither the validator setting is restored nor the name
				' changed; the Finally block still clears the copy flag.
				If InDeserializationProcess Then Return
				m_PropertyValidatorsEnabled = m_PropertyValidatorsEnabledBeforeCopy
				PerformAutomaticNaming()
			Finally
				m_InCopy = False
			End Try
		End Sub

		Protected Overridable Sub PerformAutomaticNaming()
			' Without a resource manager there is nothing to compare against, so the name stays as
			' it is.
			If ResourceManager Is Nothing Then Return
			Dim resourceNameBase As String = Name
			Dim index As Integer = 0
			Dim indexStartPos As Integer = Name.Length + 1
			Dim resourceNameLeft As String = Name
			Dim resourceNameRight = String.Empty
			' Scanning right to left, Index takes the last run of digits in the name, Right takes
			' the non-digits after it, and Left takes everything before it. For "Pump 12" that
			' gives Left "Pump ", Index 12 and Right "".
			Dim m As Match = Regex.Match(Name, "(?<Left>.*)(?<Index>\d+)(?<Right>[^\d]*)", RegexOptions.RightToLeft)
			If m.Success Then
				index = CInt(m.Groups("Index").Value)
				indexStartPos = m.Groups("Index").Index
				resourceNameBase = resourceNameBase.Remove(indexStartPos, m.Groups("Index").Length)
				resourceNameLeft = m.Groups("Left").Value
				resourceNameRight = m.Groups("Right").Value
			Else
				' For a name with no digits, such as "Valve", the base becomes "Valve " and the
				' insert position is one past the old length, so a number lands after the added
				' space, giving "Valve 1".
				resourceNameBase &= " "
			End If

			Dim sameResourceNames As List(Of ResourceUsageInfo) = GetAutomaticNamingExistingResources()

			Dim closestIndexes As New List(Of Integer)()
			Dim existingIndexes As New Dictionary(Of Integer, Object)()
			For Each existingResource As ResourceUsageInfo In sameResourceNames
				If existingResource Is Me Then Continue For
				' Another resource counts as numbered when its name is Left, optional spaces,
				' digits, optional spaces, then Right. A resource with exactly this name and no
				' number counts as index 0.
				m = Regex.Match(existingResource.Name, "^(?<Left>(" & Regex.Escape(resourceNameLeft) & "))\s*(?<Index>\d+)\s*(?<Right>(" & Regex.Escape(resourceNameRight) & "))$", RegexOptions.RightToLeft)
				If m.Success Then
					' The dictionary keeps each index only once in the sorted list, so the step-up
					' loop below sees a clean ascending run.
					If Not existingIndexes.ContainsKey(CInt(m.Groups("Index").Value)) Then
						closestIndexes.Add(CInt(m.Groups("Index").Value))
						existingIndexes.Add(CInt(m.Groups("Index").Value), Nothing)
					End If
				ElseIf existingResource.Name = Name Then
					closestIndexes.Add(0)
				End If
			Next
			closestIndexes.Sort()
			' The name changes only if the current index is already taken. Example: name "Pump 3"
			' with others "Pump 3", "Pump 4" and "Pump 6" gives the list [3,4,6]; the index climbs
			' 3→4→5, stops at 6, and the name becomes "Pump 5".
			Dim currentIndexInsertPos As Integer = closestIndexes.IndexOf(index)
			If currentIndexInsertPos <> -1 Then
				For i As Integer = currentIndexInsertPos To closestIndexes.Count - 1
					If closestIndexes(i) <> index Then Exit For
					index += 1
				Next
				Name = resourceNameBase.Insert(indexStartPos, CStr(index))
			End If
		End Sub

		Protected Overridable Function GetAutomaticNamingSearchType() As Type
			' By default only resources of exactly this runtime type are checked for name clashes.
			Return Me.GetType
		End Function

		Protected Overridable Function GetAutomaticNamingExistingResources() As List(Of ResourceUsageInfo)
			Return Me.ResourceManager.GetResources(GetAutomaticNamingSearchType, True)
		End Function

		Protected Overridable Sub CopyRelationsTo(resource As ConfigurableResource)
			For Each relation As ResourceRelationship In GetRelationsAsSource()
				' The matching related resource on the target is found by the related resource's
				' type and index; relations with no counterpart are skipped.
				Dim targetToResource As ConfigurableResource = GetTargetResourceForRelationCopy(relation, resource)
				If targetToResource IsNot Nothing Then
					CType(relation.ToResource, ConfigurableResource).CopyTo(targetToResource)
				End If
			Next
		End Sub

		Protected Overridable Function GetTargetResourceForRelationCopy(sourceRelation As ResourceRelationship, targetOwnerResource As ResourceUsageInfo) As ConfigurableResource
			If Not TypeOf sourceRelation.ToResource Is ConfigurableResource Then Return Nothing
			' The target owner is asked for its relation to a resource of the same type and index
			' as the source's related resource.
			Dim targetRelation As ResourceRelationship = targetOwnerResource.GetRelationsAsSource(sourceRelation.ToResource.GetType(), sourceRelation.ToResource.Index)
			If targetRelation IsNot Nothing Then
				Return CType(targetRelation.ToResource, ConfigurableResource)
			Else
				Return Nothing
			End If
		End Function

#End Region

#Region " Resource property changed "

		Private Sub OnResourcePropertyChanged(sender As Object, e As PropertyValueChangedEventArgs)
			' Raises the resource-level event, then the general property-changed notification,
			' both carrying the old and new values.
			OnResourcePropertyChanged(New ResourcePropertyChangedEventArgs(Me, e.Property, e, e.OldValue, e.NewValue))
			OnPropertyChanged(New PropertyChangedEventArgs(sender, DirectCast(sender, ObjectProperty).Name, e.OldValue, e.NewValue))
			'notify drive ResourceDrivenUser
			Dim changedProp As PropertyValueChangedEventArgs = Nothing
			' A change triggers a refresh of resource-driven users when the changed property, or
			' else the property of the root event it came from, carries
			' ResourceDrivenUserTriggerAttribute.
			If e.Property.HasAttribute(Of ResourceDrivenUserTriggerAttribute)(True, True) Then
				changedProp = e
			ElseIf e.RootEvent IsNot e AndAlso e.RootEvent.Property.HasAttribute(Of ResourceDrivenUserTriggerAttribute)(True, True) Then
				changedProp = e.RootEvent
			End If
			' If the attribute asks for EnsureValueHasChanged, users are refreshed only when the
			' value really differs; otherwise any notification refreshes them.
			If changedProp IsNot Nothing AndAlso (Not changedProp.Property.GetAttribute(Of ResourceDrivenUserTriggerAttribute)(True).EnsureValueHasChanged OrElse changedProp.ValueChanged) Then
				UpdateResourceDrivenUsers()
			End If
		End Sub

		'this function raise an event to all listener
		Protected Overridable Sub OnPropertyValueChanging(e As PropertyValueChangingEventArgs)
			RaiseEvent IObjectPropertyContainer_PropertyValueChanging(Me, e)
		End Sub

		Protected Overridable Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
			' While events are suspended, neither the resource event nor the container event is
			' raised.
			If EventsSuspended Then Return
			RaiseEvent ResourcePropertyChanged(Me, e)
			RaiseEvent IObjectPropertyContainer_PropertyChanged(Me, New PropertyValueChangedEventArgs(e.Property, e, e.OldValue, e.NewValue))
		End Sub

		Protected Overridable Sub OnPropertyChangeCancelled(e As PropertyValueChangeCancelledEventArgs)
			RaiseEvent IObjectPropertyContainer_PropertyChangeCancelled(Me, e)
		End Sub

#End Region

#Region "IChangeableMeasurementSystem"

		Protected Overrides Sub OnMeasurementSystemChanged(newSystem As MeasurementSystem)
			MyBase.OnMeasurementSystemChanged(newSystem)
			' Measurement-system changes also reach the properties and owned related resources
			' through ChangeMeasurementSystem.
			Me.ChangeMeasurementSystem(newSystem)
		End Sub

		Public Overridable Sub ChangeMeasurementSystem(newSystem As MeasurementSystem) Implements IChangeableMeasurementSystem.ChangeMeasurementSystem
			For Each prop As ObjectProperty In Me.Properties
				Dim resourceProperty = TryCast(prop, IChangeableMeasurementSystem)
				If resourceProperty IsNot Nothing Then resourceProperty.ChangeMeasurementSystem(newSystem)
			Next

			' Walks down only ownership relations, so each owned AdvancedConfigurableResource
			' converts its own properties and, in turn, its owned resources.
			For Each relation In GetRelationsAsSource()
				If relation.IsOwnershipRelation AndAlso TypeOf relation.ToResource Is AdvancedConfigurableResource Then CType(relation.ToResource, AdvancedConfigurableResource).ChangeMeasurementSystem(newSystem)
			Next
		End Sub

#End Region

		Private ReadOnly Property IObjectPropertyContainer_Properties As ObjectPropertyCollection(Of ObjectProperty) Implements IObjectPropertyContainer.Properties
			Get
				' Returns a new collection holding the same property objects, so callers adding or
				' removing entries do not change the internal collection.
				Dim propertiesCopy As ObjectPropertyCollection(Of ObjectProperty) = New ObjectPropertyCollection(Of ObjectProperty)()
				For Each prop As ObjectProperty In Properties
					propertiesCopy.Add(prop)
				Next
				Return propertiesCopy
			End Get
		End Property

		Private Function IObjectPropertyContainer_GetPropertyName(prop As ObjectProperty) As String Implements IObjectPropertyContainer.GetPropertyName
			Return prop.Name
		End Function

		Private ReadOnly Property IObjectPropertyContainer_HasChildren As Boolean Implements IObjectPropertyContainer.HasChildren
			Get
				Return True
			End Get
		End Property

		Private Function IObjectPropertyContainer_GetPropertyFromPath(path As String) As ObjectProperty Implements IObjectPropertyContainer.GetPropertyFromPath
			' A path such as "Motor.Speed" is split into "Motor" and "Speed". The first segment is
			' matched against property names ignoring case, and the rest is handed to that
			' property's GetPropertyFromPath. An empty path, or one made only of dots, returns
			' Nothing.
			Dim pathItems As String() = path.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
			If pathItems.Length = 0 Then Return Nothing
			For Each prop In Properties
				' If two properties share a name, the first one in collection order wins.
				If String.Equals(IObjectPropertyContainer_GetPropertyName(prop), pathItems(0), StringComparison.InvariantCultureIgnoreCase) Then
					If pathItems.Length = 1 Then
						Return prop
					Else
						Return prop.GetPropertyFromPath(String.Join(".", pathItems, 1, pathItems.Length - 1))
					End If
				End If
			Next
			Return Nothing
		End Function

		Protected Overridable Sub NotifyPropertyValueChanging(prop As ObjectProperty, changeEvent As PropertyValueChangingEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChanging
			Dim ownedChangeEvent As PropertyValueChangingEventArgs = Nothing
			' When the caller passes no event, one is built with the current value as both old and
			' new value.
			If changeEvent Is Nothing Then
				ownedChangeEvent = New PropertyValueChangingEventArgs(prop, prop.Value, prop.Value)
				changeEvent = ownedChangeEvent
			End If
			OnPropertyValueChanging(changeEvent)
			' A cancelled-change event is raised here only for an event created in this method,
			' not for one passed in by the caller.
			If ownedChangeEvent IsNot Nothing AndAlso ownedChangeEvent.Cancel Then OnPropertyChangeCancelled(New PropertyValueChangeCancelledEventArgs(prop, prop.Value, prop.Value))
		End Sub

		Protected Overridable Sub NotifyPropertyValueChanged(prop As ObjectProperty, changeEvent As PropertyValueChangedEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChanged
			If changeEvent Is Nothing Then changeEvent = New PropertyValueChangedEventArgs(prop, prop.Value, prop.Value)
			' Both caller-supplied and synthesized events are routed through the private handler,
			' which also drives the resource-driven user refresh.
			OnResourcePropertyChanged(prop, changeEvent)
		End Sub

		Protected Overridable Sub NotifyPropertyValueChangeCancelled(prop As ObjectProperty, changeEvent As PropertyValueChangeCancelledEventArgs) Implements IObjectPropertyContainer.NotifyPropertyValueChangeCancelled
			If changeEvent Is Nothing Then changeEvent = New PropertyValueChangeCancelledEventArgs(prop, prop.Value, prop.Value)
			OnPropertyChangeCancelled(changeEvent)
		End Sub

#Region " GetDeviceResourceName "

		Public Function GetDeviceResourceName() As String
			' The field is read once into a local, so the emptiness check and the return use the
			' same value. A Nothing or empty result is never reused and is recomputed on the next
			' call.
			Dim name As String = m_DeviceResourceName 'ThreadSafe code
			If Not String.IsNullOrEmpty(name) Then Return name
			name = InternalGetDeviceResourceName()
			m_DeviceResourceName = name
			Return name
		End Function

		Protected Sub ForgetDeviceResourceName()
			m_DeviceResourceName = Nothing
		End Sub

		Protected Overridable Function InternalGetDeviceResourceName() As String
			Return GetResourceTypeDeviceResourceName(Me.GetType(), DevicePlatform)
		End Function

		Public Shared Function GetResourceTypeDeviceResourceName(resourceType As Type, platform As Platforms.Platform) As String
			' Only platforms that support device templates, together with resource types carrying
			' ResourceConfigurationInfoAttribute, can give a template-specific name. In every
			' other case, including when the template has no component with that name, the type's
			' own name is returned.
			If TypeOf platform Is Platforms.Common.DeviceTemplates.ISupportsDeviceTemplate AndAlso resourceType.IsDefined(GetType(Common.ResourceConfigurationInfoAttribute), True) Then
				Dim configInfo As Common.ResourceConfigurationInfoAttribute = CType(resourceType.GetCustomAttributes(GetType(Common.ResourceConfigurationInfoAttribute), True)(0), Common.ResourceConfigurationInfoAttribute)
				Dim deviceOfView As Platforms.Common.DeviceTemplates.ISupportsDeviceTemplate = TryCast(platform, Platforms.Common.DeviceTemplates.ISupportsDeviceTemplate)
				Dim component As Platforms.Common.DeviceTemplates.DeviceTemplateComponent = deviceOfView.DeviceTemplate.GetComponent(configInfo.ComponentName)
				If component Is Nothing Then
					Return resourceType.Name
				Else
					Return component.DeviceResourceName
				End If
			Else
				Return resourceType.Name
			End If
		End Function

#End Region

#Region " Xml "

		Public Function ToXml() As String Implements IObjectPropertyContainer.ToXml
			' Reading and writing XML go through ObjectXmlHelper, which uses the reader and writer
			' types named in the class attributes.
			Return ObjectXmlHelper.WriteToXml(Me)
		End Function

		Public Function ToXml(nameResolver As XmlTypeNameResolver) As String Implements IObjectPropertyContainer.ToXml
			Return ObjectXmlHelper.WriteToXml(Me, nameResolver)
		End Function

		Public Function WriteToXmlNode(parentNode As System.Xml.XmlNode) As System.Xml.XmlNode Implements IObjectPropertyContainer.WriteToXmlNode
			Return ObjectXmlHelper.WriteToXmlNode(Me, parentNode)
		End Function

		Public Function WriteToXmlNode(parentNode As System.Xml.XmlNode, createContainerNode As Boolean) As System.Xml.XmlNode Implements IObjectPropertyContainer.WriteToXmlNode
			Return ObjectXmlHelper.WriteToXmlNode(Me, parentNode, createContainerNode)
		End Function

		Public Sub ReadFromXml(xmlText As String) Implements IObjectPropertyContainer.ReadFromXml
			ObjectXmlHelper.ReadFromXml(Me, xmlText)
		End Sub

		Public Sub ReadFromXml(xmlText As String, nameResolver As XmlTypeNameResolver) Implements IObjectPropertyContainer.ReadFromXml
			ObjectXmlHelper.ReadFromXml(Me, xmlText, nameResolver)
		End Sub

		Public Sub ReadFromXmlNode(parentNode As System.Xml.XmlNode) Implements IObjectPropertyContainer.ReadFromXmlNode
			ObjectXmlHelper.ReadFromXmlNode(Me, parentNode)
		End Sub

		Public Sub ReadFromXmlNode(parentNode As System.Xml.XmlNode, inContainerNode As Boolean) Implements IObjectPropertyContainer.ReadFromXmlNode
			ObjectXmlHelper.ReadFromXmlNode(Me, parentNode, inContainerNode)
		End Sub

#End Region

#Region " Property validation "

		Public Overridable Sub ValidateProperties() Implements IObjectPropertyContainer.ValidateProperties
			For Each prop As ObjectProperty In Properties
				' Read-only properties are not validated.
				If prop.IsReadOnly Then
					Continue For
				End If
				Try
					ValidateProperty(prop)
				Catch ex As Exception
					' The first failing property stops validation. Its error is wrapped with the
					' resource name and the property's display name, and the original exception is
					' kept as the inner exception.
					Throw New InvalidConfigurationException((String.Format("Invalid configuration of {0} {1} property: {2}", Name, prop.DisplayName, ex.Message)), ex)
				End Try
			Next
		End Sub

		Public Overridable Sub ValidateProperty(prop As ObjectProperty)
			' Properties marked with NetworkAccessAttribute are exempt from validation, matching
			' their exclusion from copying.
			If prop.GetAttribute(Of NetworkAccessAttribute)() IsNot Nothing Then Return
			prop.Validate()
		End Sub

#End Region

#Region " IReadableAware "

		Protected Overridable Sub NotifyBeginRead(reader As ObjectReader) Implements IReadableAware.NotifyBeginRead
		End Sub

		Protected Overridable Sub NotifyEndRead(reader As ObjectReader) Implements IReadableAware.NotifyEndRead
		End Sub

#End Region

#Region " IWritableAware "

		Protected Overridable Sub NotifyBeginWrite(writer As ObjectWriter) Implements IWritableAware.NotifyBeginWrite
		End Sub

		Protected Overridable Sub NotifyEndWrite(writer As ObjectWriter) Implements IWritableAware.NotifyEndWrite
		End Sub

#End Region

	End Class
End Namespace
