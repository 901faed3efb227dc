' Writes a BacnetIPAnalogAlarm to XML through the per-property hook of BacnetIPAlarmXmlWriter.
' LimitEnable becomes a bit-string element under the name from XmlAttributeResolver.
' BacnetIPAnalogAlarmXmlReader parses that same name and format back with SetValuesFromBitString,
' and every other property goes to the alarm writer.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    Public Class BacnetIPAnalogAlarmXmlWriter

        Inherits BacnetIPAlarmXmlWriter

        Public Overloads Property ObjectToWrite() As BacnetIPAnalogAlarm
            Get
                ' DirectCast fails with InvalidCastException when the base writer holds an object
                ' of another alarm type.
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPAnalogAlarm)
            End Get
            Set(ByVal value As BacnetIPAnalogAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' IsAssignableFrom returns True for BacnetIPAnalogAlarm itself and for any type
            ' derived from it.
            Return GetType(BacnetIPAnalogAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            Select Case True

                ' The null check is part of the case condition, so a null LimitEnable falls to
                ' Case Else and the alarm writer handles it.
                Case prop Is ObjectToWrite.LimitEnable AndAlso ObjectToWrite.LimitEnable.Value IsNot Nothing
                    XmlTools.WriteElementValueFromPath(node, XmlAttributeResolver.GetXmlPropertyName(prop), ObjectToWrite.LimitEnable.Value.GetValuesAsBitString)

                Case Else
                    MyBase.WritePropertyToXmlNode(prop, node)

            End Select
        End Sub

    End Class

End Namespace
