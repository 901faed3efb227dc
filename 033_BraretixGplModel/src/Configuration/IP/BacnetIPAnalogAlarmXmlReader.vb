' Reads a BacnetIPAnalogAlarm from XML by overriding the per-property read hook of
' BacnetIPAlarmXmlReader. The base reader's ObjectToRead holds the target, and the typed property
' here only casts it. ReadPropertyFromXmlNode intercepts LimitEnable: it takes the child element
' named by XmlAttributeResolver and applies that element's bit-string text to the value object the
' alarm already holds.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    ''' <summary>
    ''' Adds LimitEnable handling. Every other property goes to the alarm reader.
    ''' </summary>
    Public Class BacnetIPAnalogAlarmXmlReader

        Inherits BacnetIPAlarmXmlReader

        Public Overloads Property ObjectToRead() As BacnetIPAnalogAlarm
            Get
                ' DirectCast throws InvalidCastException if the base reader holds an object that
                ' is not a BacnetIPAnalogAlarm.
                Return DirectCast(MyBase.ObjectToRead, BacnetIPAnalogAlarm)
            End Get
            Set(ByVal value As BacnetIPAnalogAlarm)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPAnalogAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal parentNode As XmlNode)

            Select Case True

                ' Is compares references, so only the exact LimitEnable instance held by this
                ' alarm matches.
                Case prop Is ObjectToRead.LimitEnable
                    ' A missing element leaves LimitEnable unchanged. The bit string is applied to
                    ' the existing value object.
                    Dim bitsNode As XmlNode = parentNode.SelectSingleNode(XmlAttributeResolver.GetXmlPropertyName(prop))
                    If bitsNode IsNot Nothing Then
                        ObjectToRead.LimitEnable.Value.SetValuesFromBitString(bitsNode.InnerText)
                    End If

                Case Else
                    MyBase.ReadPropertyFromXmlNode(prop, parentNode)

            End Select

        End Sub

    End Class

End Namespace
