' Writes a SmartSense enumeration value into a JSON tree, taking property names from the attribute
' provider named on the class. The enumeration and its default are written as integers, and every
' other property falls through to the base writer.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
<ObjectAttributeProvider(GetType(IP2SmartSenseEnumerationValueJsonAttributeProvider))>
Public Class IP2SmartSenseEnumerationValueJsonWriter
    Inherits IP2SmartSenseValueJsonWriter

    Public Shadows Property ObjectToWrite() As SmartSenseEnumerationValue
        Get
            Return DirectCast(MyBase.ObjectToWrite, SmartSenseEnumerationValue)
        End Get
        Set(value As SmartSenseEnumerationValue)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean

        Return GetType(SmartSenseEnumerationValue).IsAssignableFrom(objectType)

    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)

        If prop Is ObjectToWrite.Enumeration Then
            ' The enumeration is written as its position in the enumeration manager plus one, so
            ' index 0 appears as 1 in the JSON.
            Dim enumIndex As Integer = ObjectToWrite.EnumerationManager.GetEnumerationIndex(ObjectToWrite.Enumeration.Value.EnumerationFullKey.Value)
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), (enumIndex + 1))
        ElseIf prop Is ObjectToWrite.DefaultValue Then
            ' The default value is converted with CInt and is not shifted by one like the
            ' enumeration.
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), CInt(ObjectToWrite.DefaultValue.Value))
        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If

    End Sub


End Class
End Namespace
