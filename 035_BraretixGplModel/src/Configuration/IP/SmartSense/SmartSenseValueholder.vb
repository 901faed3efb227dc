Imports System.Xml
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense

Public Class SmartSenseValueHolderXmlWriter

	Inherits ComponentXmlWriter

	''' <summary>
	''' Gives a typed view of the base property. The getter's CType throws if the base holds an
	''' object of another type.
	''' </summary>
	Public Shadows Property ObjectToWrite As SmartSenseValueHolder
		Get
			Return CType(MyBase.ObjectToWrite, SmartSenseValueHolder)
		End Get
		Set
			MyBase.ObjectToWrite = value
		End Set
	End Property

	Public Overrides Function CanWrite(objectType As Type) As Boolean
		' IsAssignableFrom also accepts types derived from SmartSenseValueHolder.
		Return (GetType(SmartSenseValueHolder).IsAssignableFrom(objectType))
	End Function

	Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)

		' While CRC data is being computed, the reference index is left out, so a holder moved to
		' another index keeps the same checksum. At all other times the index is written like any
		' other property.
		If (prop Is Me.ObjectToWrite.ReferenceIndexProperty) AndAlso (Me.ObjectToWrite.IsComputingConfigurationCrcData) Then
			Exit Sub
		End If

		MyBase.WritePropertyToXmlNode(prop, node)
	End Sub

	Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)

		MyBase.WriteVirtualPropertiesToXmlNode(node)

		' The held value's CRC is added as a ValueCrc element, so the holder's checksum data
		' changes when the value's configuration changes. With no held value the element is left
		' out.
		If (Me.ObjectToWrite.IsComputingConfigurationCrcData) Then
			Dim smartSenseValue = Me.ObjectToWrite.GetValue()
			If (Not smartSenseValue Is Nothing) Then
				XmlTools.AppendElement(node, "ValueCrc").InnerText = smartSenseValue.ComputeConfigurationCrc().ToString()
			End If
		End If

	End Sub

End Class


Public Class SmartSenseValueTemplateCollection
	Inherits List(Of SmartSenseValueTemplate)

	Public Shared Function ReadFromXmlNode(node As XmlNode) As SmartSenseValueTemplateCollection

		Dim templateCollection As New SmartSenseValueTemplateCollection()

		' The descendant axis collects ValueTemplate elements at any depth below node, in document
		' order. When nothing matches, the result is an empty collection, not Nothing.
		For Each valueTemplateNode As XmlNode In node.SelectNodes("descendant::ValueTemplate")
			templateCollection.Add(SmartSenseValueTemplate.ReadFromXmlNode(valueTemplateNode))
		Next
		Return templateCollection

	End Function

End Class


