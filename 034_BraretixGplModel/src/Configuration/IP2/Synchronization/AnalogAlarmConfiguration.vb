' Extends the alarm JSON mapping to analog alarms. The provider adds names for the limit enable
' flag, both limits and the deadband after the base alarm names. The reader and writer only narrow
' the typed object and the type test, so the notification class, the inhibit reference and the
' disabled-alarm filter all come unchanged from the alarm reader and writer. The class attributes
' point at the analog provider, so the four extra names are in effect whenever these classes run.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Because this inherits the alarm provider, MyBase first registers every alarm name and the
    ''' hidden name field before the analog names are added.
    ''' </summary>
    Public Class IP2AnalogAlarmJsonAttributeProvider

        Inherits IP2AlarmJsonAttributeProvider


        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(BacnetIPAnalogAlarm).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' Containers that are not analog alarms keep only the alarm attributes.
            Dim alarm As BacnetIPAnalogAlarm = TryCast(container, BacnetIPAnalogAlarm)
            If alarm IsNot Nothing Then
                propertyAttributes.AddAttribute(alarm.LimitEnable, New JsonPropertyNameAttribute("limit-enable"))
                propertyAttributes.AddAttribute(alarm.HighLimit, New JsonPropertyNameAttribute("high-limit"))
                propertyAttributes.AddAttribute(alarm.LowLimit, New JsonPropertyNameAttribute("low-limit"))
                propertyAttributes.AddAttribute(alarm.DeadBand, New JsonPropertyNameAttribute("deadband"))

            End If

        End Sub

    End Class

    <ObjectAttributeProvider(GetType(IP2AnalogAlarmJsonAttributeProvider))>
    Public Class IP2AnalogAlarmJsonReader
        Inherits IP2AlarmJsonReader

        ''' <summary>
        ''' DirectCast throws if the base object is not an analog alarm; CanRead restricts the type
        ''' accordingly.
        ''' </summary>
        Public Overloads Property ObjectToRead As BacnetIPAnalogAlarm
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPAnalogAlarm)
            End Get
            Set(ByVal value As BacnetIPAnalogAlarm)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' Narrower than the inherited test, so plain alarms fall to the alarm reader instead.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPAnalogAlarm).IsAssignableFrom(objectType)
        End Function

    End Class

    <ObjectAttributeProvider(GetType(IP2AnalogAlarmJsonAttributeProvider))>
    Public Class IP2AnalogAlarmJsonWriter
        Inherits IP2AlarmJsonWriter

        ''' <summary>
        ''' Narrower than the inherited test, so only analog alarms are written with the analog
        ''' names.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPAnalogAlarm).IsAssignableFrom(objectType)
        End Function

        Public Overloads Property ObjectToWrite As BacnetIPAnalogAlarm
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPAnalogAlarm)
            End Get
            Set(ByVal value As BacnetIPAnalogAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

    End Class

End Namespace
