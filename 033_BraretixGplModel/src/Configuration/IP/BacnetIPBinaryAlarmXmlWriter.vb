' Writes a BacnetIPBInaryAlarm to XML by overriding the per-property hook of the alarm writer.
' AlarmValue is turned into the text Active or Inactive under a fixed element name, and
' BacnetIPAlarmXmlWriter writes all other properties.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    Public Class BacnetIPBinaryAlarmXmlWriter

        Inherits BacnetIPAlarmXmlWriter

        Public Overloads Property ObjectToWrite() As BacnetIPBInaryAlarm
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPBInaryAlarm)
            End Get
            Set(ByVal value As BacnetIPBInaryAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' True for BacnetIPBInaryAlarm and any type derived from it.
            Return GetType(BacnetIPBInaryAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            Select Case True

                Case prop Is ObjectToWrite.AlarmValue
                    ' The element name is fixed here, while the reader resolves it through
                    ' XmlAttributeResolver. The two names must stay equal.
                    Dim alarmValue As String = If(ObjectToWrite.AlarmValue.Value, "Active", "Inactive")
                    ' A True AlarmValue writes the text Active and False writes Inactive, so
                    ' whatever reads the element must map those two words back to the Boolean.
                    XmlTools.WriteElementValueFromPath(node, "AlarmValue", alarmValue)

                Case Else
                    MyBase.WritePropertyToXmlNode(prop, node)

            End Select
        End Sub

    End Class

End Namespace
