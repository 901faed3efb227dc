' Models one hardware output of a BACnet device as a configurable resource whose settings live in
' a named property collection built by InitializeProperties. The selected signal type drives most
' behaviour: it picks the BACnet object type and identifier, resets range and unit defaults when
' it changes, and decides whether the resource format becomes a boolean or an engineering-units
' format on save and on property changes. Index arithmetic maps the flat resource index onto the
' main device and onto the extended IO modules that occupy the end of the index range, giving
' display numbers, instance ids and source names. The signal types an output supports are read
' from the device template's hardware output component, cached lazily and re-read whenever the
' index changes. Validation, copy and index-change checks reject signal types the target output
' cannot carry, and binary writing masks the alarm parameters while alarms are disabled.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports System.IO
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Resources

Namespace Configuration.Bacnet

#Region "Hardware output"

	<Serializable>
	<Description("Hardware Output")>
	<IncludeInStatistics(True)>
	<DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
	<Configuration.Common.ResourceConfigurationInfo("HardwareOutput")>
	Public Class BacnetHardwareOutputResource
		Inherits BacnetObjectResource
		Implements ICustomAvailability
		Implements IEnumerationResource
		Implements IBacnetAlarmParametersProvider

#Region "Private members"

		''' <summary>
		''' -1 marks the feature mask as not yet read; the field is excluded from serialization, so
		''' the mask is never stored with the resource and is always taken from the device template.
		''' </summary>
		<NonSerialized>
		Private m_SupportSignalTypeFeatures As HardwareOutputFeatures = -1

#End Region


