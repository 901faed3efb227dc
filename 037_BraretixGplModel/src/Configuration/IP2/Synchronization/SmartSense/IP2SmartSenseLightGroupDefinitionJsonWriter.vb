' Writes SmartSense light group definitions to JSON, with attributes from
' IP2SmartSenseLightGroupDefinitionJsonAttributeProvider. Two properties get custom handling and
' every other property goes to the group definition base writer. LightMode is written as the
' string form of its value. Light groups are written as one child node per group.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense


<ObjectAttributeProviderAttribute(GetType(IP2SmartSenseLightGroupDefinitionJsonAttributeProvider))>
Public Class IP2SmartSenseLightGroupDefinitionJsonWriter
    Inherits IP2SmartSenseGroupDefinitionJsonWriter

    Public Shadows Property ObjectToWrite As SmartSenseLightGroupDefinition
        Get
            Return CType(MyBase.ObjectToWrite, SmartSenseLightGroupDefinition)
        End Get
        Set(ByVal value As SmartSenseLightGroupDefinition)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseLightGroupDefinition).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
        ' The check compares object identity against the definition's own property instance, not
        ' the property name.
        If prop Is ObjectToWrite.LightMode Then
            ' Writes the ToString text of the mode value under the JSON name the attribute
            ' resolver gives, which is "mode" when the light group provider applies.
            WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), ObjectToWrite.LightMode.Value.ToString)
            Return
        End If
        If prop Is ObjectToWrite.LightGroups Then
            WriteLightGroups(prop, node)
            Return
        End If
        MyBase.WritePropertyToJObject(prop, node)
    End Sub

    Private Sub WriteLightGroups(prop As ObjectProperty, node As JContainer)
        Dim groupsProp As JProperty = AppendProperty(node, AttributeResolver.GetJsonPropertyName(prop))
        For Each lightGroup As SmartSenseLightGroup In ObjectToWrite.LightGroups.Value
            ' Child keys are one-based: a group with GroupId 0 is written under "1", and GroupId 2
            ' under "3".
            Dim groupNode As JContainer = CreatePropertyFromPath(groupsProp, CStr(lightGroup.GroupId + 1))
            ' Passes False, so the light group is written straight into the node that was just
            ' created, without another container level.
            ObjectJsonHelper.WriteToJToken(lightGroup, groupNode, False, Me.WriterResolver)
        Next
    End Sub
End Class
End Namespace