Public Class SmartSenseValueTemplate

	Private m_Name As String = String.Empty
	Private m_ValueType As SmartSenseValueType = SmartSenseValueType.Numeric
	Private m_ValueCategory As SmartSenseCategory = SmartSenseCategory.Unspecified
	Private m_PropertiesValues As New Generic.Dictionary(Of String, Object)()

	Public ReadOnly Property Name As String
		Get
			Return Me.m_Name
		End Get
	End Property

	Public ReadOnly Property ValueType As SmartSenseValueType
		Get
			Return Me.m_ValueType
		End Get
	End Property

	Public ReadOnly Property ValueCategory As SmartSenseCategory
		Get
			Return Me.m_ValueCategory
		End Get
	End Property

	Public ReadOnly Property PropertiesValues As Generic.Dictionary(Of String, Object)
		Get
			Return Me.m_PropertiesValues
		End Get
	End Property

	Public Sub New(name As String, valueType As SmartSenseValueType, valueCategory As SmartSenseCategory, propertiesValues As Generic.Dictionary(Of String, Object))

		Me.m_Name = name
		Me.m_ValueType = valueType
		Me.m_ValueCategory = valueCategory

		' The entries are copied into the template's own dictionary, so later changes to the
		' caller's dictionary do not reach the template. Passing Nothing throws at the loop.
		' PropertiesValues still hands out this dictionary itself, so changes made through it are
		' kept.
		For Each kvp As KeyValuePair(Of String, Object) In propertiesValues
			Me.m_PropertiesValues.Add(kvp.Key, kvp.Value)
		Next

	End Sub

	Public Shared Function ReadFromXmlNode(node As XmlNode) As SmartSenseValueTemplate

		' Missing attributes fall back to an empty name, Numeric and Unspecified, so a bare
		' ValueTemplate element still yields a template.
		Dim name As String = XmlTools.GetAttributeValue("name", node, String.Empty)
		Dim valueType As SmartSenseValueType = XmlTools.GetAttributeValue("valuetype", node, SmartSenseValueType.Numeric)
		Dim valueCategory As SmartSenseCategory = XmlTools.GetAttributeValue("valuecategory", node, SmartSenseCategory.Unspecified)
		Dim propertiesValues As New Generic.Dictionary(Of String, Object)()

		' The descendant axis also picks up the PropertyValue elements of any ValueTemplate nested
		' inside this one. An empty or missing key is skipped. For a repeated key the last value
		' read wins, for example key "a" given twice keeps the second value.
		For Each propNode As XmlNode In node.SelectNodes("descendant::PropertyValue")

			Dim key As String = XmlTools.GetAttributeValue("key", propNode, String.Empty)
			Dim value As Object = XmlTools.GetAttributeValue("value", propNode, String.Empty)

			If (Not String.IsNullOrEmpty(key)) Then
				If (propertiesValues.ContainsKey(key)) Then
					propertiesValues(key) = value
				Else
					propertiesValues.Add(key, value)
				End If
			End If

		Next

		Return New SmartSenseValueTemplate(name, valueType, valueCategory, propertiesValues)

	End Function

	Public Sub WriteToXmlNode(node As XmlNode)

		XmlTools.SetAttributeValue("name", node, Me.Name)
		XmlTools.SetAttributeValue("valuetype", node, Me.ValueType)
		XmlTools.SetAttributeValue("valuecategory", node, Me.ValueCategory)

		' PropertyValue elements are appended without clearing node first. Writing twice into the
		' same node repeats every pair, and reading back collapses the repeats to the last value.
		For Each kvp As KeyValuePair(Of String, Object) In Me.PropertiesValues
			Dim propNode As XmlNode = XmlTools.AppendElement(node, "PropertyValue")
			XmlTools.SetAttributeValue("key", propNode, kvp.Key)
			XmlTools.SetAttributeValue("value", propNode, kvp.Value)
		Next

	End Sub

End Class


