' Synchronizes a SmartSense common resource from device JSON. After the base properties, it
' rebuilds the resource's enumeration mapping from the "enumerations" node, then its values from
' four value sections. Both passes remove the replaceable entries, import from the JSON, and in a
' Finally block put back what the project still needs, so a failed import does not leave the
' resource stripped. Enumerations are read before values, so the enumeration restore sees the
' values as they stood before this read. The description is never taken from the JSON.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
	<ObjectAttributeProvider(GetType(IP2SmartSenseCommonResourceJsonAttributeProvider))>
	Public Class IP2SmartSenseCommonResourceJsonReader
		Inherits IPResourceJsonReader

#Region "Private Properties"

		''' <summary>
		''' Holds the project's system enumerations. ProjectSystemEnumerations fills it on first use
		''' and keeps it for the life of this reader instance.
		''' </summary>
		Private m_ProjectSystemEnumerations As List(Of SmartSenseEnumeration) = Nothing

#End Region

#Region "Public Properties"

		Public Property ObjectToRead As IP2SmartSenseCommonResource
			Get
				Return DirectCast(MyBase.ObjectToRead, IP2SmartSenseCommonResource)
			End Get
			Set(value As IP2SmartSenseCommonResource)
				MyBase.ObjectToRead = value
			End Set
		End Property

		Private ReadOnly Property ProjectSystemEnumerations As List(Of SmartSenseEnumeration)
			Get
				If m_ProjectSystemEnumerations Is Nothing Then
					m_ProjectSystemEnumerations = ObjectToRead.EnumerationManager.GetSystemEnumerations()
				End If
				Return m_ProjectSystemEnumerations
			End Get
		End Property

#End Region

