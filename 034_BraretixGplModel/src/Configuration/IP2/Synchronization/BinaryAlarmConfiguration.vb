' Extends the alarm JSON mapping to binary alarms, whose alarm value is a Boolean in the model and
' the text Active or Inactive in JSON. The provider adds the alarm-value name after the alarm
' names. The reader and writer convert that one property and pass every other property down to the
' alarm reader and writer. Those keep handling the notification class, the inhibit reference and
' the disabled-alarm filter.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    Public Class IP2BinaryAlarmJsonAttributeProvider

        Inherits IP2AlarmJsonAttributeProvider


        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(BacnetIPBInaryAlarm).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' Containers that are not binary alarms keep only the alarm attributes.
            Dim alarm As BacnetIPBInaryAlarm = TryCast(container, BacnetIPBInaryAlarm)
            If alarm IsNot Nothing Then
                propertyAttributes.AddAttribute(alarm.AlarmValue, New JsonPropertyNameAttribute("alarm-value"))
            End If
        End Sub

    End Class

    <ObjectAttributeProvider(GetType(IP2BinaryAlarmJsonAttributeProvider))>
    Public Class IP2BinaryAlarmJsonReader
        Inherits IP2AlarmJsonReader

        Public Overloads Property ObjectToRead As BacnetIPBInaryAlarm
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPBInaryAlarm)
            End Get
            Set(ByVal value As BacnetIPBInaryAlarm)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPBInaryAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, parentNode As JContainer)
            Select Case True
                ' Reference identity check against this binary alarm's own AlarmValue property
                ' instance.
                Case prop Is ObjectToRead.AlarmValue
                    ' Looked up by the provider's alarm-value name; a missing token leaves the
                    ' stored value and its saved state unchanged.
                    Dim notification As JProperty = CType(parentNode.SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)
                    If notification IsNot Nothing Then
                        ' The comparison ignores case, so active or ACTIVE give True; Inactive, an
                        ' empty string or any other text gives False.
                        ObjectToRead.AlarmValue.Value = String.Equals(CStr(notification.Value), "Active", StringComparison.OrdinalIgnoreCase)
                        ObjectToRead.AlarmValue.Save()
                    End If

                Case Else
                    ' Falls through to the alarm reader, which still handles the notification
                    ' class and the inhibit reference.
                    MyBase.ReadPropertyFromJObject(prop, parentNode)
            End Select
        End Sub

    End Class

    <ObjectAttributeProvider(GetType(IP2BinaryAlarmJsonAttributeProvider))>
    Public Class IP2BinaryAlarmJsonWriter
        Inherits IP2AlarmJsonWriter

        ''' <summary>
        ''' Narrower than the inherited test, so only binary alarms get the text conversion.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPBInaryAlarm).IsAssignableFrom(objectType)
        End Function

        Public Overloads Property ObjectToWrite As BacnetIPBInaryAlarm
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPBInaryAlarm)
            End Get
            Set(ByVal value As BacnetIPBInaryAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToWrite.AlarmValue
                    ' True becomes Active and False becomes Inactive, the same texts the reader
                    ' recognises.
                    Dim state As String = If(ObjectToWrite.AlarmValue.Value, "Active", "Inactive")
                    JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), state)

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select

        End Sub

    End Class

End Namespace
