' Supplies XML serialization attributes for BacnetIPAlarm and any type derived from it, so the XML
' engine hides, renames and regroups selected alarm properties. CanProvide decides which objects
' the provider applies to. GetPropertiesAttributes first takes the base component attributes and
' then adds the alarm-specific ones.
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    ''' <summary>
    ''' The attribute provider for XmlEngine for the BacnetIPAlarm, BacnetIPAnalogAlarm and BacnetIPMultiState Alarm classes.
    ''' </summary>
    Public Class BacnetIPAlarmXmlAttributeProvider

        Inherits ComponentXmlAttributeProvider

        Public Overrides Function CanProvide(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPAlarm).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' A container that is not a BacnetIPAlarm gets only the base attributes.
            Dim alarmObject As BacnetIPAlarm = TryCast(container, BacnetIPAlarm)
            If (Not alarmObject Is Nothing) Then
                propertyAttributes.AddAttribute(alarmObject.Name, New XmlVisibleAttribute(False))
                propertyAttributes.AddAttribute(alarmObject.AlarmInhibitBinaryValue, New XmlVisibleAttribute(False))

                propertyAttributes.AddAttribute(alarmObject.Enabled, New XmlElementNameAttribute("EventDetectionEnable"))

                ' Each message text config gets both a name and a path attribute. For example, the
                ' to-fault config is written as a Fault element inside an EventMessageTextsConfig
                ' element, next to Normal and OffNormal.
                propertyAttributes.AddAttribute(alarmObject.ToNormalEventMessageTextConfig, New XmlElementNameAttribute("Normal"))
                propertyAttributes.AddAttribute(alarmObject.ToFaultEventMessageTextConfig, New XmlElementNameAttribute("Fault"))
                propertyAttributes.AddAttribute(alarmObject.ToOffNormalEventMessageTextConfig, New XmlElementNameAttribute("OffNormal"))

                propertyAttributes.AddAttribute(alarmObject.ToNormalEventMessageTextConfig, New XmlElementPathAttribute("EventMessageTextsConfig"))
                propertyAttributes.AddAttribute(alarmObject.ToFaultEventMessageTextConfig, New XmlElementPathAttribute("EventMessageTextsConfig"))
                propertyAttributes.AddAttribute(alarmObject.ToOffNormalEventMessageTextConfig, New XmlElementPathAttribute("EventMessageTextsConfig"))
            End If
        End Sub

    End Class

End Namespace
