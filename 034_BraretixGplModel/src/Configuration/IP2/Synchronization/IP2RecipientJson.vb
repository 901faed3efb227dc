' Maps a BACnet IP recipient to and from a JSON object whose "type" field selects one of three
' shapes: Device, Mstp or Ip. The attribute provider hides every recipient property from default
' serialization and gives the address fields their JSON names. The reader and writer then handle
' those fields by hand as virtual properties, nesting them under "object-identifier",
' "mstp-address" or "ip-address". Both classes use the provider, so the nested field names stay
' the same on read and write.
Option Strict On
Option Infer Off

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json

Namespace Configuration.IP2.Synchronization
''' <summary>
''' Supplies JSON attributes for BacnetIPRecipient and its subclasses, after the base component
''' attributes have been added.
''' </summary>
Public Class IP2RecipientJsonAttributeProvider
	Inherits ComponentJsonAttributeProvider

	Public Overrides Function CanProvide(objectType As System.Type) As Boolean
		Return GetType(IP.BacnetIPRecipient).IsAssignableFrom(objectType)
	End Function

	Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
		MyBase.GetPropertiesAttributes(container, propertyAttributes)

		Dim recipient As IP.BacnetIPRecipient = TryCast(container, IP.BacnetIPRecipient)

		' A container of any other type leaves the dictionary with the base attributes only.
		If Not recipient Is Nothing Then
			' Every recipient property is hidden, so the default property pass emits none of them.
			' Their values reach JSON only through the virtual-property code in the reader and
			' writer.
			propertyAttributes.AddAttribute(recipient.Name, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(recipient.RecipientType, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(recipient.AddressType, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(recipient.DeviceInstance, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(recipient.NetworkNumber, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(recipient.MSTPAddress, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(recipient.IPAddress, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(recipient.IPPort, New JsonVisibleAttribute(visible:=False))

			' These names apply to the nested fields. For example, DeviceInstance is written as
			' object-identifier/object-instance.
			propertyAttributes.AddAttribute(recipient.DeviceInstance, New JsonPropertyNameAttribute("object-instance"))
			propertyAttributes.AddAttribute(recipient.NetworkNumber, New JsonPropertyNameAttribute("network-number"))
			propertyAttributes.AddAttribute(recipient.MSTPAddress, New JsonPropertyNameAttribute("mac-address"))
			propertyAttributes.AddAttribute(recipient.IPAddress, New JsonPropertyNameAttribute("ip"))
			propertyAttributes.AddAttribute(recipient.IPPort, New JsonPropertyNameAttribute("port"))




		End If

	End Sub

End Class

''' <summary>
''' Reads a recipient by mapping the "type" field onto RecipientType and AddressType, then filling
''' only the fields nested under the matching object.
''' </summary>
<ObjectAttributeProviderAttribute(GetType(IP2RecipientJsonAttributeProvider))>
Public Class IP2RecipientJsonReader
	Inherits Braretix.Shared.Properties.ComponentJsonReader
    Public Property ObjectToRead As IP.BacnetIPRecipient
		Get
			Return DirectCast(MyBase.ObjectToRead, IP.BacnetIPRecipient)
		End Get
		Set(value As IP.BacnetIPRecipient)
			MyBase.ObjectToRead = value
		End Set
	End Property

    ''' <summary>
    ''' Returns False for every property. The reader therefore does not consult JsonVisibleAttribute
    ''' here, even though the provider marks every recipient property as hidden.
    ''' </summary>
    Protected Overrides Function ShouldPropertyConsiderJsonVisibleAttribute(prop As ObjectProperty) As Boolean
        Return False
    End Function

	Public Overrides Function CanRead(objectType As Type) As Boolean
		Return GetType(IP.BacnetIPRecipient).IsAssignableFrom(objectType)
	End Function

	''' <summary>
	''' Base virtual properties are read first, and the recipient type is resolved afterwards.
	''' </summary>
	Protected Overrides Sub ReadVirtualPropertiesFromJObject(rootNode As JContainer)
		MyBase.ReadVirtualPropertiesFromJObject(rootNode)

		' SelectToken returns the value token and its Parent is the enclosing JProperty. If "type"
		' is missing, the method returns early and leaves all recipient fields unchanged.
		Dim jToken As JProperty = TryCast(rootNode.SelectToken("type")?.Parent, JProperty)
		If jToken Is Nothing Then Exit Sub

		' The comparison ignores case, so "mstp" matches Mstp. A type value that matches no case
		' sets nothing.
		Select Case True
			Case String.Equals("Device", CStr(jToken.Value), StringComparison.OrdinalIgnoreCase)
				ObjectToRead.RecipientType.Value = IP.BacnetIPRecipientType.Device

				' Reads object-identifier.object-instance through a dotted JSON path. The
				' object-type the writer emits is not read back.
				ObjectPropertyJsonReader.TrySetPropertyValueFromJTokenPath(ObjectToRead.DeviceInstance, rootNode, $"object-identifier.{MyBase.AttributeResolver.GetJsonPropertyName(ObjectToRead.DeviceInstance)}", MyBase.AttributeResolver)

			Case String.Equals("Mstp", CStr(jToken.Value), StringComparison.OrdinalIgnoreCase)
				' Mstp and Ip both mean an Address recipient; AddressType tells the two apart.
				ObjectToRead.RecipientType.Value = IP.BacnetIPRecipientType.Address
				ObjectToRead.AddressType.Value = IP.BacnetIPRecipientAddressType.MSTP

				ObjectPropertyJsonReader.TrySetPropertyValueFromJTokenPath(ObjectToRead.NetworkNumber, rootNode, $"mstp-address.{MyBase.AttributeResolver.GetJsonPropertyName(ObjectToRead.NetworkNumber)}", MyBase.AttributeResolver)
				ObjectPropertyJsonReader.TrySetPropertyValueFromJTokenPath(ObjectToRead.MSTPAddress, rootNode, $"mstp-address.{MyBase.AttributeResolver.GetJsonPropertyName(ObjectToRead.MSTPAddress)}", MyBase.AttributeResolver)

			Case String.Equals("Ip", CStr(jToken.Value), StringComparison.OrdinalIgnoreCase)
				ObjectToRead.RecipientType.Value = IP.BacnetIPRecipientType.Address
				ObjectToRead.AddressType.Value = IP.BacnetIPRecipientAddressType.IP

				' The Ip shape reads three nested fields; the Mstp shape above reads two.
				ObjectPropertyJsonReader.TrySetPropertyValueFromJTokenPath(ObjectToRead.NetworkNumber, rootNode, $"ip-address.{MyBase.AttributeResolver.GetJsonPropertyName(ObjectToRead.NetworkNumber)}", MyBase.AttributeResolver)
				ObjectPropertyJsonReader.TrySetPropertyValueFromJTokenPath(ObjectToRead.IPAddress, rootNode, $"ip-address.{MyBase.AttributeResolver.GetJsonPropertyName(ObjectToRead.IPAddress)}", MyBase.AttributeResolver)
				ObjectPropertyJsonReader.TrySetPropertyValueFromJTokenPath(ObjectToRead.IPPort, rootNode, $"ip-address.{MyBase.AttributeResolver.GetJsonPropertyName(ObjectToRead.IPPort)}", MyBase.AttributeResolver)

		End Select

	End Sub
End Class

''' <summary>
''' Writes a recipient as the "type" field plus one nested object that matches its kind, which is
''' the inverse of the reader above.
''' </summary>
<ObjectAttributeProviderAttribute(GetType(IP2RecipientJsonAttributeProvider))>
Public Class IP2RecipientJsonWriter
	Inherits Braretix.Shared.Properties.ComponentJsonWriter
    Public Property ObjectToWrite As IP.BacnetIPRecipient
		Get
			Return DirectCast(MyBase.ObjectToWrite, IP.BacnetIPRecipient)
		End Get
		Set(value As IP.BacnetIPRecipient)
			MyBase.ObjectToWrite = value
		End Set
	End Property

	Public Overrides Function CanWrite(objectType As Type) As Boolean
		Return GetType(IP.BacnetIPRecipient).IsAssignableFrom(objectType)
	End Function

	Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
		MyBase.WriteVirtualPropertiesToJObject(rootNode)

		' The cases are tested in order. A Device recipient is handled first whatever its
		' AddressType holds. For any other recipient, AddressType alone chooses MSTP or IP. If
		' neither matches, only the base virtual properties are written.
		Select Case True
			Case ObjectToWrite.RecipientType.Value = IP.BacnetIPRecipientType.Device
				JsonTools.WriteElementValueFromPath(rootNode, "type", "Device")
				' object-type is always the literal "Device". The instance number comes from
				' DeviceInstance under the provider's name.
				JsonTools.WriteElementValueFromPath(rootNode, "object-identifier/object-type", "Device")

				JsonTools.WriteElementValueFromPath(rootNode, $"object-identifier/{MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.DeviceInstance)}", ObjectToWrite.DeviceInstance.Value)


			' Paths here use "/" separators, while the reader uses dotted JSONPath expressions for
			' the same nested fields.
			Case ObjectToWrite.AddressType.Value = IP.BacnetIPRecipientAddressType.MSTP
				JsonTools.WriteElementValueFromPath(rootNode, "type", "Mstp")

				JsonTools.WriteElementValueFromPath(rootNode, $"mstp-address/{MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.NetworkNumber)}", ObjectToWrite.NetworkNumber.Value)
				JsonTools.WriteElementValueFromPath(rootNode, $"mstp-address/{MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.MSTPAddress)}", ObjectToWrite.MSTPAddress.Value)

			Case ObjectToWrite.AddressType.Value = IP.BacnetIPRecipientAddressType.IP
				JsonTools.WriteElementValueFromPath(rootNode, "type", "Ip")
				JsonTools.WriteElementValueFromPath(rootNode, $"ip-address/{MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.NetworkNumber)}", ObjectToWrite.NetworkNumber.Value)
				JsonTools.WriteElementValueFromPath(rootNode, $"ip-address/{MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.IPAddress)}", ObjectToWrite.IPAddress.Value)
				JsonTools.WriteElementValueFromPath(rootNode, $"ip-address/{MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.IPPort)}", ObjectToWrite.IPPort.Value)

		End Select

	End Sub
End Class

End Namespace
