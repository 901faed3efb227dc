' Extends the alarm reader for BacnetIPBInaryAlarm by reading its AlarmValue from text.
' EventEnable, notification class, the inhibit reference and all other properties fall through to
' BacnetIPAlarmXmlReader.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    ''' <summary>
    ''' Xml reader for BacnetIPBinaryAlarm class
    ''' </summary>
    Public Class BacnetIPBinaryAlarmXmlReader

        Inherits BacnetIPAlarmXmlReader

        ''' <summary>
        ''' Shadows the base typed property; the cast throws if the object being read is not a
        ''' BacnetIPBInaryAlarm.
        ''' </summary>
        Public Overloads Property ObjectToRead() As BacnetIPBInaryAlarm
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPBInaryAlarm)
            End Get
            Set(ByVal value As BacnetIPBInaryAlarm)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPBInaryAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal parentNode As XmlNode)

            Select Case True

                Case prop Is ObjectToRead.AlarmValue
                    Dim alarmValueNode As XmlNode = parentNode.SelectSingleNode(XmlAttributeResolver.GetXmlPropertyName(prop))
                    If alarmValueNode IsNot Nothing Then
                        ' Only text equal to "Active", ignoring case, gives True; "inactive", an
                        ' empty element or any other text gives False. A missing element leaves
                        ' the value unchanged.
                        ObjectToRead.AlarmValue.Value = String.Equals(alarmValueNode.InnerText, "Active", StringComparison.OrdinalIgnoreCase)
                        DirectCast(ObjectToRead.AlarmValue, GenericProperty(Of Boolean)).Save()
                    End If

                Case Else
                    MyBase.ReadPropertyFromXmlNode(prop, parentNode)

            End Select

        End Sub

    End Class

End Namespace
