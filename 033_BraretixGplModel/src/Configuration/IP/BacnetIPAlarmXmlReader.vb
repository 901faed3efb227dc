' Reads BacnetIPAlarm properties from XML, handling three whose XML form differs from the model
' and passing every other property to ComponentXmlReader. Each Select Case True branch compares
' the property by reference with the alarm's own property instances, and the first match wins.
' Notification class and the inhibit binary value are 1-based numbers in XML and 0-based in the
' model, matching BacnetIPAlarmXmlWriter.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Class BacnetIPAlarmXmlReader

        Inherits ComponentXmlReader

        ''' <summary>
        ''' Typed view of the base object; the DirectCast throws InvalidCastException if the base
        ''' object is not a BacnetIPAlarm.
        ''' </summary>
        Public Overloads Property ObjectToRead() As BacnetIPAlarm
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPAlarm)
            End Get
            Set(ByVal value As BacnetIPAlarm)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal parentNode As XmlNode)
            Select Case True

                Case prop Is ObjectToRead.EventEnable
                    Dim bitsNode As XmlNode = parentNode.SelectSingleNode(XmlAttributeResolver.GetXmlPropertyName(prop))
                    If bitsNode IsNot Nothing Then
                        ObjectToRead.EventEnable.Value.SetValuesFromBitString(bitsNode.InnerText)
                    End If

                Case prop Is ObjectToRead.NotificationClass
                    Dim notificationClassNode As XmlNode = parentNode.SelectSingleNode(XmlAttributeResolver.GetXmlPropertyName(prop))
                    If notificationClassNode IsNot Nothing Then
                        ' XML holds a 1-based number, so an element containing 3 stores 2;
                        ' non-numeric text makes CInt throw.
                        prop.FastSetValue(CInt(notificationClassNode.InnerText) - 1)
                        prop.Save()
                    End If

                Case prop Is ObjectToRead.AlarmInhibitBinaryValue
                    Dim inhibitorNode As XmlNode = parentNode.SelectSingleNode("EventAlgorithmInhibitRef/ObjectIdentifier")

                    If (inhibitorNode IsNot Nothing) Then
                        ' The text must split on commas into exactly two parts, the second being
                        ' the instance number. If the element is missing or the split gives any
                        ' other count, the property keeps its current value and the base reader is
                        ' not called.
                        Dim splitText = inhibitorNode.InnerText.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)

                        If (splitText.Length = 2) Then

                            'If it is 4194303 then no binary value is used (read from device at 4194303)
                            If (CDbl(splitText(1)) = 4194303) Then
                                ObjectToRead.AlarmInhibitBinaryValue.Value = -1
                                DirectCast(ObjectToRead.AlarmInhibitBinaryValue, GenericProperty(Of Integer)).Save()
                            Else
                                Dim dbIndexes As List(Of Integer) = Nothing

                                If (ObjectToRead.Resource IsNot Nothing) Then
                                    If (ObjectToRead.Resource.Project IsNot Nothing) Then
                                        If (ObjectToRead.Resource.DevicePlatform IsNot Nothing) Then
                                            dbIndexes = ObjectToRead.Resource.DevicePlatform.GetAvailableResourceIndexes(CType(ObjectToRead.Resource, ResourceUsageInfo).Project, GetType(BacnetIPBinaryValueResource))
                                        End If
                                    End If
                                End If

                                ' Converts the 1-based instance back to a model index, so instance
                                ' 5 gives index 4. The index is kept only if the device platform
                                ' lists it as available for BacnetIPBinaryValueResource in the
                                ' project. Otherwise, or when resource, project or platform is
                                ' Nothing, -1 is stored.
                                Dim currentIndex As Integer = CInt(splitText(1)) - 1

                                'read the value only if the indexes are found, and database contains the index
                                If (dbIndexes IsNot Nothing AndAlso dbIndexes.Contains(currentIndex)) Then
                                    ObjectToRead.AlarmInhibitBinaryValue.Value = currentIndex
                                Else
                                    ObjectToRead.AlarmInhibitBinaryValue.Value = -1
                                End If

                                DirectCast(ObjectToRead.AlarmInhibitBinaryValue, GenericProperty(Of Integer)).Save()
                            End If

                            Exit Sub
                        End If

                    End If

                Case Else
                    MyBase.ReadPropertyFromXmlNode(prop, parentNode)

            End Select
        End Sub

    End Class

End Namespace
