' Writes a schedule resource to BACnet JSON by extending the generic object-resource writer. The
' XmlConfiguration property is replaced by the JSON text the resource returns from
' GetSchedulerDeviceConfiguration, which is merged into the output node.
Imports Braretix.Gpl.Model.Configuration.IP.Resources
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
Public Class IP2ScheduleResourceBacnetJsonWriter
    Inherits Braretix.Gpl.Model.Configuration.IP2.Synchronization.IP2ObjectResourceBacnetJsonWriter

    Public Property ObjectToWrite As IP2BacnetScheduleResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetScheduleResource)
        End Get
        Set(value As IP2BacnetScheduleResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2BacnetScheduleResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
        Select Case True
            Case prop Is Me.ObjectToWrite.XmlConfiguration
                ' When DisabledConfigureData is True, this property writes nothing at all, and the
                ' base writer is not called for it either.
                If ObjectToWrite.DisabledConfigureData = False Then WriteScheduleConfigureDataToJsonNode(node)
            Case Else : MyBase.WritePropertyToJObject(prop, node)
        End Select
    End Sub

    Private Sub WriteScheduleConfigureDataToJsonNode(node As JContainer)
        ' A null or empty result also writes nothing.
        Dim scheduleJson As String = Me.ObjectToWrite.GetSchedulerDeviceConfiguration
        If Not String.IsNullOrEmpty(scheduleJson) Then
            ' JObject.Parse throws if the text is not a valid JSON object.
            Dim scheduleJobj As JObject = JObject.Parse(scheduleJson)
            ' Merging copies the parsed properties into the node being written, alongside
            ' properties the base writer already put there.
            node.Merge(scheduleJobj)
        End If
    End Sub

End Class
End Namespace
