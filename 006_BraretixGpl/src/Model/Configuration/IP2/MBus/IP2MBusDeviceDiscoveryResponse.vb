' Reads the IP2 discovery start response. The reader claims the response type and all its
' subclasses, and the attribute provider it is bound to maps the response's JobId to the device's
' "job" field. Everything else follows the inherited component definitions.
Imports System.Diagnostics.CodeAnalysis
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP2.MBus
<ObjectAttributeProvider(GetType(IP2MBusDeviceDiscoveryResponseJsonAttributeProvider))>
Public Class IP2MBusDeviceDiscoveryResponseJsonReader
	Inherits ComponentJsonReader

	Public Overloads Property ObjectToRead() As IP2MBusDeviceDiscoveryResponse
		Get
			Return DirectCast(MyBase.ObjectToRead, IP2MBusDeviceDiscoveryResponse)
		End Get
		Set(value As IP2MBusDeviceDiscoveryResponse)
			MyBase.ObjectToRead = value
		End Set
	End Property

	Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
		Return GetType(IP2MBusDeviceDiscoveryResponse).IsAssignableFrom(objectType)
	End Function
End Class


Public Class IP2MBusDeviceDiscoveryResponseJsonAttributeProvider
	Inherits ComponentJsonAttributeProvider

	Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
		Return GetType(IP2MBusDeviceDiscoveryResponse).IsAssignableFrom(objectType)
	End Function


	''' <summary>
	''' The base definitions are applied first. Only JobId is renamed, so reading a reply such as
	''' {"job":"17"} sets JobId to "17", which the manager can later use to query or cancel that
	''' job.
	''' </summary>
	Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
		' Get base attributes definition
		MyBase.GetPropertiesAttributes(container, propertyAttributes)

		' Define specific attributes definition
		Dim serializableContainer As IP2MBusDeviceDiscoveryResponse = TryCast(container, IP2MBusDeviceDiscoveryResponse)
		If serializableContainer IsNot Nothing Then
			propertyAttributes.AddAttribute(serializableContainer.JobId, New JsonPropertyNameAttribute("job"))
		End If
	End Sub
End Class
End Namespace
