' Reads a BACnet remote device resource from its REST JSON, taking the device instance out of a
' URL instead of a plain number field. The attribute provider hides the name, description and
' controller-specific properties from JSON and maps DeviceInstance to the "url" path. The reader
' resolves that path, matches the URL against the device's request URI pattern and parses the
' "deviceInstance" group. The class attribute links reader and provider, so changing the path in
' the provider changes what the reader parses.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectMapping.Json
Imports Braretix.Gpl.Model.Platforms.IP2


Namespace Configuration.IP2.Synchronization
  <ObjectAttributeProviderAttribute(GetType(IP2NetworkValueBacnetRemoteDeviceResourceJsonAttributeProvider))>
  Public Class IP2NetworkValueBacnetRemoteDeviceResourceJsonReader
    Inherits IPResourceJsonReader

    Public Overloads Property ObjectToRead As IP2BacnetRemoteDeviceResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2BacnetRemoteDeviceResource)
      End Get
      Set(value As IP2BacnetRemoteDeviceResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(IP2BacnetRemoteDeviceResource).IsAssignableFrom(objectType)
    End Function


    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
      ' The check is by reference, so only this resource's own DeviceInstance property takes the
      ' URL route. Every other property goes through the base reader.
      If prop Is ObjectToRead.DeviceInstance Then
        ReadDeviceInstanceFromJContainer(node)
      Else
        MyBase.ReadPropertyFromJObject(prop, node)
      End If
    End Sub


    ''' <summary>
    ''' Left empty so the description in the JSON is never applied to the resource.
    ''' </summary>
    Protected Overrides Sub ReadDescriptionFromJObject(rootNode As JContainer)
      'don't read the description here.
    End Sub

    Private Sub ReadDeviceInstanceFromJContainer(node As JContainer)
      Dim deviceInstance As Integer
      If TryGetTargetDeviceInstanceFromJObject(node, deviceInstance) Then
        ' A parsed value of 4194304 is skipped, which leaves the stored device instance as it was.
        ' Any other parsed value is set and saved at once.
        If deviceInstance <> 4194304 Then
          ObjectToRead.DeviceInstance.FastSetValue(deviceInstance)
          ObjectToRead.DeviceInstance.Save()
        End If
      End If
    End Sub

    Private Function TryGetTargetDeviceInstanceFromJObject(node As JToken, ByRef deviceInstance As Integer) As Boolean
      Dim path As String = AttributeResolver.GetJsonPropertyPath(ObjectToRead.DeviceInstance)
      ' The pattern is built for the "ReadBacnetRemoteDevice" request and needs a named group
      ' "deviceInstance" for the parse below to find anything.
      Dim uriPattern As String = IP2NetworkValueResourceJsonReaderHelper.GetUriPattern(ObjectToRead, "ReadBacnetRemoteDevice", False)

      Dim match As Boolean = False
      ' Any exception from reading the node, building the regex or matching is swallowed and the
      ' method returns False, so DeviceInstance stays untouched.
      Try
        Dim url As String = Nothing
        If JsonTools.ReadIfAvailable(node, path, url) Then
          Dim regex As New Text.RegularExpressions.Regex(uriPattern)
          Dim result As Text.RegularExpressions.Match = regex.Match(url)

          If result.Success Then
            ' Returns False when the group is empty or not an integer, e.g. a group value of
            ' "12a".
            match = Integer.TryParse(result.Groups("deviceInstance").Value, deviceInstance)
          End If

        End If

      Catch ex As Exception
      End Try

      Return match
    End Function

  End Class


  Public Class IP2NetworkValueBacnetRemoteDeviceResourceJsonAttributeProvider
    Inherits IPResourceJsonAttributeProvider


    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(IP2BacnetRemoteDeviceResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      Dim remoteDevice As IP2BacnetRemoteDeviceResource = TryCast(container, IP2BacnetRemoteDeviceResource)

      If Not remoteDevice Is Nothing Then
        propertyAttributes.AddAttribute(remoteDevice.ObjectName, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(DirectCast(remoteDevice, IPResource).ObjectDescription, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(remoteDevice.ControllerSpecific, New JsonVisibleAttribute(False))
        ' The reader looks up this "url" path through AttributeResolver before it parses the
        ' device instance.
        propertyAttributes.AddAttribute(remoteDevice.DeviceInstance, New JsonPropertyPathAttribute("url"))
      End If
    End Sub

  End Class

End Namespace
