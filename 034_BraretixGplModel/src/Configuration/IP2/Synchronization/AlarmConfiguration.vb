' Maps a BACnet IP alarm to and from its JSON configuration form. The attribute provider assigns
' JSON names and paths to the alarm's properties. The reader and writer are both tagged with that
' provider and use those names through AttributeResolver. Each of them overrides only the
' notification class and the inhibit reference, and hands every other property to the component
' base classes. The notification class is shifted by one in each direction, and the inhibit binary
' value index is shifted by one and packed into an object reference, so a value written and then
' read back returns to the same stored number. While the alarm is disabled, the writer emits
' nothing but the enabled flag.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Adds alarm-specific JSON names on top of those the component base provider registers; the
    ''' analog and binary providers extend this one the same way, calling it first.
    ''' </summary>
    Public Class IP2AlarmJsonAttributeProvider

        Inherits ComponentJsonAttributeProvider


        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(BacnetIPAlarm).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' TryCast means containers that are not alarms receive only the base attributes.
            Dim alarm As BacnetIPAlarm = TryCast(container, BacnetIPAlarm)
            If alarm IsNot Nothing Then
                ' The name is hidden from JSON output rather than renamed.
                propertyAttributes.AddAttribute(alarm.Name, New JsonVisibleAttribute(False))

                propertyAttributes.AddAttribute(alarm.Enabled, New JsonPropertyNameAttribute("event-detection-enable"))
                propertyAttributes.AddAttribute(alarm.TimeDelay, New JsonPropertyNameAttribute("time-delay"))
                propertyAttributes.AddAttribute(alarm.TimeDelayNormal, New JsonPropertyNameAttribute("time-delay-normal"))
                propertyAttributes.AddAttribute(alarm.NotifyType, New JsonPropertyNameAttribute("notify-type"))
                propertyAttributes.AddAttribute(alarm.EventEnable, New JsonPropertyNameAttribute("event-enable"))
                propertyAttributes.AddAttribute(alarm.ToNormalEventMessageTextConfig, New JsonPropertyNameAttribute("to-normal"))
                propertyAttributes.AddAttribute(alarm.ToFaultEventMessageTextConfig, New JsonPropertyNameAttribute("to-fault"))
                propertyAttributes.AddAttribute(alarm.ToOffNormalEventMessageTextConfig, New JsonPropertyNameAttribute("to-off-normal"))
                propertyAttributes.AddAttribute(alarm.NotificationClass, New JsonPropertyNameAttribute("notification-class"))

                ' The three message text configs get a second attribute carrying the same path, so
                ' all three are resolved under one shared event-message-texts-config node while
                ' keeping their own names.
                propertyAttributes.AddAttribute(alarm.ToNormalEventMessageTextConfig, New JsonPropertyPathAttribute("event-message-texts-config"))
                propertyAttributes.AddAttribute(alarm.ToFaultEventMessageTextConfig, New JsonPropertyPathAttribute("event-message-texts-config"))
                propertyAttributes.AddAttribute(alarm.ToOffNormalEventMessageTextConfig, New JsonPropertyPathAttribute("event-message-texts-config"))

            End If
        End Sub

    End Class

    <ObjectAttributeProvider(GetType(IP2AlarmJsonAttributeProvider))>
    Public Class IP2AlarmJsonReader
        Inherits ComponentJsonReader

        ''' <summary>
        ''' Typed view of the base object; DirectCast throws InvalidCastException if the base holds
        ''' anything other than a BacnetIPAlarm, which CanRead screens out by type.
        ''' </summary>
        Public Overloads Property ObjectToRead As BacnetIPAlarm
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPAlarm)
            End Get
            Set(ByVal value As BacnetIPAlarm)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, parentNode As JContainer)
            ' Select Case True picks the branch by reference identity with the alarm's own
            ' property instances, not by value or name.
            Select Case True
                Case prop Is ObjectToRead.NotificationClass
                    'gfx is 1 based while Opus is 0 based
                    Dim notification As JProperty = CType(parentNode.SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)
                    ' The token is found by the provider's JSON name and its parent taken as the
                    ' JProperty; a missing token leaves the property untouched. Integer.Parse
                    ' throws on non-numeric text; a JSON value of 5 is stored as 4.
                    If notification IsNot Nothing Then
                        prop.FastSetValue(Integer.Parse(CStr(notification.Value)) - 1)
                        prop.Save()
                    End If

                Case prop Is ObjectToRead.AlarmInhibitBinaryValue
                    ' The inhibit reference is read from a fixed path rather than through the
                    ' attribute resolver; if the node or either of its two fields is absent, the
                    ' stored value stays unchanged and nothing is saved.
                    Dim objRefNode As JToken = parentNode.SelectToken("event-algorithm-inhibit-reference.object-identifier")
                    If objRefNode IsNot Nothing Then
                        Dim objInstance As JProperty = objRefNode.SelectToken("object-instance")?.Parent
                        Dim objType As JProperty = objRefNode.SelectToken("object-type")?.Parent

                        If objInstance IsNot Nothing AndAlso objType IsNot Nothing Then
                            ' The all-ones identifier maps to -1, meaning no binary value is
                            ' selected.
                            If CInt(objInstance.Value) = 4194303 Then
                                ObjectToRead.AlarmInhibitBinaryValue.Value = -1 ' no gfx configured
                            Else
                                Dim usedInstances As List(Of Integer) = Nothing
                                If ObjectToRead?.Resource?.Project IsNot Nothing Then
                                    If ObjectToRead?.Resource?.DevicePlatform IsNot Nothing Then
                                        ' The list is filled only when both a project and a device
                                        ' platform are reachable; otherwise it stays Nothing.
                                        usedInstances = ObjectToRead.Resource.DevicePlatform.GetAvailableResourceIndexes(ObjectToRead.Resource.Project, GetType(BacnetIPBinaryValueResource))
                                    End If
                                End If

                                ' Example: instance 3 in JSON becomes index 2.
                                Dim instance As Integer = CInt(objInstance.Value) - 1

                                ' When usedInstances is Nothing, the null-propagated test yields
                                ' Nothing, which VB's If treats as False, so the value falls back
                                ' to -1; an index absent from the list also gives -1.
                                If usedInstances?.Contains(instance) Then
                                    ObjectToRead.AlarmInhibitBinaryValue.Value = instance
                                Else
                                    ObjectToRead.AlarmInhibitBinaryValue.Value = -1
                                End If
                            End If
                            ' Saved in every branch once both fields exist, including the -1
                            ' outcomes.
                            ObjectToRead.AlarmInhibitBinaryValue.Save()
                        End If
                    End If

                Case Else
                    MyBase.ReadPropertyFromJObject(prop, parentNode)
            End Select
        End Sub

    End Class

    <ObjectAttributeProvider(GetType(IP2AlarmJsonAttributeProvider))>
    Public Class IP2AlarmJsonWriter
        Inherits ComponentJsonWriter

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPAlarm).IsAssignableFrom(objectType)
        End Function

        Public Overloads Property ObjectToWrite As BacnetIPAlarm
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPAlarm)
            End Get
            Set(ByVal value As BacnetIPAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ' Write only enabled items.
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' The base filter still applies; on top of it, a disabled alarm writes only its
            ' Enabled flag. With Enabled False the time delay is skipped, and with Enabled True
            ' every property the base allows is written.
            Return MyBase.ShouldWriteProperty(prop) AndAlso
            (ObjectToWrite.Enabled.Value OrElse prop Is ObjectToWrite.Enabled)
        End Function

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                ' The stored value is written plus one, so 2 goes out as 3, under the name from
                ' the provider.
                Case prop Is ObjectToWrite.NotificationClass
                    'gfx is 1 based while Opus is 0 based
                    JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.NotificationClass.Value + 1)

                Case prop Is ObjectToWrite.AlarmInhibitBinaryValue
                    ' Currently !! web-ux only can select BV predefined instances.
                    ' Alarm algorithm inhibit is a predefined BV going from 0-3.
                    ' Uninitialized object identifier is 4194303 (22 bits 1)
                    Dim obj As New BacnetIPObjectReference
                    ' The reference always points at the local device's binary value present
                    ' value; only the instance varies.
                    obj.UseLocalDevice.Value = True
                    obj.ObjectType.Value = Network.Data.Bacnet.ObjectType.BinaryValue
                    ' -1 becomes the all-ones identifier and any other index goes up by one, so
                    ' index 0 is written as instance 1, which the reader turns back into 0 if that
                    ' index is in its list.
                    obj.ObjectInstance.Value = If(prop.Value = -1, 4194303, prop.Value + 1)
                    obj.PropertyIdentifier.Value = Network.Data.Bacnet.PropertyIdentifier.PresentValue
                    ' The reference is written under event-algorithm-inhibit-reference, the parent
                    ' of the object-identifier node the reader looks up.
                    Dim n As JContainer = JsonTools.CreatePropertyFromPath(node, "event-algorithm-inhibit-reference")
                    ObjectJsonHelper.WriteToJToken(obj, n, False, WriterResolver)

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select

        End Sub

    End Class

End Namespace
