' Writes a BacnetIPObjectReference to XML, with the attached attribute provider hiding Name and
' UseLocalDevice. The object type and object instance go into one "type,instance" element named
' after the object instance. The device instance is written as "Device,<n>" only when
' UseLocalDevice is false. An array index of -1 is omitted, and everything else uses the base
' writer.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

<ObjectAttributeProviderAttribute(GetType(BacnetIPObjectReferenceXmlAttributeProvider))>
Public Class BacnetIPObjectReferenceXmlWriter
    Inherits ComponentXmlWriter

    Public Overloads Property ObjectToWrite As BacnetIPObjectReference
        Get
            Return DirectCast(MyBase.ObjectToWrite, BacnetIPObjectReference)
        End Get
        Set(ByVal value As BacnetIPObjectReference)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
        Return GetType(BacnetIPObjectReference).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
        If prop Is ObjectToWrite.DeviceInstance Then
            If ObjectToWrite.UseLocalDevice.Value = False Then
                XmlTools.WriteElementValueFromPath(node, XmlAttributeResolver.GetXmlPropertyName(prop), String.Format("{0},{1}", "Device", ObjectToWrite.DeviceInstance.Value.ToString))
            End If
        ElseIf prop Is ObjectToWrite.ObjectType Then
            ' With ObjectType Device, UseLocalDevice true and instance 12, this writes
            ' "Device,4194303"; with UseLocalDevice false it writes "Device,12".
            Dim objinst As Integer = ObjectToWrite.ObjectInstance.Value
            If ObjectToWrite.UseLocalDevice.Value AndAlso ObjectToWrite.ObjectType.Value = ObjectType.Device Then
                objinst = 4194303
            End If
            ' ToString gives the enum member name, which the reader parses back with Enum.Parse.
            XmlTools.WriteElementValueFromPath(node, XmlAttributeResolver.GetXmlPropertyName(ObjectToWrite.ObjectInstance), String.Format("{0},{1}", ObjectToWrite.ObjectType.Value.ToString, objinst.ToString))
        ElseIf prop Is ObjectToWrite.ObjectInstance Then
            'nothing to do
        ElseIf prop Is ObjectToWrite.PropertyArrayIndex Then
            ' A value of -1 writes no element at all.
            If ObjectToWrite.PropertyArrayIndex.Value <> -1 Then
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        Else
            MyBase.WritePropertyToXmlNode(prop, node)
        End If
    End Sub

End Class