#Region "Properties"

		Protected ReadOnly Property SupportSignalTypeFeatures As HardwareOutputFeatures
			Get
				' A negative value means the mask has not been read yet. DevicePlatform must
				' already be set on the first read, because InitializeFeatures casts it to
				' BacnetPlatform. A result of None (0) is cached like any other value and is not
				' re-read until OnIndexChanged runs.
				If m_SupportSignalTypeFeatures < 0 Then
					m_SupportSignalTypeFeatures = Me.InitializeFeatures()
				End If

				Return m_SupportSignalTypeFeatures
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Type of output signal
		''' </summary>
		Public ReadOnly Property SignalType() As EnumerationProperty(Of OutputSignalType)
			Get
				' Each accessor looks its property up by the name registered in
				' InitializeProperties, so a renamed key must be changed in both places.
				Return Me.Properties("SignalType")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Value of the output when the hardware signal is at 0% (minimum) (1% precision)
		''' </summary>
		Public ReadOnly Property Minimum() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("Minimum")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Value of the output when the hardware signal is at 100% (maximum) (1% precision)
		''' </summary>
		Public ReadOnly Property Maximum() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("Maximum")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Duration in seconds to raise the output from 0% to 100%(1% precision). ONLY in digital mode
		''' </summary>
		Public ReadOnly Property WarmUpTime() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("WarmUpTime")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Duration in seconds to lower the output from 100% to 0% (1% precision). ONLY in digital mode
		''' </summary>
		Public ReadOnly Property CoolDownTime() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("CoolDownTime")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : 0 = Direct acting output, 1 = Reverse acting output
		''' </summary>
		Public ReadOnly Property Options() As BitFieldProperty
			Get
				Return Me.Properties("Options")
			End Get
		End Property

		Public ReadOnly Property PwmPeriod() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("PwmPeriod")
			End Get
		End Property

		Public ReadOnly Property [Default]() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("Default")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Name of the BACnet object
		''' </summary>
		Public Overrides ReadOnly Property ObjectName() As StringProperty
			Get
				Return Me.Properties("ObjectName")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Could be similar to the one used by FC, but degrees will not be accepted
		''' </summary>
		Public ReadOnly Property ObjectUnit() As ScalarProperty
			Get
				Return Me.Properties("ObjectUnit")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Minimum period for a COV notification (1 second precision). Not available if not analog
		''' </summary>
		Public ReadOnly Property CovPeriod() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("CovPeriod")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Minimum time between 2 COV notifications (1 second precision)
		''' </summary>
		Public ReadOnly Property CovMinSendTime() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("CovMinSendTime")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Minimum increment for the value modification that is a cause for COV notification (0.5 precision)
		''' </summary>
		Public ReadOnly Property CovIncrement() As ScalarWithUnitsProperty
			Get
				Return Me.Properties("CovIncrement")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : 0 = Analog, 1 = digital, 2 = pulse actuator or 3 = PWM
		''' </summary>
		Public Overrides ReadOnly Property ObjectType() As ScalarProperty
			Get
				Return Me.Properties("ObjectType")
			End Get
		End Property

		''' <summary>
		''' BACnet Property : Boolean to hide the object to the network
		''' </summary>
		Public Overrides ReadOnly Property Visible() As BooleanProperty
			Get
				Return Me.Properties("Visible")
			End Get
		End Property

		''' <summary>
		''' BACnet Property ; number of possible states when in multistate mode
		''' </summary>
		Public ReadOnly Property NumberOfStates() As ScalarProperty
			Get
				Return Me.Properties("NumberOfStates")
			End Get
		End Property

		''' <summary>
		''' Id of the enumeration used to map the text states on the BACnet multistate object. Value BACNET_NULL (0xFFFF) means no enum
		''' </summary>
		Public ReadOnly Property EnumID() As ScalarProperty
			Get
				Return Me.Properties("EnumID")
			End Get
		End Property

		''' <summary>
		''' See <see cref="ICustomAvailability.Available"/> for more information.
		''' </summary>
		ReadOnly Property Available As Boolean Implements ICustomAvailability.Available
			Get
				' Only outputs used inside a floating pair are reported as unavailable; every
				' other signal type, Unassigned included, counts as available.
				Return Me.SignalType.Value <> OutputSignalType.Floating
			End Get
		End Property

		Public ReadOnly Property AlarmParameters As BacnetAlarmParametersProperty Implements IBacnetAlarmParametersProvider.AlarmParameters
			Get
				' The cast relies on InitializeProperties having registered "AlarmParameters" as a
				' BacnetAlarmParametersProperty.
				Return CType(Me.Properties("AlarmParameters"), BacnetAlarmParametersProperty)
			End Get
		End Property

		Public ReadOnly Property AlarmEnable As BooleanProperty Implements IBacnetAlarmParametersProvider.AlarmEnable
			Get
				Return CType(Me.Properties("AlarmEnable"), BooleanProperty)
			End Get
		End Property

		Private ReadOnly Property AlarmEnableValue As Boolean Implements IBacnetAlarmParametersProvider.AlarmEnableValue
			Get
				Return Me.AlarmEnable.Value
			End Get
		End Property

		''' <summary>
		''' Gets or sets the multistate object value labels enumeration
		''' </summary>
		Public Property Enumeration As Enumeration Implements IEnumerationResource.Enumeration
			Get
				' 65535 is the null enumeration id, so no lookup is made. Otherwise an inactive
				' StateTextResource at index 0 resolves the enumeration from the id as a string
				' key; for example, EnumID 3 is looked up with key "3".
				If Me.EnumID Is Nothing OrElse Me.EnumID.Value = 65535 Then
					Return Nothing
				Else
					Return CType(Me.Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource).GetEnumerationFromKey(CStr(Me.EnumID.Value))
				End If
			End Get
			Set(value As Enumeration)
				' Assigning Nothing leaves EnumID untouched, so clearing the enumeration means
				' writing 65535 to EnumID directly, as OnPropertyChanged does.
				If value IsNot Nothing Then
					Me.EnumID.Value = value.Key
				End If
			End Set
		End Property

		Public ReadOnly Property IsEnumActive As Boolean Implements IEnumerationResource.IsEnumActive
			Get
				' This runs the full lookup, so an EnumID that resolves to no enumeration also
				' counts as inactive.
				Return Me.Enumeration IsNot Nothing
			End Get
		End Property

		Private ReadOnly Property EnumerationProperty As ResourceProperty Implements IEnumerationResource.EnumerationProperty
			Get
				Return Me.EnumID
			End Get
		End Property

		Private ReadOnly Property DefaultValueProperty As ResourceProperty Implements IEnumerationResource.DefaultValueProperty
			Get
				Return Me.Default
			End Get
		End Property

		Private ReadOnly Property AlarmType As BacnetAlarmType Implements IBacnetAlarmParametersProvider.AlarmType
			Get
				' Reuses the numeric value of GetObjectType as the alarm type, so the alarm type
				' follows the signal type (Hidden, Binary or Analog).
				Return CType(Me.GetObjectType(), BacnetAlarmType)
			End Get
		End Property

#End Region

#Region "Constructor"

		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Deserialization constructor used by the serialization infrastructure; property state is
		''' restored by the base class.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Registers every property under the name its accessor uses, then applies defaults. All
		''' accessors above depend on this having run.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			Me.Properties.Add(New EnumerationProperty(Of OutputSignalType)(Me, "SignalType", 1))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "Minimum", ScalarPropertyType.Real32Bits))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "Maximum", ScalarPropertyType.Real32Bits))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "WarmUpTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Second)))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CoolDownTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Second)))
			Me.Properties.Add(New BitFieldProperty(Me, "Options", 1))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "PwmPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Millisecond)))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "Default", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(EngineeringUnits.Percent)))

			Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
			Me.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Second)))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Second)))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
			Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
			Me.Properties.Add(New ScalarProperty(Me, "NumberOfStates", ScalarPropertyType.UnsignedInteger8Bits))
			Me.Properties.Add(New ScalarProperty(Me, "EnumID", ScalarPropertyType.UnsignedInteger16Bits))
			Me.Properties.Add(New BacnetAlarmParametersProperty(Me, "AlarmParameters"))
			Me.Properties.Add(New BooleanProperty(Me, "Visible"))
			Me.Properties.Add(New BooleanProperty(Me, "AlarmEnable"))

			' Bit 0 of Options is the direct/reverse acting flag described on the Options
			' property.
			Me.Options.Bits(0).ChangeName("ReverseAction")

			Me.ObjectUnit.Value = CDbl(EngineeringUnits.NoUnits)

			' Visible starts false and is kept out of the binary stream; a signal type change
			' later sets it from Active.
			Me.Visible.Value = False
			Me.Visible.IncludeInBinaryStream = False

			Me.CovMinSendTime.Value = 5
			Me.CovPeriod.Value = 300
			Me.CovIncrement.Value = 5
			' CovIncrement keeps its units frozen, while UpdateCovIncrementUnit sets its base
			' units from ObjectUnit.
			Me.CovIncrement.FreezeUnits = True

			Me.SignalType.ResourceDrivenUserTrigger = True					'otherwise on extended IO, signal type is not applied by platform (applicable outputs = 4 and 5 of main, 6 and 7 of main, 5 and 6 of module in bac_net_ io)

			' PwmPeriod is registered in milliseconds, then switched to seconds with a value of 10
			' and frozen, so the user cannot change the unit.
			Me.PwmPeriod.Units = UnitsManager.GetUnit(EngineeringUnits.Second)
			Me.PwmPeriod.Value = 10
			Me.PwmPeriod.FreezeUnits = True

			Me.NumberOfStates.Value = 10
			' 65535 is the null enumeration id, so a new output has no state text enumeration.
			Me.EnumID.Value = 65535

			Me.Default.FreezeUnits = True

			' Alarm parameters apply only on platforms meeting the "Alarms" requirement.
			' AlarmEnable is not streamed itself; its effect is applied in
			' WriteDataPropertyToStream.
			Me.AlarmParameters.Requirements.Add("Alarms")
			Me.AlarmEnable.IncludeInBinaryStream = False

			' Commits the defaults above so they form the starting saved values.
			Save()
		End Sub

		''' <summary>
		''' The supported feature mask is per index (GetHardwareOutputFeatures takes Me.Index), so
		''' it must be re-read after any index change.
		''' </summary>
		Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
			MyBase.OnIndexChanged(oldIndex, newIndex)

			m_SupportSignalTypeFeatures = Me.InitializeFeatures()
		End Sub

		''' <summary>
		''' Besides the base checks, the target must support this output's current signal type;
		''' IsConfigurationSupported casts the target, so it must be a BacnetHardwareOutputResource.
		''' </summary>
		Public Overrides Function CanCopyTo(resource As Configuration.ConfigurableResource) As Boolean
			If MyBase.CanCopyTo(resource) = False Then
				Return False
			End If

			Return Me.IsConfigurationSupported(resource)
		End Function

		Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
			MyBase.ValidateConfiguration(platform)

			' Notification class instances are 1-based, while resource indexes are 0-based;
			' instance 1 is looked up at index 0.
			If platform.SupportsRequirement("Alarms") AndAlso Me.AlarmEnable.Value Then
				If Me.ResourceManager.GetResourceInfo(GetType(BacnetNotificationClassResource), CInt(Me.AlarmParameters.NotificationClassInstance.Value - 1)) Is Nothing Then
					Throw New InvalidConfigurationException($"Unable to apply the configuration on output #{Me.GetIndexToDisplay()} due to the following error: The alarm parameters are referring an invalid notification class.")
				End If
			End If

			' For floating outputs the message names the floating pair when one is found. For any
			' other type the signal type is reset to Unassigned before the exception is thrown, so
			' that reset stays in effect after validation fails.
			If Not Me.IsConfigurationSupported(Me) Then
				Dim configurationError As String
				If Me.SignalType.Value = OutputSignalType.Floating Then
					Dim resourceName As String
					If Me.GetFloatingResource Is Nothing Then
						resourceName = $"output #{Me.GetIndexToDisplay()}"
					Else
						resourceName = $"floating output #{Me.GetFloatingResource.GetIndexToDisplay()}"
					End If
					configurationError = $"Unable to apply the configuration on {resourceName} due to the following error: selected output cannot be used inside a floating pair."
				Else
					Me.SignalType.Value = OutputSignalType.Unassigned
					configurationError = $"Unable to apply the configuration on output #{Me.GetIndexToDisplay} due to the following error: signal type is not supported. The signal type has been changed to Unassigned."
				End If

				Throw New InvalidConfigurationException(configurationError)
			End If
		End Sub

		''' <summary>
		''' Checks whether the given resource, which may be Me, sits on a BACnet platform and
		''' supports Me's signal type; any non-BACnet platform is rejected outright.
		''' </summary>
		Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean
			If TypeOf resource.DevicePlatform IsNot Platforms.Bacnet.BacnetPlatform Then
				Return False
			End If

			Dim bacnetResource As BacnetHardwareOutputResource = CType(resource, BacnetHardwareOutputResource)
			Return bacnetResource.SupportsSignalType(Me.SignalType.Value)
		End Function

		''' <summary>
		''' Unassigned maps to Hidden; Digital, Pulse and Floating map to Binary; every other signal
		''' type maps to Analog.
		''' </summary>
		Public Overrides Function GetObjectType() As BacnetObjectType
			If Me.SignalType.Value = OutputSignalType.Unassigned Then
				Return BacnetObjectType.Hidden
			Else
				Select Case Me.SignalType.Value
					Case OutputSignalType.Digital, OutputSignalType.Pulse, OutputSignalType.Floating : Return BacnetObjectType.Binary
					Case Else : Return BacnetObjectType.Analog
				End Select
			End If
		End Function

		''' <summary>
		''' Hidden has no case of its own and falls to Case Else, so it gets an AnalogOutput
		''' identifier.
		''' </summary>
		Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
			Select Case Me.GetObjectType()
				Case BacnetObjectType.Binary
					Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.BinaryOutput, Me.GetObjectInstanceId())

				Case BacnetObjectType.MultiState
					Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.MultiStateOutput, Me.GetObjectInstanceId())

				Case Else
					Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.AnalogOutput, Me.GetObjectInstanceId())
			End Select
		End Function

		''' <summary>
		''' Main-device outputs get Index + 1. Module outputs get the module's Offset plus a 1-based
		''' position inside the module. With 20 resources, 2 modules and 4 outputs each, the modules
		''' start at index 12; index 13 gives i=1, end 16, relative (2)*4-7+1 = 2, so module 0
		''' Offset + 2; index 17 gives i=2, relative 4-3+1 = 2, so module 1 Offset + 2.
		''' </summary>
		Private Function GetObjectInstanceId() As Integer
			If Me.DevicePlatform IsNot Nothing AndAlso CType(Me.DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
				Dim extendedComponent As ExtendedIOComponent = CType(CType(Me.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
				Dim maxNumberOfResources As Integer = Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType)
				' Only the last MaximumQuantity * NumberOfOutputs indexes belong to extended IO
				' modules; all earlier ones belong to the main device.
				If Me.Index >= (maxNumberOfResources - extendedComponent.MaximumQuantity * extendedComponent.NumberOfOutputs) Then
					For i As Integer = 1 To extendedComponent.MaximumQuantity
						Dim moduleEndIndex As Integer = maxNumberOfResources - ((extendedComponent.MaximumQuantity - i) * extendedComponent.NumberOfOutputs)
						If Me.Index < moduleEndIndex Then
							Dim relativeIndex As Integer = (extendedComponent.MaximumQuantity - i + 1) * extendedComponent.NumberOfOutputs - (maxNumberOfResources - Me.Index) + 1
							Return extendedComponent.GetExtendedIOModule(i - 1).Offset + relativeIndex
						End If
					Next
				End If
			End If

			Return Me.Index + 1
		End Function

		''' <summary>
		''' Every output reports a priority table, whatever its signal type.
		''' </summary>
		Public Overrides Function HasPriorityTable() As Boolean
			Return True
		End Function

		Protected Overrides Sub OnResourcePropertyChanged(ByVal e As Configuration.ResourcePropertyChangedEventArgs)
			' Defaults are applied only outside batch updates, but the base handler below always
			' runs.
			If Not Me.InUpdate Then
				Select Case True
					Case e.Property Is Me.SignalType
						Me.Visible.Value = Me.Active

						' The unit is reset first, so signal types that do not set Percent below
						' end with NoUnits.
						Me.ObjectUnit.Value = CDbl(EngineeringUnits.NoUnits)

						Select Case Me.SignalType.Value
							Case OutputSignalType.Analog0To20Milliamps
								Me.Minimum.Value = 0
								Me.Maximum.Value = 20
								Me.ObjectUnit.Value = CDbl(EngineeringUnits.Percent)
							Case OutputSignalType.Analog0To10Volts
								Me.Minimum.Value = 0
								Me.Maximum.Value = 10
								Me.ObjectUnit.Value = CDbl(EngineeringUnits.Percent)
							Case OutputSignalType.PulseWidthModulation

								Me.Minimum.Value = 0
								Me.Maximum.Value = 100
								' The PWM period is reset to its default of 10 seconds (its units
								' are frozen in seconds).
								Me.PwmPeriod.Value = 10
								Me.ObjectUnit.Value = CDbl(EngineeringUnits.Percent)

							Case OutputSignalType.Digital, OutputSignalType.Pulse
								Me.Minimum.Value = 0
								Me.Maximum.Value = 10

								' Binary signal types get a boolean format; InternalSave later
								' replaces it with state texts when an enumeration exists.
								Me.ResourceFormat = New BooleanFormat()
							Case OutputSignalType.Unassigned
								Me.Visible.Value = False

								Me.ResourceFormat = Nothing
							Case OutputSignalType.Floating

								Me.ResourceFormat = New BooleanFormat()
						End Select

						' Runs after the format switch, using the old and new signal type values
						' carried by the event.
						Me.UpdateResourceName(e)

					Case e.Property Is Me.ObjectUnit
						Me.UpdateCovIncrementUnit()

						' With NoUnits the current format is kept rather than cleared.
						If Me.ObjectUnit.Value <> CDbl(EngineeringUnits.NoUnits) Then
							Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(CType(Me.ObjectUnit.Value, EngineeringUnits)))
						End If
				End Select
			End If

			MyBase.OnResourcePropertyChanged(e)
		End Sub

		Private Sub UpdateResourceName(ByVal e As ResourcePropertyChangedEventArgs)
			' Leaving Floating restores the default name; entering Floating names the output after
			' its pair. A change between two non-floating types keeps the current name.
			If e.OldValue <> e.NewValue Then
				If e.OldValue = OutputSignalType.Floating Then
					Me.Name = Me.GetDefaultNameToDisplay()
				ElseIf e.NewValue = OutputSignalType.Floating Then
					Me.Name = Me.GetFloatingOutputNetworkName()
				End If
			End If
		End Sub

		''' <summary>
		''' Includes pairs that are not saved yet, so a pair being assigned is found. The result
		''' reads "&lt;pair name&gt; - Open Output" when this index is the pair's open output, and
		''' "&lt;pair name&gt; - Close Output" otherwise.
		''' </summary>
		Private Function GetFloatingOutputNetworkName() As String
			Dim floatingResource As BacnetFloatingOutputResource = Me.GetFloatingResource(True)
			If floatingResource IsNot Nothing Then
				Return $"{floatingResource.Name} - {If(floatingResource.OpenOutput.Value = Index, "Open Output", "Close Output")}"
			Else
				Return Me.GetDefaultNameToDisplay()
			End If
		End Function

		Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
			MyBase.OnAfterDeserialization(info)

			' The CovIncrement base units are derived from ObjectUnit and are re-applied after
			' loading.
			Me.UpdateCovIncrementUnit()
		End Sub

		Private Sub UpdateCovIncrementUnit()
			' NoUnits clears the base units; any other value is looked up as an engineering unit.
			If Me.ObjectUnit.Value = CDbl(EngineeringUnits.NoUnits) Then
				Me.CovIncrement.SetBaseUnits(Nothing)
			Else
				Me.CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(Me.ObjectUnit.Value, EngineeringUnits)))
			End If

			' Raises a value change so anything showing CovIncrement refreshes its units.
			Me.CovIncrement.NotifyValueChanged(Me.CovIncrement, Nothing)
		End Sub

		Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
			MyBase.OnPropertyChanged(e)

			' Runs only during normal editing: not while this resource or its project is
			' deserializing, and only once a resource manager is attached.
			If Not Me.Deserializing AndAlso (Me.Project Is Nothing OrElse
				Not Me.Project.InDeserializationProcess) AndAlso Me.ResourceManager IsNot Nothing Then
				' Only Name, ObjectName and ResourceFormat go on; any other property change leaves
				' here.
				Select Case e.PropertyName
					Case "Name", "ObjectName"
						If Me.SignalType.Value = OutputSignalType.Floating Then
							Me.Name = Me.GetFloatingOutputNetworkName()
						End If
					Case "ResourceFormat"
						'nothing to do here, but useless to check what is inside the else clause
					Case Else
						Exit Sub
				End Select

				' Captured before the automatic edits below, so those edits are pushed to the
				' device only when the resource had no pending changes beforehand.
				Dim wasChanged As Boolean = Me.HasChanged()

				Select Case Me.SignalType.Value
					Case OutputSignalType.Digital, OutputSignalType.Pulse, OutputSignalType.Floating
						' A binary output without a boolean format drops its enumeration; with
						' one, binary state text enumerations are created through an inactive
						' StateTextResource.
						If TypeOf Me.ResourceFormat IsNot BooleanFormat Then
							Me.EnumID.Value = 65535 'BacNet null enumeration
						Else
							CType(Me.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource).CreateEnumsForBinaryObjects()
						End If
					Case Else
						Me.EnumID.Value = 65535 'BacNet null enumeration
						' e.NewValue is a format only when ResourceFormat changed. Unit ids above
						' 255 do not fit the 8-bit ObjectUnit and are ignored.
						If TypeOf e.NewValue Is EngineeringUnitsFormat Then
							Dim format As EngineeringUnitsFormat = CType(e.NewValue, EngineeringUnitsFormat)

							If format.Units.Id <= 255 Then
								Me.ObjectUnit.Value = format.Units.Id
							End If
						End If
				End Select

				If (wasChanged = False) Then
					' The automatic EnumID or ObjectUnit change is sent to the device, then both
					' properties are saved so they no longer count as pending edits.
					If Me.EnumID.HasChanged OrElse Me.ObjectUnit.HasChanged Then
						If Me.DevicePlatform IsNot Nothing Then
							Me.ConfigureDeviceAsync(Me.DevicePlatform)
							Me.EnumID.Save()
							Me.ObjectUnit.Save()
						End If
					End If
				End If

				' A clone of the format is copied only to the first BacnetHardwareOutput user
				' found, then the handler exits.
				For Each resourceUserInfo As ResourceUserInfo In Me.ResourceUsers
					If TypeOf resourceUserInfo.User Is BacnetHardwareOutput AndAlso Me.ResourceFormat IsNot Nothing Then
						CType(resourceUserInfo.User, BacnetHardwareOutput).EffectiveOutput.Format = Me.ResourceFormat.Clone()
						Exit Sub
					End If
				Next
			End If
		End Sub

		Protected Overrides Sub OnFirstUserAdded(ByVal user As ResourceUserInfo)
			' An unassigned output skips the base first-user handling.
			If Me.SignalType.Value <> OutputSignalType.Unassigned Then
				MyBase.OnFirstUserAdded(user)
			End If
		End Sub

		Protected Overrides Sub InternalSave()
			MyBase.InternalSave()

			' Rebuilds ResourceFormat from the saved signal type. Unassigned outputs keep whatever
			' format they have.
			Select Case Me.SignalType.Value
				Case OutputSignalType.Digital, OutputSignalType.Pulse, OutputSignalType.Floating
					If Me.Project IsNot Nothing Then
						Dim currentEnumeration As Enumeration = Me.Enumeration

						' Needs at least two state texts; member 1 text is passed first and member
						' 0 text second. Without them a boolean format is removed, and any other
						' format is kept.
						If currentEnumeration IsNot Nothing AndAlso currentEnumeration.Members.Count >= 2 Then
							Me.ResourceFormat = New BooleanFormat(Me.Enumeration.Members(1).TextValue, Me.Enumeration.Members(0).TextValue)
						ElseIf TypeOf Me.ResourceFormat Is BooleanFormat Then
							Me.ResourceFormat = Nothing
						End If
					End If

				Case OutputSignalType.Unassigned
					'Ignore case

				Case Else
					' Analog types get an engineering-units format from ObjectUnit, or no format
					' when it is NoUnits.
					If Me.ObjectUnit.Value <> CDbl(EngineeringUnits.NoUnits) Then
						Me.ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(CType(Me.ObjectUnit.Value, EngineeringUnits)))
					Else
						Me.ResourceFormat = Nothing
					End If
			End Select
		End Sub

		''' <summary>
		''' Finds only pairs already linked to this instance; unsaved pairs are not matched.
		''' </summary>
		Public Function GetFloatingResource() As BacnetFloatingOutputResource
			Return Me.GetFloatingResource(False)
		End Function

		''' <summary>
		''' Returns Nothing without a resource manager. A pair matches when it resolves this index
		''' to this very instance; with includeNotSaved it also matches when its OpenOutput or
		''' CloseOutput value equals this index.
		''' </summary>
		Private Function GetFloatingResource(ByVal includeNotSaved As Boolean) As BacnetFloatingOutputResource
			If Me.ResourceManager Is Nothing Then
				Return Nothing
			End If

			For Each resourceInfo As ResourceUsageInfo In Me.ResourceManager.GetResources(GetType(BacnetFloatingOutputResource), True)
				Dim floatingResource As BacnetFloatingOutputResource = CType(resourceInfo, BacnetFloatingOutputResource)
				If floatingResource.GetHardwareOutputResource(Me.Index) Is Me Then
					Return floatingResource
				ElseIf includeNotSaved Then
					If floatingResource.OpenOutput.Value = Me.Index OrElse floatingResource.CloseOutput.Value = Me.Index Then
						Return floatingResource
					End If
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Returns an empty string unless the platform supports extended IO. With 20 resources, 2
		''' modules and 4 outputs each, index 5 gives the main device name, index 14 the name of
		''' module 0 and index 18 the name of module 1.
		''' </summary>
		Public Function GetSourceNameToDisplay() As String
			Dim sourceName As String = String.Empty

			If Me.DevicePlatform IsNot Nothing AndAlso CType(Me.DevicePlatform, BacnetPlatform).SupportsExtendedIO Then
				Dim extendedComponent As ExtendedIOComponent = CType(CType(Me.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
				Dim maxNumberOfResources As Integer = Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType)
				If Me.Index < (maxNumberOfResources - extendedComponent.MaximumQuantity * extendedComponent.NumberOfOutputs) Then
					sourceName = extendedComponent.MainDeviceName
				Else
					For i As Integer = 1 To extendedComponent.MaximumQuantity
						If Me.Index < maxNumberOfResources - ((extendedComponent.MaximumQuantity - i) * extendedComponent.NumberOfOutputs) Then
							sourceName = extendedComponent.GetExtendedIOModule(i - 1).Name
							Exit For
						End If
					Next
				End If
			End If

			Return sourceName
		End Function

		Public Overrides Function GetDefaultNameToDisplay() As String
			' Combines the display name of this resource type with the display index, so module
			' outputs show their module-relative number.
			Return $"{Configuration.ResourceManager.GetResourceDisplayName(Me.GetType())} {Me.GetRelativeIndexAndOffset()}"
		End Function

		Public Overrides Function GetIndexToDisplay() As Integer
			Return Me.GetRelativeIndexAndOffset()
		End Function

		''' <summary>
		''' A non-BACnet or Nothing platform returns the raw 0-based index, unlike the 1-based
		''' results below. The loop walks modules from the end: i=1 is the last module,
		''' GetExtendedIOModule(MaximumQuantity - 1). With 20, 2 and 4, index 17 gives start 16 and
		''' 4-3+1 = 2 plus module 1 Offset; index 13 fails at i=1, and at i=2 gives 8-7+1 = 2 plus
		''' module 0 Offset. Main outputs return index + 1.
		''' </summary>
		Public Shared Function GetRelativeIndexAndOffset(ByVal plateform As Platforms.Platform, resourceIndex As Integer) As Integer

			If TypeOf plateform IsNot BacnetPlatform Then
				Return resourceIndex
			End If

			If plateform IsNot Nothing AndAlso CType(plateform, BacnetPlatform).SupportsExtendedIO Then
				Dim extendedComponent As ExtendedIOComponent = CType(CType(plateform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
				Dim maxNumberOfResources = plateform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))
				If resourceIndex >= (maxNumberOfResources - extendedComponent.MaximumQuantity * extendedComponent.NumberOfOutputs) Then
					For i As Integer = 1 To extendedComponent.MaximumQuantity
						Dim moduleStartIndex As Integer = maxNumberOfResources - (i * extendedComponent.NumberOfOutputs)
						If resourceIndex >= moduleStartIndex Then
							Return (i * extendedComponent.NumberOfOutputs) - (maxNumberOfResources - resourceIndex) + 1 + extendedComponent.GetExtendedIOModule(extendedComponent.MaximumQuantity - i).Offset
						End If
					Next
				End If
			End If

			Return resourceIndex + 1
		End Function

		Public Function GetRelativeIndexAndOffset() As Integer
			Return GetRelativeIndexAndOffset(DevicePlatform, Index)
		End Function

		''' <summary>
		''' Returns 0 for the main device and a 1-based module number otherwise; with 20, 2 and 4,
		''' index 17 gives floor((17-12)/4)+1 = 2.
		''' </summary>
		Public Shared Function GetModuleNumber(ByVal platform As BacnetPlatform, ByVal index As Integer) As Integer
			Dim moduleNumber = 0
			If platform IsNot Nothing AndAlso platform.SupportsExtendedIO Then
				Dim extendedComponent As ExtendedIOComponent = CType(platform.DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)
				Dim maxNumberOfResources = platform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))
				Dim matrixStart = maxNumberOfResources - (extendedComponent.MaximumQuantity * extendedComponent.NumberOfOutputs)
				If (index >= matrixStart) Then
					moduleNumber = CInt(Math.Floor((index - matrixStart) / extendedComponent.NumberOfOutputs) + 1)
				End If
			End If
			Return moduleNumber
		End Function

		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()

			' Only new resources get a generated object name, saved at once so it does not count
			' as a pending change.
			If Me.IsNew Then
				Me.ObjectName.Value = $"{Configuration.ResourceManager.GetResourceDisplayName(Me.GetType())} {Me.GetRelativeIndexAndOffset}"
				Me.ObjectName.Save()
			End If
		End Sub

		''' <summary>
		''' While alarms are disabled, a copy of the alarm parameters is written with notification
		''' class instance 255; the stored property itself is left unchanged.
		''' </summary>
		Protected Overrides Sub WriteDataPropertyToStream(stream As MemoryStream, prop As ResourceProperty)
			Dim copy As ResourceProperty = prop

			If prop Is Me.AlarmParameters AndAlso Me.AlarmEnable.Value = False Then
				copy = New BacnetAlarmParametersProperty(Me, "AlarmParametersCopy")
				' Copies the stored parameters through their little-endian binary form before
				' overriding the instance.
				copy.SetBinaryData(prop.GetBinaryData(Endianness.LittleEndian), Endianness.LittleEndian, True, False)
				CType(copy, BacnetAlarmParametersProperty).NotificationClassInstance.Value = 255
			End If

			MyBase.WriteDataPropertyToStream(stream, copy)
		End Sub

		''' <summary>
		''' Unassigned is always supported; every other type needs its flag in the cached feature
		''' mask, and unknown types are rejected.
		''' </summary>
		Public Function SupportsSignalType(ByVal type As OutputSignalType) As Boolean
			Select Case type
				Case OutputSignalType.Unassigned
					Return True

				Case OutputSignalType.Analog0To10Volts
					Return ((Me.SupportSignalTypeFeatures And HardwareOutputFeatures.Analog_0_10_V) > 0)

				Case OutputSignalType.Analog0To20Milliamps
					Return ((Me.SupportSignalTypeFeatures And HardwareOutputFeatures.Analog_0_20_mA) > 0)

				Case OutputSignalType.Digital
					Return ((Me.SupportSignalTypeFeatures And HardwareOutputFeatures.Digital) > 0)

				Case OutputSignalType.PulseWidthModulation
					Return ((Me.SupportSignalTypeFeatures And HardwareOutputFeatures.PulseWidthModulation) > 0)

				Case OutputSignalType.Pulse
					Return ((Me.SupportSignalTypeFeatures And HardwareOutputFeatures.Pulse) > 0)

				Case OutputSignalType.Floating
					Return ((Me.SupportSignalTypeFeatures And HardwareOutputFeatures.Floating) > 0)

				Case Else
					Return False

			End Select
		End Function

		''' <summary>
		''' Reads the features for this index from the template's hardware output component, or None
		''' when the template has no such component.
		''' </summary>
		Private Function InitializeFeatures() As HardwareOutputFeatures
			Dim component As HardwareOutputComponent = CType(CType(Me.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(HardwareOutputComponent)), HardwareOutputComponent)
			If component IsNot Nothing Then
				Return component.GetHardwareOutputFeatures(Me.Index)
			End If

			Return HardwareOutputFeatures.None
		End Function

		Public Overrides Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
			MyBase.ChangeResourceIndexValidation(resource)

			Dim outputResource As BacnetHardwareOutputResource = CType(resource, BacnetHardwareOutputResource)
			' Before an index change, the target output must support this output's current signal
			' type; the message uses the signal type's description text.
			If Not Me.IsConfigurationSupported(outputResource) Then
				Dim signalTypeStr As String = EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), Me.SignalType.Value)
				Throw New Exception($"The Resource '{Me.GetDefaultNameToDisplay()}' is configured for '{signalTypeStr}', '{resource.GetDefaultNameToDisplay}' does not support this configuration.")
			End If
		End Sub

		Public Overrides Sub ResetConfiguration()
			MyBase.ResetConfiguration()

			' Clearing the signal type also resets, through OnResourcePropertyChanged, the
			' visibility and format tied to it, and Save commits the reset.
			Me.SignalType.Value = OutputSignalType.Unassigned
			Me.Description = String.Empty

			Me.Save()
		End Sub

		''' <summary>
		''' Outputs may be swapped but never renumbered; MustBeSwapped reports that swapping is
		''' required.
		''' </summary>
		Public Overrides Function CanBeSwapped() As Boolean
			Return True
		End Function

		Public Overrides Function CanBeRenumbered() As Boolean
			Return False
		End Function

		Public Overrides Function MustBeSwapped() As Boolean
			Return True
		End Function

#End Region

	End Class

#End Region

End Namespace
