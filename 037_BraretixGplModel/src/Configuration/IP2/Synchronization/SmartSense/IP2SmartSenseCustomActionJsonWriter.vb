' Writes a SmartSense custom action as IP2 JSON. The action is nested under a property named after
' it, and its action value is written as a one-based value index. All other properties go through
' the base writer.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The Json writer for a <see cref="SmartSenseCustomAction"/>.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SmartSenseCustomActionJsonAttributeProvider))>
    Public Class IP2SmartSenseCustomActionJsonWriter
        Inherits IP2SmartSenseComponentEntityJsonWriter

        ''' <summary>
        ''' Get or set the object instance to write.
        ''' </summary>
        Public Overloads Property ObjectToWrite As SmartSenseCustomAction
            Get
                Return CType(MyBase.ObjectToWrite, SmartSenseCustomAction)
            End Get
            Set(value As SmartSenseCustomAction)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSenseCustomAction).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken
            ' When a container is requested, a property named by the action's Name is appended and
            ' everything is written inside it. False is passed down so the base writer does not
            ' add a second container.
            Dim actionNode As JToken = If(createContainerNode, JsonTools.AppendProperty(node, ObjectToWrite.Name.Value), node)
            Return MyBase.InternalWriteToJToken(actionNode, False)
        End Function

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            If prop Is ObjectToWrite.ActionValue Then
                ' ActionValue holds a SmartSenseValueHolder. Its zero-based ValueIndex is written
                ' plus one, so index 0 appears as 1 in the JSON.
                JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), DirectCast(ObjectToWrite.ActionValue.Value, SmartSenseValueHolder).ValueIndex.Value + 1)
            Else
                MyBase.WritePropertyToJObject(prop, node)
            End If
        End Sub
    End Class
End Namespace
