' Writes a SmartSense sunblind group definition to JSON. The mode goes out as its name and the
' groups as a nested object; other properties are left to the group definition writer.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
<ObjectAttributeProvider(GetType(IP2SmartSenseSunblindGroupDefinitionJsonAttributeProvider))>
Public Class IP2SmartSenseSunblindGroupDefinitionJsonWriter
    Inherits IP2SmartSenseGroupDefinitionJsonWriter

    Public Shadows Property ObjectToWrite() As SmartSenseSunblindGroupDefinition
        Get
            Return DirectCast(MyBase.ObjectToWrite, SmartSenseSunblindGroupDefinition)
        End Get
        Set(value As SmartSenseSunblindGroupDefinition)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean

        Return GetType(SmartSenseSunblindGroupDefinition).IsAssignableFrom(objectType)

    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)

        If prop Is ObjectToWrite.SunblindMode Then
            node.WriteElementValueFromPath(Me.AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.SunblindMode.Value.ToString())
        ElseIf prop Is ObjectToWrite.SunblindGroups Then
            WriteSunblindGroups(prop, node)
        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If

    End Sub

    Private Sub WriteSunblindGroups(prop As ObjectProperty, node As JContainer)

        ' One property is appended for the whole collection, and each group then becomes a child
        ' beneath it.
        Dim sunblindProp As JProperty = node.AppendProperty(Me.AttributeResolver.GetJsonPropertyName(prop))

        For Each groupItem In ObjectToWrite.SunblindGroups.Value
            ' Children are keyed by GroupId plus one, so group 0 is written under 1.
            Dim groupItemNode As JContainer = sunblindProp.CreatePropertyFromPath(groupItem.GroupId + 1)
            ' Each group is written by whichever writer the resolver picks for it. False is passed
            ' because the group's node was just created.
            ObjectJsonHelper.WriteToJToken(groupItem, groupItemNode, False, WriterResolver)
        Next

    End Sub

End Class
End Namespace
