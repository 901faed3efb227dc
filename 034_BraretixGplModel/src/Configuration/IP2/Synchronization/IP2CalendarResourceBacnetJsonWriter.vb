' Serializes a calendar resource to JSON. Every property goes through the base writer except the
' XmlConfiguration property. In its place, the JSON text from GetSchedulerDeviceConfiguration is
' merged into the target node, and nothing is written for it when DisabledConfigureData is set.
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
    Public Class IP2CalendarResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

#Region "Specifics"
        Public Overloads Property ObjectToWrite As IP2BacnetCalendarResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetCalendarResource)
            End Get
            Set(value As IP2BacnetCalendarResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ObjectType As System.Type) As Boolean
            Return GetType(IP2BacnetCalendarResource).IsAssignableFrom(ObjectType)
        End Function
#End Region


        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
            Select Case True
                ' The test uses reference identity (Is), so only this exact property instance of
                ' the current calendar is diverted; any other property, even one with the same
                ' value, falls through to the base writer.
                Case prop Is ObjectToWrite.XmlConfiguration
                    ' Returning here skips the base writer too, so with configuration data
                    ' disabled the property leaves no trace in the output.
                    If ObjectToWrite.DisabledConfigureData Then
                        Return
                    Else
                        WriteCalendarConfigureDataToJsonNode(node)
                    End If
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        Private Sub WriteCalendarConfigureDataToJsonNode(node As Newtonsoft.Json.Linq.JContainer)
            Dim deviceConfiguration As String = ObjectToWrite.GetSchedulerDeviceConfiguration()
            ' A null or empty configuration leaves the node untouched; otherwise the text must be
            ' a JSON object, or JObject.Parse throws.
            If Not String.IsNullOrEmpty(deviceConfiguration) Then
                Dim jsonDevice As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(deviceConfiguration)
                ' Merge copies the parsed properties onto the existing node, combining with keys
                ' already written rather than nesting under a new one.
                node.Merge(jsonDevice)
            End If
        End Sub

    End Class

End Namespace
