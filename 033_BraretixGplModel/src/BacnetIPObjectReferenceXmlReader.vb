' Reads a BacnetIPObjectReference from XML. The attribute provider hides Name and UseLocalDevice
' as XML elements. The reader takes the device instance, object instance and property identifier
' from elements under "Target/". Object type and object instance share one "type,instance"
' element, so the object type is set while the object instance is read and is skipped on its own
' turn. Other properties go to the base reader.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties

Public Class BacnetIPObjectReferenceXmlAttributeProvider
    Inherits ComponentXmlAttributeProvider

    Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
        Return GetType(BacnetIPObjectReference).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Base attributes are gathered first, then Name and UseLocalDevice are added as not
    ''' XML-visible.
    ''' </summary>
    Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim bobj = TryCast(container, BacnetIPObjectReference)
        If bobj IsNot Nothing Then
            propertyAttributes.AddAttribute(bobj.Name, New XmlVisibleAttribute(False))
            propertyAttributes.AddAttribute(bobj.UseLocalDevice, New XmlVisibleAttribute(False))
        End If
    End Sub

End Class
Public Class BacnetIPObjectReferenceXmlReader

    Inherits ComponentXmlReader

    Public Shadows Property ObjectToRead As BacnetIPObjectReference
        Get
            Return DirectCast(MyBase.ObjectToRead, BacnetIPObjectReference)
        End Get
        Set(ByVal value As BacnetIPObjectReference)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
        Return GetType(BacnetIPObjectReference).IsAssignableFrom(objectType)
    End Function


    Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal parentNode As System.Xml.XmlNode)
        If prop Is ObjectToRead.DeviceInstance OrElse prop Is ObjectToRead.ObjectInstance Then
            Dim targetnode = parentNode.SelectSingleNode("Target/" & XmlAttributeResolver.GetXmlPropertyName(prop))
            If targetnode IsNot Nothing Then
                ' For "AnalogInput,5", values is {"AnalogInput","5"}: the property gets "5", and
                ' for the object instance the object type is parsed from "AnalogInput". Text that
                ' does not split into exactly two parts changes nothing.
                Dim values = targetnode.InnerText.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If values.Length = 2 Then
                    prop.FastSetValue(values(1))
                    If prop Is ObjectToRead.ObjectInstance Then
                        ' Enum.Parse ignores case and throws if the name is not in the object
                        ' type's enum.
                        ObjectToRead.ObjectType.FastSetValue(System.Enum.Parse(ObjectToRead.ObjectType.ValueType, values(0), True))
                        ' This uses whatever UseLocalDevice holds at this point; with a Device
                        ' type the parsed instance becomes 4194303, as the writer emits.
                        If ObjectToRead.UseLocalDevice.Value AndAlso ObjectToRead.ObjectType.Value = ObjectType.Device Then
                            ObjectToRead.ObjectInstance.Value = 4194303
                        End If
                    End If
                End If
            End If
        ElseIf prop Is ObjectToRead.ObjectType Then
        ElseIf prop Is ObjectToRead.PropertyIdentifier Then
            Dim targetnode = parentNode.SelectSingleNode("Target/" & XmlAttributeResolver.GetXmlPropertyName(prop))
            If targetnode IsNot Nothing Then
                ' The element holds only the enum name, parsed case-insensitively; a missing
                ' element leaves the value as it was.
                ObjectToRead.PropertyIdentifier.FastSetValue(System.Enum.Parse(ObjectToRead.PropertyIdentifier.ValueType, targetnode.InnerText, True))
            End If
        Else
            MyBase.ReadPropertyFromXmlNode(prop, parentNode)
        End If
    End Sub

End Class