Public Class SmartSenseValueFactory

	Private m_ValueManager As SmartSenseValueManager

	Public ReadOnly Property ValueManager As SmartSenseValueManager
		Get
			Return Me.m_ValueManager
		End Get
	End Property

	Public Sub New(valueManager As SmartSenseValueManager)

		Me.m_ValueManager = valueManager

	End Sub

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates a new value on the SmartSense device.
	''' </summary>
	'''
	''' <param name="index">
	''' 	The index of the value to create (1-based index)
	''' </param>
	''' 
	Public Function CreateValue(valueType As SmartSenseValueType, index As Integer) As SmartSenseValue

		' Only Numeric and Enumeration are supported; any other type throws ArgumentException.
		Select Case valueType
			Case SmartSenseValueType.Numeric
				Return New SmartSenseNumericValue(index)
			Case SmartSenseValueType.Enumeration
				Return New SmartSenseEnumerationValue(index)
			Case Else
				Throw New ArgumentException(String.Format("Unsupported value type {0}", valueType.ToString()))
		End Select

	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates all the internal values
	''' </summary>
	'''
	Public Sub CreateInternalValues()

		' Repairs run before any Create call because each Create method trusts whatever already
		' sits at its index. If an older lux value were still at index 3,
		' CreateInternalMotionValue would cast that numeric value to SmartSenseEnumerationValue
		' and throw. CreateInternalLuxLevelValue would also find index 4 empty and add a second
		' lux value.
		Me.FixInternalValues()

		Me.CreateInternalSpaceTempValue()
		Me.CreateInternalRelativeHumidityValue()
		Me.CreateInternalCO2LevelValue()
		Me.CreateInternalMotionValue()
		Me.CreateInternalLuxLevelValue()
		Me.CreateInternalElevationValue()

	End Sub

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the InternalTemperatureValue value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateInternalSpaceTempValue() As SmartSenseNumericValue

		' An existing value at index 0 is returned unchanged and is never re-templated, so a later
		' switch of measurement system does not affect it. The cast throws if a value of another
		' kind holds that index. The metric template is used unless a project exists and uses
		' imperial units, so no project means metric. Save comes after ApplyTemplate so the stored
		' value includes the template's properties.
		Dim existingValue = Me.ValueManager.GetValue(0)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalTemperatureMetricValueTemplate")

		If (Not Me.ValueManager.Project Is Nothing) AndAlso (Me.ValueManager.Project.MeasurementSystem = MeasurementSystem.ImperialUnits) Then
			template = SmartSenseValueTemplateManager.GetValueTemplate("InternalTemperatureUSValueTemplate")
		End If

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, SmartSenseValueDataSourceType.Internal, 0), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the InternalHumidityValue value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateInternalRelativeHumidityValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(1)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalHumidityValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Humidity, SmartSenseValueDataSourceType.Internal, 1), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the InternalCO2LevelValue value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateInternalCO2LevelValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(2)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalCO2LevelValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.CO2Level, SmartSenseValueDataSourceType.Internal, 2), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function


	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the InternalMotionValue value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateInternalMotionValue() As SmartSenseEnumerationValue

		Dim existingValue = Me.ValueManager.GetValue(3)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseEnumerationValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalMotionValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseEnumerationValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Enumeration, SmartSenseCategory.Occupancy, SmartSenseValueDataSourceType.Internal, 3), SmartSenseEnumerationValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the InternalLuxLevelValue value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateInternalLuxLevelValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(4)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalLuxLevelValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Light, SmartSenseValueDataSourceType.Internal, 4), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()


		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the InternalElevationValue value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateInternalElevationValue() As SmartSenseNumericValue

		' Elevation sits at index 8; these Create methods leave 5 to 7 unused. Index 7 is where
		' FixMotionAndLuxIndexes looks for the old motion value.
		Dim existingValue = Me.ValueManager.GetValue(8)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalElevationMetricValueTemplate")
		If (Not Me.ValueManager.Project Is Nothing) AndAlso (Me.ValueManager.Project.MeasurementSystem = MeasurementSystem.ImperialUnits) Then
			template = SmartSenseValueTemplateManager.GetValueTemplate("InternalElevationUSValueTemplate")
		End If


		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.CO2Level, SmartSenseValueDataSourceType.Internal, 8), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function


	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote A Temperature value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteSpaceTempAValue() As SmartSenseNumericValue

		' The system values follow the same pattern as the internal ones. An existing value at the
		' index is returned untouched. Otherwise a value is created, the template is applied, and
		' then the value is saved. Only the temperature values pick a metric or US template.
		Dim existingValue = Me.ValueManager.GetValue(87)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteATemperatureMetricValueTemplate")

		If (Not Me.ValueManager.Project Is Nothing) AndAlso (Me.ValueManager.Project.MeasurementSystem = MeasurementSystem.ImperialUnits) Then
			template = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteATemperatureUSValueTemplate")
		End If

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, SmartSenseValueDataSourceType.Program, 87), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote A Relative Humidity value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteRelativeHumidityAValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(88)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteAHumidityValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Humidity, SmartSenseValueDataSourceType.Program, 88), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote A Status value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteStatusAValue() As SmartSenseEnumerationValue

		Dim existingValue = Me.ValueManager.GetValue(89)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseEnumerationValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteAStatusValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseEnumerationValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Enumeration, SmartSenseCategory.RemoteControl, SmartSenseValueDataSourceType.Program, 89), SmartSenseEnumerationValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote A RSSI value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteRSSIAValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(85)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteARSSIValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.RemoteControl, SmartSenseValueDataSourceType.Program, 85), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote B Temperature value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteSpaceTempBValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(90)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteBTemperatureMetricValueTemplate")

		If (Not Me.ValueManager.Project Is Nothing) AndAlso (Me.ValueManager.Project.MeasurementSystem = MeasurementSystem.ImperialUnits) Then
			template = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteBTemperatureUSValueTemplate")
		End If

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Temperature, SmartSenseValueDataSourceType.Program, 90), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote B Relative Humidity value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteRelativeHumidityBValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(91)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteBHumidityValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Humidity, SmartSenseValueDataSourceType.Program, 91), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote B Status value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteStatusBValue() As SmartSenseEnumerationValue

		Dim existingValue = Me.ValueManager.GetValue(92)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseEnumerationValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteBStatusValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseEnumerationValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Enumeration, SmartSenseCategory.RemoteControl, SmartSenseValueDataSourceType.Program, 92), SmartSenseEnumerationValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Remote B RSSI value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemRemoteRSSIBValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(86)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemRemoteBRSSIValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.RemoteControl, SmartSenseValueDataSourceType.Program, 86), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Wakeup Screen value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemWakeupScreenValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(93)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemWakeupScreenValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Occupancy, SmartSenseValueDataSourceType.Program, 93), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()

		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Global Light value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemGlobalLightValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(94)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemGlobalLightValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Light, SmartSenseValueDataSourceType.Program, 94), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()


		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Global Light Feedback value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemGlobalLightFeedbackValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(95)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemGlobalLightFeedbackValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Light, SmartSenseValueDataSourceType.Program, 95), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()


		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Global Sunblind Translation value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemGlobalSunblindTranslationValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(96)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemGlobalSunblindTranslationValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, SmartSenseValueDataSourceType.Program, 96), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()


		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Global Sunblind Translation Feedback value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemGlobalSunblindTranslationFeedbackValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(97)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemGlobalSunblindTranslationFeedbackValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, SmartSenseValueDataSourceType.Program, 97), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()


		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Global Sunblind Rotation value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemGlobalSunblindRotationValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(98)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemGlobalSunblindRotationValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, SmartSenseValueDataSourceType.Program, 98), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()


		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Creates the Global Sunblind Rotation Feedback value on the SmartSense device.
	''' </summary>
	'''
	Public Function CreateSystemGlobalSunblindRotationFeedbackValue() As SmartSenseNumericValue

		Dim existingValue = Me.ValueManager.GetValue(99)
		If (Not existingValue Is Nothing) Then
			Return CType(existingValue, SmartSenseNumericValue)
		End If

		' Determine which template to use
		Dim template As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("SystemGlobalSunblindRotationFeedbackValueTemplate")

		' Create the value on the device
		Dim value As SmartSenseNumericValue = CType(Me.ValueManager.CreateValue(SmartSenseValueType.Numeric, SmartSenseCategory.Sunblind, SmartSenseValueDataSourceType.Program, 99), SmartSenseNumericValue)

		' Apply template on the value
		Me.ValueManager.ApplyTemplate(value, template)

		' Save changes
		value.Save()


		Return value
	End Function

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Fix system values.
	''' </summary>
	'''
	Public Sub FixSystemValues()
		' Each repair saves only the values it changes, and indexes that hold nothing are skipped.
		Me.FixSystemGlobalLightsDefaultValues()
		Me.FixSystemRemoteTimeoutEnabledValues()
		Me.FixSystemValuesEnumerationFullKey()
	End Sub

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Fix system values' default values: when not 100 -> 100.
	''' </summary>
	'''
	Private Sub FixSystemGlobalLightsDefaultValues()
		' TryCast gives Nothing when the index is empty or holds another kind of value, and such
		' an entry is skipped instead of throwing. Save runs only when the default actually
		' changes, so repeated runs leave stored values alone.
		Dim globalLight As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(94), SmartSenseNumericValue)
		Dim globalLightFeedback As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(95), SmartSenseNumericValue)

		If (globalLight IsNot Nothing) AndAlso (globalLight.DefaultValue.Value <> 100) Then
			globalLight.DefaultValue.Value = 100
			globalLight.Save()
		End If

		If (globalLightFeedback IsNot Nothing) AndAlso (globalLightFeedback.DefaultValue.Value <> 100) Then
			globalLightFeedback.DefaultValue.Value = 100
			globalLightFeedback.Save()
		End If
	End Sub

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Fixes the Remote Timeout Enabled value when false it becomes true.
	''' </summary>
	'''
	Private Sub FixSystemRemoteTimeoutEnabledValues()

		' These are typed as the base SmartSenseValue so that both the numeric values (87, 88, 90,
		' 91) and the enumeration values (89, 92) are handled. The RSSI values at 85 and 86 are
		' not touched.
		Dim objectA As SmartSenseValue = Me.ValueManager.GetValue(87)
		Dim objectB As SmartSenseValue = Me.ValueManager.GetValue(88)
		Dim objectC As SmartSenseValue = Me.ValueManager.GetValue(89)
		Dim objectD As SmartSenseValue = Me.ValueManager.GetValue(90)
		Dim objectE As SmartSenseValue = Me.ValueManager.GetValue(91)
		Dim objectF As SmartSenseValue = Me.ValueManager.GetValue(92)

		If (objectA IsNot Nothing) AndAlso (objectA.TimeoutEnabled.Value = False) Then
			objectA.TimeoutEnabled.Value = True
			objectA.Save()
		End If

		If (objectB IsNot Nothing) AndAlso (objectB.TimeoutEnabled.Value = False) Then
			objectB.TimeoutEnabled.Value = True
			objectB.Save()
		End If

		If (objectC IsNot Nothing) AndAlso (objectC.TimeoutEnabled.Value = False) Then
			objectC.TimeoutEnabled.Value = True
			objectC.Save()
		End If

		If (objectD IsNot Nothing) AndAlso (objectD.TimeoutEnabled.Value = False) Then
			objectD.TimeoutEnabled.Value = True
			objectD.Save()
		End If

		If (objectE IsNot Nothing) AndAlso (objectE.TimeoutEnabled.Value = False) Then
			objectE.TimeoutEnabled.Value = True
			objectE.Save()
		End If

		If (objectF IsNot Nothing) AndAlso (objectF.TimeoutEnabled.Value = False) Then
			objectF.TimeoutEnabled.Value = True
			objectF.Save()
		End If

	End Sub

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Fixes enumeration full key if it was missing in firmware 1.0.4 .
	''' </summary>
	'''
	''' <remarks>
	''' 	Bug only affect binary status values (with a second index); objects with
	'''		index 87 & more are system related, as index 0 to 86 was for SmartSense Internals and Externals objects.
	''' </remarks>
	'''
	Private Sub FixSystemValuesEnumerationFullKey()

		Dim objectC As SmartSenseEnumerationValue = TryCast(Me.ValueManager.GetValue(89), SmartSenseEnumerationValue)
		Dim objectF As SmartSenseEnumerationValue = TryCast(Me.ValueManager.GetValue(92), SmartSenseEnumerationValue)

		' Trim makes a key made only of whitespace count as missing. Only the status values at 89
		' and 92 are checked, and both receive the same enumeration key.
		If (objectC IsNot Nothing) AndAlso (String.IsNullOrEmpty(objectC.Enumeration.Value.EnumerationFullKey.Value.Trim())) Then
			objectC.Enumeration.Value.EnumerationFullKey.Value = "GE:General.SmartSense.RemoteControlStatus"
			objectC.Save()
		End If

		If (objectF IsNot Nothing) AndAlso (String.IsNullOrEmpty(objectF.Enumeration.Value.EnumerationFullKey.Value.Trim())) Then
			objectF.Enumeration.Value.EnumerationFullKey.Value = "GE:General.SmartSense.RemoteControlStatus"
			objectF.Save()
		End If

	End Sub

	''' --------------------------------------------------------------------------
	''' <summary>
	'''   Fixes internal value if SmartSense internal values was change/update by manufacturer.
	''' </summary>
	'''
	Private Sub FixInternalValues()
		' Index moves come before the default resets, so the reset finds the lux value at index 4
		' after any move.
		Me.FixMotionAndLuxIndexes()
		Me.FixInternalNumericValuesDefaultValues()
	End Sub

	' When upgrading FW from 1.0.2 to 1.0.4 (or newer), mapped variables GE:103033 and GE:103034 (respectively "Lux Level Value" and "Motion Value") was reversed.
	' So we have to force update internal values to get proper data.
	Private Sub FixMotionAndLuxIndexes()

		' The old layout is recognised by content, not by index alone. It matches a Light value in
		' lux at index 3, or a Motion enumeration in the Occupancy category at index 7. Once
		' moved, index 3 holds an enumeration, so TryCast gives Nothing for lux. Index 7 is also
		' empty by then, so a second run changes nothing.
		Dim luxValue As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(3), SmartSenseNumericValue)
		Dim motionValue As SmartSenseEnumerationValue = TryCast(Me.ValueManager.GetValue(7), SmartSenseEnumerationValue)

		Dim fixLux As Boolean = (luxValue IsNot Nothing) AndAlso (luxValue.Category.Value = SmartSenseCategory.Light) AndAlso (luxValue.Unit.Value = Units.EngineeringUnits.Luxes)
		Dim fixMotion As Boolean = (motionValue IsNot Nothing) AndAlso (motionValue.Category.Value = SmartSenseCategory.Occupancy) AndAlso (motionValue.Enumeration.Value.EnumerationFullKey.Value = "GE:General.SmartSense.Motion")

		If Not (fixLux OrElse fixMotion) Then Exit Sub

		' Lux leaves index 3 before motion is moved onto it, so the two values never hold index 3
		' at the same time. Each move runs only when its own check matched.
		If (fixLux) Then
			luxValue.ChangeIndex(4)
			' Changing the index alone leaves the data source reading what it read before, so the
			' instance is reset as well. The cast throws if the data source is not the internal kind.
			CType(luxValue.DataSource.Value, SmartSenseValueDataSourceInternal).ObjectInstance.Value = SmartSenseInternalValues.Lux
			luxValue.Save()
		End If

		If (fixMotion) Then
			motionValue.ChangeIndex(3)
			CType(motionValue.DataSource.Value, SmartSenseValueDataSourceInternal).ObjectInstance.Value = SmartSenseInternalValues.Motion
			motionValue.Save()
		End If

	End Sub

	''' <summary>
	''' Resets the default of the internal numeric values at indexes 0, 1, 2 and 4 to NaN. Index 3
	''' is not included because it holds the motion enumeration once FixMotionAndLuxIndexes has run.
	''' Only values whose default is not already NaN are saved.
	''' </summary>
	Private Sub FixInternalNumericValuesDefaultValues()

		Dim objectA As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(0), SmartSenseNumericValue)
		Dim objectB As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(1), SmartSenseNumericValue)
		Dim objectC As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(2), SmartSenseNumericValue)
		Dim objectE As SmartSenseNumericValue = TryCast(Me.ValueManager.GetValue(4), SmartSenseNumericValue)


		' Double.IsNaN is needed here because every comparison with NaN is false. A test such as
		' DefaultValue.Value <> Double.NaN would be true for every value and would resave them all
		' on each run.
		Dim fixA As Boolean = (objectA IsNot Nothing) AndAlso (Not Double.IsNaN(objectA.DefaultValue.Value))
		Dim fixB As Boolean = (objectB IsNot Nothing) AndAlso (Not Double.IsNaN(objectB.DefaultValue.Value))
		Dim fixC As Boolean = (objectC IsNot Nothing) AndAlso (Not Double.IsNaN(objectC.DefaultValue.Value))
		Dim fixE As Boolean = (objectE IsNot Nothing) AndAlso (Not Double.IsNaN(objectE.DefaultValue.Value))

		If Not (fixA OrElse fixB OrElse fixC OrElse fixE) Then Exit Sub

		If (fixA) Then
			objectA.DefaultValue.Value = Double.NaN
			objectA.Save()
		End If

		If (fixB) Then
			objectB.DefaultValue.Value = Double.NaN
			objectB.Save()
		End If

		If (fixC) Then
			objectC.DefaultValue.Value = Double.NaN
			objectC.Save()
		End If

		If (fixE) Then
			objectE.DefaultValue.Value = Double.NaN
			objectE.Save()
		End If

	End Sub


End Class

''' <summary>
''' Carries the SmartSenseValue whose property changed, along with the property and its old and new
''' values. The second constructor also hands sourceEvent to the base.
''' </summary>
Public Class SmartSenseValuePropertyChangedEventArgs
	Inherits PropertyValueChangedEventArgs

	Private m_Value As SmartSenseValue

	Public ReadOnly Property Value As SmartSenseValue
		Get
			Return Me.m_Value
		End Get
	End Property

	Public Sub New(value As SmartSenseValue, prop As ObjectProperty, oldValue As Object, newValue As Object)
		MyBase.New(prop, oldValue, newValue)
		Me.m_Value = value
	End Sub

	Public Sub New(value As SmartSenseValue, prop As ObjectProperty, sourceEvent As PropertyValueChangedEventArgs, oldValue As Object, newValue As Object)
		MyBase.New(prop, sourceEvent, oldValue, newValue)
		Me.m_Value = value
	End Sub


End Class

End Namespace
