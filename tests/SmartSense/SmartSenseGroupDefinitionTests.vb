' Checks how SmartSenseGroupDefinitionManager keeps light group definitions. New definitions take
' consecutive indexes from 0, can be fetched back by index, and point back at their manager. A
' definition that a holder has acquired is not removed as unused until it is released with the
' same type, index and holder.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

''' <summary>The group definitions (lights, sunblinds) of a SmartSense device (035).</summary>
Public Class SmartSenseGroupDefinitionTests

    <Fact>
    Public Sub LightGroupDefinitionsAreCreatedAtTheNextFreeIndex()
        Dim manager As New SmartSenseGroupDefinitionManager(Nothing)

        Dim first = manager.CreateGroupDefinition(GetType(SmartSenseLightGroupDefinition))
        Dim second = manager.CreateGroupDefinition(GetType(SmartSenseLightGroupDefinition))

        Assert.Equal(0, first.Index)
        Assert.Equal(1, second.Index)
        Assert.Same(second, manager.GetGroupDefinition(Of SmartSenseLightGroupDefinition)(1))
        Assert.Same(manager, first.GroupDefinitionManager)
    End Sub

    <Fact>
    Public Sub ADefinitionWithUsersIsNotRemovedAsUnused()
        Dim manager As New SmartSenseGroupDefinitionManager(Nothing)
        Dim definition = manager.CreateGroupDefinition(GetType(SmartSenseLightGroupDefinition))
        Dim holder As New SmartSenseEntityGroupDefinitionHolder("Lights", GetType(SmartSenseLightGroupDefinition))

        Assert.True(manager.AcquireGroupDefinition(GetType(SmartSenseLightGroupDefinition), definition.Index, holder))

        ' While the holder's acquisition stands, removal refuses and returns False. The release
        ' that follows must name the same type, index and holder that acquired it before removal
        ' succeeds.
        Assert.False(manager.TryRemoveGroupDefinitionIfUnused(definition))
        manager.ReleaseGroupDefinition(GetType(SmartSenseLightGroupDefinition), definition.Index, holder)
        Assert.True(manager.TryRemoveGroupDefinitionIfUnused(definition))
    End Sub

End Class
