' Serializes an IP2 SmartSense simple configuration resource to JSON, on top of the IP simple
' writer. ShouldWriteProperty applies the base filter first. It then drops HVAC mode properties
' unless ShowHvacMode is set, and drops holders whose management flag is off.
' WritePropertyToJObject matches each remaining property by reference against the resource's own
' property instances and routes it to a dedicated writer; anything unmatched goes to the base
' writer. After the base virtual properties, a "type" entry set to "Simple" is added.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense.Default
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.Synchronization.SmartSense.IP2
''' <summary>
''' JSON Writer for IP2 SmartSense simple configuration resource 
''' </summary>
<ObjectAttributeProviderAttribute(GetType(IP2SmartSenseSimpleConfigurationResourceJsonAttributeProvider))> _
Public Class IP2SmartSenseSimpleConfigurationResourceJsonWriter
    Inherits IPSmartSenseSimpleConfigurationResourceJsonWriter

    ''' <summary>
    ''' Typed view over the base ObjectToWrite; the getter's DirectCast throws InvalidCastException
    ''' if the base holds another resource type.
    ''' </summary>
    Public Shadows Property ObjectToWrite As IP2SmartSenseSimpleConfigurationResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2SmartSenseSimpleConfigurationResource)
        End Get
        Set(value As IP2SmartSenseSimpleConfigurationResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(IP2SmartSenseSimpleConfigurationResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
        Dim shouldWrite As Boolean

        ' The base filter takes precedence, so a property it rejects is never written, whatever
        ' the checks below would decide.
        If Not MyBase.ShouldWriteProperty(prop) Then
            shouldWrite = False
        ElseIf prop Is Me.ObjectToWrite.HvacModeSupportEcoMode OrElse
               prop Is Me.ObjectToWrite.HvacModeValue Then
            '' HVAC mode is written only when shown
            shouldWrite = Me.ObjectToWrite.ShowHvacMode.Value
        ElseIf TypeOf prop.Value Is SmartSenseEntityGroupDefinitionHolder Then
            ' Group and value holders are written only when their own management flag is enabled;
            ' properties of any other kind are written.
            shouldWrite = DirectCast(prop.Value, SmartSenseEntityGroupDefinitionHolder).GroupDefinitionManagementEnabled.Value
        ElseIf TypeOf prop.Value Is SmartSenseEntityValueHolder Then
            shouldWrite = DirectCast(prop.Value, SmartSenseEntityValueHolder).ValueManagementEnabled.Value
        Else
            shouldWrite = True
        End If
        Return shouldWrite
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
        ' Light and sunblind group definitions are tested before the generic value-holder test, so
        ' they always go to the group writer.
        If prop Is Me.ObjectToWrite.LightGroupDefinition OrElse
           prop Is Me.ObjectToWrite.SunblindGroupDefinition Then
            Me.WriteGroupDefinitionHolder(prop, node)

        ElseIf TypeOf prop.Value Is SmartSenseEntityValueHolder Then
            Me.WriteValueHolder(prop, node)

        ElseIf prop Is Me.ObjectToWrite.TemperatureSetpointIncrement Then
            JsonTools.WriteElementValueFromPath(
                node,
                Me.AttributeResolver.GetJsonPropertyFullName(prop),
                Me.ObjectToWrite.GetTemperatureSetpointIncrementValue()
            )

        ElseIf prop Is Me.ObjectToWrite.CustomActionComponent Then
            Me.WriteCustomActionComponent(prop, node)

        ElseIf prop Is Me.ObjectToWrite.ScheduleComponent Then
            Me.WriteScheduleComponent(prop, node)

        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If
    End Sub

    ''' <summary>
    ''' Writes the one-based index of the group definition.
    ''' </summary>
    Private Sub WriteGroupDefinitionHolder(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
        Dim holder As SmartSenseEntityGroupDefinitionHolder = DirectCast(prop.Value, SmartSenseEntityGroupDefinitionHolder)

        ' Stored indices are zero-based and the JSON is one-based, so GroupDefinitionIndex 0 is
        ' written as 1 and 2 as 3.
        JsonTools.WriteElementValueFromPath(node, Me.AttributeResolver.GetJsonPropertyFullName(prop), holder.GroupDefinitionIndex.Value + 1)
    End Sub

    ''' <summary>
    ''' Writes the one-based index of the value.
    ''' </summary>
    Private Sub WriteValueHolder(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
        Dim holder As SmartSenseEntityValueHolder = TryCast(prop.Value, SmartSenseEntityValueHolder)

        ' Same one-based shift as for group definitions: ValueIndex 4 is written as 5.
        JsonTools.WriteElementValueFromPath(node, Me.AttributeResolver.GetJsonPropertyFullName(prop), holder.ValueIndex.Value + 1)
    End Sub

    Private Sub WriteCustomActionComponent(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
        Dim component As SmartSenseCustomActionComponent = DirectCast(prop.Value, SmartSenseCustomActionComponent)
        ' The property is created at the attribute-resolved path, then cast to JProperty so that
        ' its Value can be replaced by the array of action names.
        Dim customActionNode As JContainer = JsonTools.CreatePropertyFromPath(node, Me.AttributeResolver.GetJsonPropertyFullName(prop))

        Me.WriteCustomAction(component, DirectCast(customActionNode, JProperty))
    End Sub

    ''' <summary>
    ''' Writes the names of the custom actions.
    ''' </summary>
    Private Sub WriteCustomAction(component As SmartSenseCustomActionComponent, customActionNode As JProperty)
        Dim actions As New JArray()

        ' Each holder stores a reference index. The index is resolved through the manager of the
        ' resource's CustomActionComponent, and only the action's name is kept, so the output
        ' lists names in holder order. An empty list yields an empty array.
        For Each actionHolder As SmartSenseEntityCustomActionHolder In component.CustomActions.Value
            actions.Add(New JValue(Me.ObjectToWrite.CustomActionComponent.Value.CustomActionManager.GetCustomAction(actionHolder.ReferenceIndexProperty.Value).Name.Value))
        Next
        customActionNode.Value = actions
    End Sub

    Private Sub WriteScheduleComponent(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
        Dim schedule As SmartSenseScheduleComponent = DirectCast(prop.Value, SmartSenseScheduleComponent)
        Dim scheduleNode As JContainer = JsonTools.CreatePropertyFromPath(node, Me.AttributeResolver.GetJsonPropertyFullName(prop))

        ' The schedule is serialized through the shared writer resolver, so the writer registered
        ' for its type produces the nested content.
        ObjectJsonHelper.WriteToJToken(schedule, scheduleNode, False, Me.WriterResolver)
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
        MyBase.WriteVirtualPropertiesToJObject(rootNode)
        ' Added after the base virtual properties so that the output carries "type": "Simple".
        JsonTools.WriteElementValueFromPath(rootNode, "type", "Simple")
    End Sub

End Class

End Namespace
