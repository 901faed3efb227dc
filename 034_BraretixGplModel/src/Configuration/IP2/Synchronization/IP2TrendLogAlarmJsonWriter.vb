Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON serialization for <see cref="BacnetIPTrendLogAlarm" />.
''' </summary>
<ObjectAttributeProvider(GetType(IP2TrendLogAlarmJsonAttributeProvider))>
Public Class IP2TrendLogAlarmJsonWriter
    Inherits IP2AlarmJsonWriter

    ''' <summary>
    ''' Typed view of the base ObjectToWrite. DirectCast throws if the base holds an object that is
    ''' not a BacnetIPTrendLogAlarm.
    ''' </summary>
    Public Shadows Property ObjectToWrite As BacnetIPTrendLogAlarm
        Get
            Return DirectCast(MyBase.ObjectToWrite, BacnetIPTrendLogAlarm)
        End Get
        Set(value As BacnetIPTrendLogAlarm)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return (GetType(BacnetIPTrendLogAlarm).IsAssignableFrom(objectType))
    End Function

    ''' <summary>
    ''' Writes the specified <see cref="Shared.Properties.ObjectProperty" />.
    ''' </summary>
    ''' <param name="prop">The <see cref="Shared.Properties.ObjectProperty" /> to write.</param>
    ''' <param name="node">The <see cref="JObject" /> containing the propective property.</param>
    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
        ' Compared by reference, so only this alarm's own inhibit property is left out of the
        ' JSON. Every other property goes through the base writer.
        If (prop Is ObjectToWrite.AlarmInhibitBinaryValue) Then
            'Do not write value
            Return
        End If
        MyBase.WritePropertyToJObject(prop, node)
    End Sub
End Class
End Namespace
