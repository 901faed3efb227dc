Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Configuration.IP

	''' <summary>
	''' Adjusts the catalogue property definitions of a light or sunblind output resource and reacts to
	''' its property changes. The handler is named in the catalogue ("propertyChangeHandler") and
	''' created through <see cref="LightAndSunblindResourcePropertyChangeManager"/>.
	''' </summary>
	Public MustInherit Class LightAndSunblindResourcePropertyChangeHandler

		Private m_Resource As ConfigurableResource

		Protected Sub New(resource As ConfigurableResource)
			m_Resource = resource
		End Sub

		Public ReadOnly Property Resource As ConfigurableResource
			Get
				Return m_Resource
			End Get
		End Property

		''' <summary>
		''' Called for every property change of the resource.
		''' </summary>
		Public Overridable Sub HandlePropertyChanged(e As ResourcePropertyChangedEventArgs)
		End Sub

		''' <summary>
		''' The properties whose definition may be turned into an enumeration.
		''' </summary>
		Public Overridable Function GetEnumTypeEligibleProperties() As List(Of ObjectProperty)
			Return New List(Of ObjectProperty)
		End Function

		''' <summary>
		''' Puts the adjusted definitions into the catalogue's list: an entry bound to the same property
		''' is replaced in place, the others are added.
		''' </summary>
		Public Overridable Sub AdjustProperties(propertiesInfo As List(Of LightAndSunblindPropertyInfo))
			For Each newProp As LightAndSunblindPropertyInfo In Me.GetAdjustedPropertiesInfo()
				If newProp IsNot Nothing Then
					Dim existingProp As LightAndSunblindPropertyInfo = propertiesInfo.FirstOrDefault(Function(pi) String.Equals(pi.BoundProperty, newProp.BoundProperty))
					If existingProp Is Nothing Then
						propertiesInfo.Add(newProp)
					Else
						propertiesInfo(propertiesInfo.IndexOf(existingProp)) = newProp
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' The definitions this handler sets: colour management and dimming management.
		''' </summary>
		Protected Overridable Function GetAdjustedPropertiesInfo() As List(Of LightAndSunblindPropertyInfo)
			Dim colorNode As XmlNode = XmlTools.AppendElement(New XmlDocument(), Me.GetColorManagementElementName())
			XmlTools.SetAttributeValue("type", colorNode, "enum")
			XmlTools.SetAttributeValue("name", colorNode, "Color management")
			XmlTools.SetAttributeValue("bindTo", colorNode, "ColorManagement")
			XmlTools.SetAttributeValue("values", colorNode, Me.GetEncodedColorManagementEnumValues())
			XmlTools.SetAttributeValue("value", colorNode, Me.GetColorManagementDefaultValue().ToString())

			Dim dimmingNode As XmlNode = XmlTools.AppendElement(New XmlDocument(), Me.GetDimmingManagementElementName())
			XmlTools.SetAttributeValue("type", dimmingNode, "enum")
			XmlTools.SetAttributeValue("name", dimmingNode, "Dimming management")
			XmlTools.SetAttributeValue("bindTo", dimmingNode, "DimmingManagement")
			XmlTools.SetAttributeValue("values", dimmingNode, Me.GetEncodedDimmingManagementEnumValues())
			XmlTools.SetAttributeValue("value", dimmingNode, CInt(LightDimmingManagement.DaliTransition).ToString())

			Return New List(Of LightAndSunblindPropertyInfo) From {New LightAndSunblindPropertyInfo(colorNode), New LightAndSunblindPropertyInfo(dimmingNode)}
		End Function

		Protected Overridable Function GetColorManagementElementName() As String
			Return "UserProperty"
		End Function

		Protected Overridable Function GetDimmingManagementElementName() As String
			Return "UserProperty"
		End Function

		Protected Overridable Function GetEncodedColorManagementEnumValues() As String
			Return GetEncodedEnumValues(GetType(LightColorManagement))
		End Function

		Protected Overridable Function GetEncodedDimmingManagementEnumValues() As String
			Return "1=From 0 to 100%;2=From actual to next value;3=Dali transition"
		End Function

		Protected Overridable Function GetColorManagementDefaultValue() As Integer
			Return LightColorManagement.NoColor
		End Function

		''' <summary>
		''' Encodes every value of an enumeration as "value=description;value=description", the
		''' format of a catalogue's "values" attribute.
		''' </summary>
		Protected Shared Function GetEncodedEnumValues(enumType As Type) As String
			Return String.Join(";", [Enum].GetValues(enumType).Cast(Of Object).Select(Function(v) String.Format("{0}={1}", Convert.ToInt64(v), GetDescription(v))))
		End Function

		Private Shared Function GetDescription(value As Object) As String
			Dim attribute As DescriptionAttribute = value.GetType().GetField(value.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False).OfType(Of DescriptionAttribute).FirstOrDefault()
			Return If(attribute Is Nothing, value.ToString(), attribute.Description)
		End Function

	End Class

	''' <summary>
	''' Maps a handler name of the catalogue, per resource type, to its handler class and creates it.
	''' </summary>
	Public NotInheritable Class LightAndSunblindResourcePropertyChangeManager

		Private Shared ReadOnly m_HandlerTypes As New Dictionary(Of Type, Dictionary(Of String, Type))

		Private Sub New()
		End Sub

		Public Shared Sub RegisterPropertyChangeHandlerType(resourceType As Type, handlerName As String, handlerType As Type)
			SyncLock m_HandlerTypes
				If Not m_HandlerTypes.ContainsKey(resourceType) Then
					m_HandlerTypes.Add(resourceType, New Dictionary(Of String, Type)(StringComparer.InvariantCultureIgnoreCase))
				End If
				m_HandlerTypes(resourceType)(handlerName) = handlerType
			End SyncLock
		End Sub

		''' <summary>
		''' Creates the handler registered under that name for the resource's type, Nothing when none is.
		''' </summary>
		Public Shared Function CreatePropertyChangeHandler(handlerName As String, resource As ConfigurableResource) As LightAndSunblindResourcePropertyChangeHandler
			Dim handlerType As Type = Nothing
			SyncLock m_HandlerTypes
				Dim handlers As Dictionary(Of String, Type) = Nothing
				If Not m_HandlerTypes.TryGetValue(resource.GetType(), handlers) OrElse Not handlers.TryGetValue(handlerName, handlerType) Then
					Return Nothing
				End If
			End SyncLock
			Return DirectCast(Activator.CreateInstance(handlerType, resource), LightAndSunblindResourcePropertyChangeHandler)
		End Function

	End Class

End Namespace
