' Defines the IP2 points-discovery parameter type and how it is written to JSON. The class carries
' an attribute that selects the writer, and the writer in turn carries an attribute that selects
' the provider. The provider keeps the base definitions but hides Name and sends AppResetSubCode
' as "app-reset-sub-code".
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Json

Namespace Model.Configuration.IP2.MBus
Public Class IP2MBusDevicePointsDiscoveryRequestParametersJsonAttributeProvider
	Inherits ComponentJsonAttributeProvider

	Public Overrides Function CanProvide(objectType As Type) As Boolean
		Return GetType(IP2MBusDevicePointsDiscoveryRequestParameters).IsAssignableFrom(objectType)
	End Function

	''' <summary>
	''' The base definitions go first, so the two IP2 entries are added on top of them.
	''' </summary>
	Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
		' Get base attributes definition
		MyBase.GetPropertiesAttributes(container, propertyAttributes)

		' Define specific attributes definition for IP2MBusDevicePointsDiscoveryRequestParameters
		Dim serializableContainer As IP2MBusDevicePointsDiscoveryRequestParameters = TryCast(container, IP2MBusDevicePointsDiscoveryRequestParameters)
		If serializableContainer IsNot Nothing Then
			propertyAttributes.AddAttribute(serializableContainer.Name, New JsonVisibleAttribute(False))
			propertyAttributes.AddAttribute(serializableContainer.AppResetSubCode, New JsonPropertyNameAttribute("app-reset-sub-code"))
		End If
	End Sub
End Class

<ObjectAttributeProvider(GetType(IP2MBusDevicePointsDiscoveryRequestParametersJsonAttributeProvider))>
Public Class IP2MBusDevicePointsDiscoveryRequestParametersJsonWriter
	Inherits ComponentJsonWriter
	''' <summary>
	''' Shadows the base property with the IP2 type, so the cast fails if the writer is given any
	''' other object.
	''' </summary>
	Public Overloads Property ObjectToWrite() As IP2MBusDevicePointsDiscoveryRequestParameters
		Get
			Return DirectCast(MyBase.ObjectToWrite, IP2MBusDevicePointsDiscoveryRequestParameters)
		End Get
		Set(value As IP2MBusDevicePointsDiscoveryRequestParameters)
			MyBase.ObjectToWrite = value
		End Set
	End Property

	''' <summary>
	''' IsAssignableFrom also accepts subclasses, so derived parameter types are written with these
	''' same names.
	''' </summary>
	Public Overrides Function CanWrite(objectType As Type) As Boolean
		Return GetType(IP2MBusDevicePointsDiscoveryRequestParameters).IsAssignableFrom(objectType)
	End Function
End Class

''' <summary>
''' Adds no members; the attribute alone switches its serialization to the IP2 names above.
''' </summary>
<ObjectJsonWriterAttribute(GetType(IP2MBusDevicePointsDiscoveryRequestParametersJsonWriter))>
Public Class IP2MBusDevicePointsDiscoveryRequestParameters
	Inherits Braretix.Gpl.Model.Configuration.IP.MBus.MBusDevicePointsDiscoveryRequestParameters
End Class
End Namespace
