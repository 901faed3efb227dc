Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Configuration.IP2
	''' <summary>
	''' Provides the information of InternalSensor definitions
	''' </summary>
	<ObjectXmlReader(GetType(IP2InternalSensorDefinitionInfoXmlReader))>
	Public Class IP2ReadableInternalSensorDefinitionInfo
		Implements IIP2InternalSensorDefinitionInfo
		Implements IReadableObject

		''' <inheritdoc/>
		Public Property Id As Integer Implements IIP2InternalSensorDefinitionInfo.Id
		''' <inheritdoc/>
		Public Property Name As String Implements IIP2InternalSensorDefinitionInfo.Name
		''' <inheritdoc/>
		Public Property DeviceModelType As String Implements IIP2InternalSensorDefinitionInfo.DeviceModelType
		''' <inheritdoc/>
		Public Property Sensors As New IP2InternalSensorInfoCollection() Implements IIP2InternalSensorDefinitionInfo.Sensors
	End Class

	''' <summary>
	''' A collection of InternalSensor definitions
	''' </summary>
	<ObjectXmlReader(GetType(IP2InternalSensorDefinitionInfoCollectionXmlReader))>
	Public Class IP2InternalSensorDefinitionInfoCollection
		Inherits List(Of IIP2InternalSensorDefinitionInfo)
		Implements IReadableObject

		''' <inheritdoc/>
		Public Sub New()
		End Sub

		''' <inheritdoc/>
		Public Sub New(definitions As IEnumerable(Of IIP2InternalSensorDefinitionInfo))
			' Adds the given definitions in enumeration order; passing Nothing throws.
			For Each definition In definitions
				Me.Add(definition)
			Next
		End Sub

		''' <summary>
		''' Gets the definition object associated to the given Id
		''' </summary>
		''' <param name="id">The Id of the definition object to retrieve</param>
		''' <returns>The with the given Id, nothing if no such definition object found</returns>
		Public Function GetDefinitionFromId(id As Integer) As IIP2InternalSensorDefinitionInfo
			' With duplicate ids the first definition in list order wins; returns Nothing when
			' none matches.
			Return Me.FirstOrDefault(Function(d) d.Id = id)
		End Function

		''' <summary>
		''' Gets the definition object associated to the given name
		''' </summary>
		''' <param name="name">The name of the definition to retrieve</param>
		''' <returns>The definition with the given name, nothing if no such definition found</returns>
		Public Function GetDefinitionFromName(name As String) As IIP2InternalSensorDefinitionInfo
			' Names compare ordinally, ignoring case, so "Room" and "ROOM" match; the first match
			' is returned.
			Return Me.FirstOrDefault(Function(d) String.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase))
		End Function

		''' <summary>
		''' Gets all the definition object that applies to the given deviceModelType
		''' </summary>
		''' <param name="deviceModelType">The deviceModelType for which the definitions are required</param>
		''' <returns>A collection of all the definition object that apply to the given deviceModelType</returns>
		Public Function GetDefinitionsFromDeviceModelType(deviceModelType As String) As IP2InternalSensorDefinitionInfoCollection
			' Always returns a new collection, empty when no definition matches; it holds the same
			' definition objects as this one.
			Return New IP2InternalSensorDefinitionInfoCollection(Me.Where(Function(d) String.Equals(d.DeviceModelType, deviceModelType, StringComparison.OrdinalIgnoreCase)))
		End Function

	End Class

	''' <summary>
	''' Provides the support for reading collection of <see cref="IIP2InternalSensorInfo"/>
	''' </summary>
	Public Class IP2InternalSensorDefinitionInfoCollectionXmlReader
		Inherits GenericXmlReader(Of IP2InternalSensorDefinitionInfoCollection)

		Protected Overrides Sub InternalReadFromXmlNode(node As XmlNode, inContainerNode As Boolean)
			Dim definitionsNode As XmlNode = node
			If (inContainerNode) Then
				'Support for reading from itemNodesContainerKey node
				definitionsNode = node.SelectSingleNode("Definitions")
				If (definitionsNode Is Nothing) Then
					Throw New ArgumentException("The given Xml node doesn't contain a Definitions node.")
				End If
			End If

			' A node with no Definition children yields no entries and no error.
			For Each definitionNode As XmlNode In definitionsNode.SelectNodes("Definition")
				Dim definition = New IP2ReadableInternalSensorDefinitionInfo()
				ObjectXmlHelper.ReadFromXmlNode(definition, definitionNode)
				ObjectToRead.Add(definition)
			Next
		End Sub
	End Class

	Public Class IP2InternalSensorDefinitionInfoXmlReader
		Inherits GenericXmlReader(Of IP2ReadableInternalSensorDefinitionInfo)

		Protected Overrides Sub InternalReadFromXmlNode(ByVal node As XmlNode, ByVal inContainerNode As Boolean)
			' Id, name, model type and sensors are read in that order; a failure part way leaves
			' the properties already read set on ObjectToRead.
			If (inContainerNode) Then
				Throw New NotImplementedException(String.Format("{0} does not support reading from inner container node", GetType(IP2InternalSensorDefinitionInfoXmlReader).Name))
			End If

			'Load Id attribute
			ReadIdFromXmlNode(node)

			'Load Name attribute
			ReadNameFromXmlNode(node)

			'Load DeviceModelType attribute
			ReadDeviceModelTypeFromXmlNode(node)

			'Load Supported sensors
			ReadSensorsFromXmlNode(node)
		End Sub

		Private Sub ReadIdFromXmlNode(node As XmlNode)
			Dim id As Integer
			' A missing id attribute or one that does not parse as Integer throws, e.g. "12" is
			' accepted, "12a" is not.
			If (Not Integer.TryParse(XmlTools.GetAttributeValue("id", node, Nothing), id)) Then
				Throw New ArgumentException("The given Xml node doesn't contain a valid id attribute.")
			End If

			ObjectToRead.Id = id
		End Sub

		Private Sub ReadNameFromXmlNode(node As XmlNode)
			Dim name As String = XmlTools.GetAttributeValue("name", node, Nothing)
			If (String.IsNullOrEmpty(name)) Then
				Throw New ArgumentException("The given Xml node doesn't contain a valid name attribute.")
			End If

			ObjectToRead.Name = name
		End Sub

		Private Sub ReadDeviceModelTypeFromXmlNode(node As XmlNode)
			Dim deviceModelType As String = XmlTools.GetAttributeValue("deviceModelType", node, Nothing)
			If (String.IsNullOrEmpty(deviceModelType)) Then
				Throw New ArgumentException("The given Xml node doesn't contain a valid deviceModelType attribute.")
			End If

			ObjectToRead.DeviceModelType = deviceModelType
		End Sub

		Private Sub ReadSensorsFromXmlNode(node As XmlNode)
			' Each child element's name is the sensor key; at least one child is required.
			Dim supportedSensorNodes As XmlNodeList = node.SelectNodes("./SupportedSensors/*")
			If (supportedSensorNodes.Count = 0) Then
				Throw New ArgumentException("The given Xml node doesn't contain valid SupportedSensors sub-elements")
			End If

			Dim supportedSensors As New IP2InternalSensorInfoCollection()
			For Each supportedSensorNode As XmlNode In supportedSensorNodes
				' Unknown keys and sensors that are not IP2ReadableInternalSensorInfo both give
				' Nothing here and throw below.
				Dim sensor As IP2ReadableInternalSensorInfo = DirectCast(TryCast(IP2InternalSensorsManager.Sensors.GetSensorFromKey(supportedSensorNode.Name), IP2ReadableInternalSensorInfo)?.Clone(), IP2ReadableInternalSensorInfo)
				If (sensor Is Nothing) Then
					'This can either be an invalid Sensor node or a valid one that isn't handled by GFX
					Throw New ArgumentException(String.Format("The given Xml node contains an invalid sensor reference. '{0}' is an invalid sensor key", supportedSensorNode.Name))
				End If

				'Load DefaultVisible attribute
				Dim defaultVisible As Boolean
				' A missing attribute counts as "True"; Boolean.TryParse accepts only true/false
				' in any case, so "1" or "yes" throws.
				If (Not Boolean.TryParse(XmlTools.GetAttributeValue("defaultVisible", supportedSensorNode, "True"), defaultVisible)) Then
					Throw New ArgumentException("The given Xml node doesn't contain a valid defaultVisible attribute.")
				End If

				sensor.DefaultVisible = defaultVisible

				supportedSensors.Add(sensor)
			Next

			' The list replaces Sensors only after every sensor has been read, so a failure leaves
			' the previous Sensors unchanged.
			ObjectToRead.Sensors = supportedSensors
		End Sub
	End Class

End Namespace
