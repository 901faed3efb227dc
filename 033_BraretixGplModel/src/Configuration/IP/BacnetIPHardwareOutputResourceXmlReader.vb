' Reads hardware output resources through the object resource reader, skipping properties that
' have no value while the signal type is Unassigned. For digital and floating outputs, the Default
' element is first converted from the writer's Active/Inactive text to a number.
Imports Braretix.Shared.Properties
Imports System.Xml


Namespace Configuration.IP
Public Class BacnetIPHardwareOutputResourceXmlReader
    Inherits BacnetIPObjectResourceXmlReader

    Public Overloads Property ObjectToRead As BacnetIPHardwareOutputResource
        Get
            Return MyBase.ObjectToRead
        End Get
        Set(value As BacnetIPHardwareOutputResource)
            MyBase.ObjectToRead = value
        End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return GetType(BacnetIPHardwareOutputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadPropertyFromXmlNode(prop As ObjectProperty, parentNode As XmlNode)
        ' The read goes ahead for any other signal type, or when the property already holds a
        ' value.
        If ObjectToRead.SignalType.Value <> BacnetIPOutputSignalType.Unassigned OrElse prop.Value IsNot Nothing Then
            If prop Is ObjectToRead.Default Then
                If ObjectToRead.SignalType.Value = BacnetIPOutputSignalType.Digital OrElse ObjectToRead.SignalType.Value = BacnetIPOutputSignalType.Floating Then
                    Dim xmlDefault As XmlNode = parentNode.SelectSingleNode("Configuration/" & XmlAttributeResolver.GetXmlPropertyName(prop))
                    If xmlDefault IsNot Nothing Then
                        ' The XML node itself is rewritten before the base reads it: "Active"
                        ' becomes 1 and any other text, "Inactive" included, becomes 0. Reading
                        ' therefore changes the source document.
                        If xmlDefault.InnerText = "Active" Then
                            xmlDefault.InnerText = "1"
                        Else
                            xmlDefault.InnerText = "0"
                        End If
                    End If
                End If
            End If
            MyBase.ReadPropertyFromXmlNode(prop, parentNode)
        End If
    End Sub
End Class
End Namespace
