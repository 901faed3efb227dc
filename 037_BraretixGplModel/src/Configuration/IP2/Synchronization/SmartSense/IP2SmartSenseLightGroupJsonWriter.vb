' Writes a SmartSense light group to JSON. The command and feedback values are stored as value
' holders and emitted as one-based indexes. The mode is written as its text name, and all other
' properties go through the group writer.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
<ObjectAttributeProvider(GetType(IP2SmartSenseLightGroupJsonAttributeProvider))>
Public Class IP2SmartSenseLightGroupJsonWriter
    Inherits IP2SmartSenseGroupJsonWriter

    Public Shadows Property ObjectToWrite() As SmartSenseLightGroup
        Get
            Return DirectCast(MyBase.ObjectToWrite, SmartSenseLightGroup)
        End Get
        Set(value As SmartSenseLightGroup)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean

        Return GetType(SmartSenseLightGroup).IsAssignableFrom(objectType)

    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)

        If prop Is ObjectToWrite.LightValue OrElse prop Is ObjectToWrite.LightFeedbackValue Then
            WriteValueHolder(prop, node)
        ElseIf prop Is ObjectToWrite.LightMode Then
            ' Mode is written via ToString, so the JSON carries the enum member name rather than
            ' its number.
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.LightMode.Value.ToString())
        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If

    End Sub
    Private Sub WriteValueHolder(prop As ObjectProperty, node As JContainer)

        Dim lightValueHolder As SmartSenseEntityValueHolder = DirectCast(prop.Value, SmartSenseEntityValueHolder)

        ' A stored index of 2 appears as 3. DirectCast throws if the property value is not a value
        ' holder.
        node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), (lightValueHolder.ValueIndex.Value + 1))

    End Sub

End Class
End Namespace
