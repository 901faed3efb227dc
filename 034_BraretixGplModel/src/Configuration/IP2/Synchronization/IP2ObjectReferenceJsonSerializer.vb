' Maps a BacnetIPObjectReference to a JSON shape where the device and the target object are each
' written as a nested identifier holding an object-type and an object-instance. The attribute
' provider hides Name and UseLocalDevice, renames the other fields, and gives DeviceInstance,
' ObjectType and ObjectInstance a path that the writer reads back through AttributeResolver. The
' writer writes DeviceInstance and ObjectType itself, each as both halves of an identifier. It
' skips ObjectInstance because the ObjectType branch already wrote it, drops an array index of -1,
' and passes every other property to the base writer.
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json

Namespace Configuration.IP2.Synchronization
    Public Class IP2ObjectReferenceJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            ' Accepts the reference type and any subclass of it.
            Return GetType(BacnetIPObjectReference).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As Properties.IObjectPropertyContainer, propertyAttributes As Properties.DynamicAttributesDictionary(Of Properties.ObjectProperty))
            ' Base attributes are added first, so the entries below are layered on top of them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim reference = TryCast(container, BacnetIPObjectReference)
            If reference IsNot Nothing Then
                ' Name and UseLocalDevice are kept out of the JSON; UseLocalDevice only steers
                ' what the writer emits.
                propertyAttributes.AddAttribute(reference.Name, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(reference.UseLocalDevice, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(reference.ObjectType, New JsonPropertyNameAttribute("object-type"))
                propertyAttributes.AddAttribute(reference.ObjectInstance, New JsonPropertyNameAttribute("object-instance"))
                propertyAttributes.AddAttribute(reference.PropertyIdentifier, New JsonPropertyNameAttribute("property-identifier"))
                propertyAttributes.AddAttribute(reference.PropertyArrayIndex, New JsonPropertyNameAttribute("property-array-index"))

                ' The path names the parent node only; the writer appends "object-instance" and
                ' "object-type" below it itself.
                propertyAttributes.AddAttribute(reference.DeviceInstance, New JsonPropertyPathAttribute("device-identifier"))

                ' ObjectType and ObjectInstance share one path, so both leaves land under the same
                ' node, e.g. object-identifier\object-type and object-identifier\object-instance.
                propertyAttributes.AddAttribute(reference.ObjectType, New JsonPropertyPathAttribute("object-identifier"))
                propertyAttributes.AddAttribute(reference.ObjectInstance, New JsonPropertyPathAttribute("object-identifier"))
            End If
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IP2ObjectReferenceJsonAttributeProvider))>
    Public Class IP2ObjectReferenceJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Typed view over the base ObjectToWrite; DirectCast throws if the base holds an object of
        ''' another type.
        ''' </summary>
        Public Overloads Property ObjectToWrite() As BacnetIPObjectReference
            Set(value As BacnetIPObjectReference)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPObjectReference)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(BacnetIPObjectReference).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToJObject(prop As Properties.ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
            ' Branches compare property instances by reference against the current object's own
            ' properties.
            If prop Is ObjectToWrite.DeviceInstance Then
                ' When UseLocalDevice is set, no device-identifier node is written at all.
                If Not ObjectToWrite.UseLocalDevice.Value Then
                    ' The device identifier's type is always written as the literal text "Device".
                    Dim deviceType = "Device"
                    Dim deviceIdentifier = ObjectToWrite.DeviceInstance.Value
                    ' With the path "device-identifier" this gives
                    ' "device-identifier\object-instance".
                    Dim objectInstancePath = String.Format("{0}\object-instance", AttributeResolver.GetJsonPropertyPath(ObjectToWrite.DeviceInstance))
                    Dim objectTypePath = String.Format("{0}\object-type", AttributeResolver.GetJsonPropertyPath(ObjectToWrite.DeviceInstance))

                    JsonTools.WriteElementValueFromPath(node, objectInstancePath, deviceIdentifier)
                    JsonTools.WriteElementValueFromPath(node, objectTypePath, deviceType)
                End If

            ElseIf prop Is ObjectToWrite.ObjectType Then
                Dim objectType = ObjectToWrite.ObjectType.Value
                Dim objectIdentifier = ObjectToWrite.ObjectInstance.Value

                ' For a local device whose object type is Device, the fixed constant &H3FFFFF is
                ' written in place of the stored instance.
                If ObjectToWrite.UseLocalDevice.Value AndAlso ObjectToWrite.ObjectType.Value = Network.Data.Bacnet.ObjectType.Device Then objectIdentifier = &H3FFFFF

                ' Joins path and leaf name from the provider, e.g. "object-identifier" and
                ' "object-instance" give "object-identifier\object-instance".
                Dim objectInstancePath = String.Format("{0}\{1}", AttributeResolver.GetJsonPropertyPath(ObjectToWrite.ObjectInstance), AttributeResolver.GetJsonPropertyName(ObjectToWrite.ObjectInstance))
                Dim objectTypePath = String.Format("{0}\{1}", AttributeResolver.GetJsonPropertyPath(ObjectToWrite.ObjectType), AttributeResolver.GetJsonPropertyName(ObjectToWrite.ObjectType))

                JsonTools.WriteElementValueFromPath(node, objectInstancePath, objectIdentifier)
                ' The object type is written as its enum member name, through ToString.
                JsonTools.WriteElementValueFromPath(node, objectTypePath, objectType.ToString())

            ElseIf prop Is ObjectToWrite.ObjectInstance Then
            ElseIf prop Is ObjectToWrite.PropertyArrayIndex Then
                ' The empty ObjectInstance branch above exists because ObjectType already wrote
                ' the instance; an array index of -1 leaves the key out entirely.
                If ObjectToWrite.PropertyArrayIndex.Value <> -1 Then MyBase.WritePropertyToJObject(prop, node)
            Else
                ' All remaining properties use the base writer with the names set by the provider.
                MyBase.WritePropertyToJObject(prop, node)
            End If
        End Sub
    End Class
End Namespace
