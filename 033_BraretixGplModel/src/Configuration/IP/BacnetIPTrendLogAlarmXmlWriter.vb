' Writes a BacnetIPTrendLogAlarm to XML through BacnetIPAlarmXmlWriter. It suppresses
' AlarmInhibitBinaryValue and passes every other property to the alarm writer unchanged.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Class BacnetIPTrendLogAlarmXmlWriter

        Inherits BacnetIPAlarmXmlWriter

        Public Overloads Property ObjectToWrite() As BacnetIPTrendLogAlarm
            Get
                ' DirectCast throws InvalidCastException when the base writer holds an object of
                ' another alarm type.
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPTrendLogAlarm)
            End Get
            Set(ByVal value As BacnetIPTrendLogAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' True for BacnetIPTrendLogAlarm and its subclasses.
            Return GetType(BacnetIPTrendLogAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            Select Case True

                ' Trend log alarms emit nothing for this property, because the alarm writer's
                ' EventAlgorithmInhibitRef output is skipped along with the base call.
                Case prop Is ObjectToWrite.AlarmInhibitBinaryValue
                    'does nothing
                Case Else
                    ' Properties other than AlarmInhibitBinaryValue get the alarm writer's normal
                    ' output.
                    MyBase.WritePropertyToXmlNode(prop, node)

            End Select
        End Sub

    End Class

End Namespace