#Region "Public"

		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(IP2SmartSenseCommonResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub ReadVirtualPropertiesFromJObject(rootNode As JContainer)
			MyBase.ReadVirtualPropertiesFromJObject(rootNode)
			ReadEnumerations(rootNode)
			ReadValues(rootNode)
		End Sub

		Protected Overrides Sub ReadDescriptionFromJObject(rootNode As JContainer)
			' Do nothing: we keep the current resource description since description is a property that can not be changed by the user.
		End Sub

		Private Sub ReadEnumerations(rootNode As JContainer)
			' A missing "enumerations" node leaves the current mapping untouched. A present but
			' empty node still clears every non-system mapping before the restore.
			Dim enumerationsNode As JContainer = JsonTools.SelectToken(Of JContainer)(rootNode, "enumerations")
			If enumerationsNode Is Nothing Then
				Exit Sub
			End If

			' Parsing happens before the Try, so a malformed or repeated key throws before
			' anything is cleared.
			Dim enumerations As SortedDictionary(Of Integer, Enumeration) = GetEnumerationsFromJObject(enumerationsNode)
			Try
				ClearProjectSmartSenseEnumerations()

				For Each deviceEnumeration As KeyValuePair(Of Integer, Enumeration) In enumerations
					Dim deviceEnumerationIndex As Integer = deviceEnumeration.Key
					Dim deviceEnumerationObject As Enumeration = deviceEnumeration.Value
					' Indexes held by a system enumeration are skipped, so the system entries kept
					' by ClearProjectSmartSenseEnumerations are not overwritten from the device.
					If Not ProjectSystemEnumerations.Any(Function(e) e.Index = deviceEnumerationIndex) Then
						ImportDeviceEnumeration(deviceEnumerationIndex, deviceEnumerationObject)
					End If
				Next
			Finally
				RestoreMissingProjectSmartSenseEnumerations()
			End Try
		End Sub

		''' <summary>
		''' Reads the one-based "key" property and returns it zero-based: "3" gives 2 and "0" gives
		''' -1. A missing or non-integer key throws JSonReadException.
		''' </summary>
		Private Function GetEnumerationIndexFromJObject(node As JContainer) As Integer
			Dim jsonId As String = "key"
			Dim indexAsString As String = String.Empty
			Dim enumerationIndex As Integer = 0
			If JsonTools.ReadIfAvailable(node, jsonId, indexAsString) Then
				If Not Integer.TryParse(indexAsString, enumerationIndex) Then
					Throw New JSonReadException(node, jsonId, String.Format("Invalid enumeration {0}.", jsonId))
				End If
			Else
				Throw New JSonReadException(node, jsonId, String.Format("Unable to read the enumeration {0}.", jsonId))
			End If

			Return enumerationIndex - 1
		End Function

		Private Function GetEnumerationsFromJObject(node As JContainer) As SortedDictionary(Of Integer, Enumeration)
			Dim enumerations As SortedDictionary(Of Integer, Enumeration) = New SortedDictionary(Of Integer, Enumeration)()

			For Each currentEnumeration As JToken In CType(node, JToken).Children(Of JProperty)().Values()
				Dim enumerationIndex As Integer = GetEnumerationIndexFromJObject(currentEnumeration)
				' Keys of 0 or less give negative indexes and are dropped. A repeated key makes
				' SortedDictionary.Add throw ArgumentException.
				If enumerationIndex >= 0 Then
					Dim newEnumeration As Enumeration = New Enumeration()

					ObjectJsonHelper.ReadFromJToken(newEnumeration, currentEnumeration, False, ReaderResolver)
					enumerations.Add(enumerationIndex, newEnumeration)
				End If
			Next

			Return enumerations
		End Function

		Private Sub ImportDeviceEnumeration(deviceEnumerationIndex As Integer, deviceEnumeration As Enumeration)
			Dim enumerationManager As SmartSenseEnumerationManager = ObjectToRead.EnumerationManager
			Dim projectEnumerations As CustomEnumerationManager = ObjectToRead.Project.CustomEnumerations
			' Prefers a similar project enumeration that is not yet mapped in this resource's
			' manager. Each import maps its pick, so two device indexes in one read never share a
			' project enumeration.
			Dim projectEnumeration As Enumeration = GetProjectSimilarEnumerations(deviceEnumeration).FirstOrDefault(Function(e) Not enumerationManager.EnumerationExists(e.FullKey))

			If projectEnumeration Is Nothing Then
				' With no free similar enumeration, a copy of the device enumeration becomes a new
				' project custom enumeration.
				projectEnumeration = CreateProjectCustomEnumeration(deviceEnumeration)
			End If

			enumerationManager.AddEnumeration(deviceEnumerationIndex, projectEnumeration.FullKey)
		End Sub

		''' <summary>
		''' Removes each mapped enumeration whose index is not a system one. Iterating a ToList copy
		''' lets RemoveEnumeration change the collection inside the loop.
		''' </summary>
		Private Sub ClearProjectSmartSenseEnumerations()
			Dim enumerationManager As SmartSenseEnumerationManager = ObjectToRead.EnumerationManager
			For Each projectEnumeration As SmartSenseEnumeration In enumerationManager.Enumerations.ToList()
				If Not ProjectSystemEnumerations.Any(Function(e) e.Index = projectEnumeration.Index) Then
					enumerationManager.RemoveEnumeration(projectEnumeration.Index)
				End If
			Next
		End Sub

		''' <summary>
		''' Re-adds by full key any enumeration that an enumeration value refers to but that is no
		''' longer mapped, so those values keep a mapped enumeration.
		''' </summary>
		Private Sub RestoreMissingProjectSmartSenseEnumerations()
			Dim valueManager As SmartSenseValueManager = ObjectToRead.ValueManager
			Dim enumerationManager As SmartSenseEnumerationManager = ObjectToRead.EnumerationManager
			For Each projectValue As SmartSenseEnumerationValue In valueManager.GetValues(Of SmartSenseEnumerationValue)()
				Dim projectEnumerationFullKey As String = projectValue.Enumeration.Value.EnumerationFullKey.Value
				If Not enumerationManager.EnumerationExists(projectEnumerationFullKey) Then
					enumerationManager.AddEnumeration(projectEnumerationFullKey)
				End If
			Next
		End Sub

		''' <summary>
		''' Candidates are the project enumerations EnumerationHelper finds similar under the listed
		''' prefixes, minus any that back a system enumeration, so an import never maps onto a
		''' system enumeration.
		''' </summary>
		Private Function GetProjectSimilarEnumerations(deviceEnumeration As Enumeration) As List(Of Enumeration)
			Dim similarEnumerations As List(Of Enumeration) = New List(Of Enumeration)()
			Dim ownerProject As Project = ObjectToRead.Project
			Dim prefix As String() = {"GE", "DE", "CE"}

			similarEnumerations.AddRange(EnumerationHelper.GetSimilarEnumerations(ownerProject, prefix, deviceEnumeration, EnumerationCompareOptions.Default))

			For Each projectSystemEnumeration As SmartSenseEnumeration In ProjectSystemEnumerations
				Dim projectEnumeration As Enumeration = EnumerationHelper.GetEnumeration(ownerProject, projectSystemEnumeration.FullKey)
				If Not projectEnumeration Is Nothing AndAlso similarEnumerations.Contains(projectEnumeration) Then
					similarEnumerations.Remove(projectEnumeration)
				End If
			Next

			Return similarEnumerations
		End Function

		Private Function CreateProjectCustomEnumeration(deviceEnumeration As Enumeration) As Enumeration
			Dim projectEnumerations As CustomEnumerationManager = ObjectToRead.Project.CustomEnumerations
			Dim projectEnumeration As Enumeration = deviceEnumeration.Clone()

			' The clone keeps the device name unless the project already uses it; in that case
			' GenerateEnumerationName supplies the name.
			If projectEnumerations.EnumerationNameExists(projectEnumeration.Name) Then
				projectEnumeration.Name = projectEnumerations.GenerateEnumerationName(projectEnumeration.Name)
			End If

			projectEnumerations.Enumerations.Add(projectEnumeration)
			Return projectEnumeration
		End Function

		''' <summary>
		''' Snapshots the current values before clearing, so they can be reused when index and type
		''' match, or restored when the device omits them. The restore runs even on failure, but
		''' Save runs only when no exception escapes.
		''' </summary>
		Private Sub ReadValues(rootNode As JContainer)
			Dim valueManager As SmartSenseValueManager = ObjectToRead.ValueManager
			Dim previousSmartSenseValues As List(Of SmartSenseValue) = valueManager.Values.ToList()
			Dim deviceValueNodeInfo As SortedDictionary(Of Integer, JContainer) = GetValueNodesInfoFromJObject(rootNode)

			Try
				ClearProjectSmartSenseValues(valueManager)
				ImportDeviceValues(valueManager, deviceValueNodeInfo, previousSmartSenseValues)
			Finally
				RestoreMissingProjectSmartSenseValues(valueManager, previousSmartSenseValues)
			End Try

			valueManager.Save()
		End Sub

		''' <summary>
		''' Merges the four sections into one map keyed by zero-based index. An index repeated
		''' across sections makes Add throw, so indexes must be unique over all sections.
		''' </summary>
		Private Function GetValueNodesInfoFromJObject(rootNode As JObject) As SortedDictionary(Of Integer, JContainer)
			Dim valueNodes As SortedDictionary(Of Integer, JContainer) = New SortedDictionary(Of Integer, JContainer)()

			For Each nodeName As String In {"internal-values", "system-values", "global-values", "local-values"}
				For Each valueNode As KeyValuePair(Of Integer, JContainer) In GetValueNodesInfoFromJObject(rootNode, nodeName)
					valueNodes.Add(valueNode.Key, valueNode.Value)
				Next
			Next

			Return valueNodes
		End Function

		''' <summary>
		''' A missing section contributes nothing. Each child property value must be an object
		''' carrying a "key".
		''' </summary>
		Private Function GetValueNodesInfoFromJObject(rootNode As JObject, nodeName As String) As SortedDictionary(Of Integer, JContainer)
			Dim valueNodes As SortedDictionary(Of Integer, JContainer) = New SortedDictionary(Of Integer, JContainer)()
			Dim valuesNode As JContainer = JsonTools.SelectToken(Of JContainer)(rootNode, nodeName)
			If Not valuesNode Is Nothing Then
				For Each currentValue As JContainer In CType(valuesNode, JToken).Children(Of JProperty)().Values(Of JContainer)()
					valueNodes.Add(GetValueIndexFromJObject(currentValue), currentValue)
				Next
			End If

			Return valueNodes
		End Function

		Private Sub ImportDeviceValues(valueManager As SmartSenseValueManager, valueNodesInfo As SortedDictionary(Of Integer, JContainer), previousValues As List(Of SmartSenseValue))
			For Each currentValueNodeInfo As KeyValuePair(Of Integer, JContainer) In valueNodesInfo
				Dim deviceValueIndex As Integer = currentValueNodeInfo.Key
				Dim currentValueNode As JContainer = currentValueNodeInfo.Value
				Dim deviceValueType As SmartSenseValueType = GetValueTypeFromJObject(currentValueNode)

				Dim value As SmartSenseValue = valueManager.GetValue(deviceValueIndex)
				' A value still present after clearing (one not configurable by the user) is kept
				' if its type matches. Otherwise a previous value with the same index and type is
				' reused before the factory creates a new one.
				If value Is Nothing OrElse value.Type <> deviceValueType Then
					value = previousValues.FirstOrDefault(Function(v) v.Index = deviceValueIndex AndAlso v.Type = deviceValueType)

					If value Is Nothing Then
						value = valueManager.Factory.CreateValue(deviceValueType, deviceValueIndex)
					End If

					valueManager.AddValue(value)
				End If

				ObjectJsonHelper.ReadFromJToken(value, currentValueNode, ReaderResolver)
				' Dropping the read value from the snapshot stops
				' RestoreMissingProjectSmartSenseValues from inserting it again.
				previousValues.Remove(value)
			Next
		End Sub

		''' <summary>
		''' Uses the same one-based to zero-based conversion as enumeration keys ("1" gives 0), but
		''' negative results are not filtered here.
		''' </summary>
		Private Function GetValueIndexFromJObject(node As JContainer) As Integer
			Dim jsonId As String = "key"
			Dim indexAsString As String = String.Empty
			Dim valueIndex As Integer = 0
			If JsonTools.ReadIfAvailable(node, jsonId, indexAsString) Then
				If Not Integer.TryParse(indexAsString, valueIndex) Then
					Throw New JSonReadException(node, jsonId, String.Format("Invalid value {0}.", jsonId))
				End If
			Else
				Throw New JSonReadException(node, jsonId, String.Format("Unable to read the value {0}.", jsonId))
			End If

			Return valueIndex - 1
		End Function

		Private Function GetValueTypeFromJObject(node As JContainer) As SmartSenseValueType
			Dim jsonId As String = "type"
			Dim typeName As String = String.Empty
			Dim valueType As SmartSenseValueType = 0
			If JsonTools.ReadIfAvailable(node, jsonId, typeName) Then
				' Enum.TryParse accepts a case-sensitive SmartSenseValueType member name or a
				' numeric string.
				If Not [Enum].TryParse(typeName, valueType) Then
					Throw New JSonReadException(node, jsonId, String.Format("Invalid value {0}.", jsonId))
				End If
			Else
				Throw New JSonReadException(node, jsonId, String.Format("Unable to read the value {0}.", jsonId))
			End If

			Return valueType
		End Function

		Private Sub ClearProjectSmartSenseValues(valueManager As SmartSenseValueManager)
			' Removes only user-configurable values. The others stay in place and can be matched
			' by index in ImportDeviceValues.
			For Each currentValue As SmartSenseValue In valueManager.Values.ToList()
				If currentValue.IsConfigurableByUser Then
					valueManager.RemoveValue(currentValue)
				End If
			Next
		End Sub

		Private Sub RestoreMissingProjectSmartSenseValues(valueManager As SmartSenseValueManager, previousValues As List(Of SmartSenseValue))
			For Each valueToRestore As SmartSenseValue In previousValues
				If Not valueManager.ValueExists(valueToRestore.Index) Then
					' Puts each unsupplied previous value back in index order: it goes before the
					' first value with a higher index, or is appended. With indexes 0, 2, 5 and 3
					' to restore, 5 sits at position 2, giving 0, 2, 3, 5. This relies on Values
					' being sorted by index.
					Dim nextValue As SmartSenseValue = valueManager.Values.FirstOrDefault(Function(v) v.Index > valueToRestore.Index)
					Dim nextValueIndex As Integer = If(nextValue Is Nothing, valueManager.Values.Count, valueManager.Values.IndexOf(nextValue))

					valueManager.Values.Insert(nextValueIndex, valueToRestore)
				End If
			Next
		End Sub

#End Region

	End Class
End Namespace
