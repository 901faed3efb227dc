' These tests check where LNS plug-in commands land and which objects they accept. A
' LonMarkObjectCommandInfo condition is tested against a property read from the object passed in.
' AddCommand places each command, by its DeviceScope, in the DeviceCommands or
' LonMarkObjectCommands view of the same Commands collection. Clone attaches the copy to the
' target plugin.
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Network.Data.Lon.Lns.Plugin

''' <summary>LNS plug-in commands (028): where a command goes and on which LonMark objects.</summary>
Public Class LnsPluginTests

    ''' <summary>
    ''' LonMarkObjectStandIn has only TypeIndex, so a match can come only from that property's
    ''' value.
    ''' </summary>
    Public Class LonMarkObjectStandIn
        Public Property TypeIndex As Integer
    End Class

    <Fact>
    Public Sub LonMarkObjectCommandGoesOnlyOnObjectsMeetingItsConditions()
        Dim plugin As New DevicePluginInfo(Nothing)
        Dim command As New LonMarkObjectCommandInfo(plugin, "Configure", String.Empty, LnsClassId.LonMarkObject, CommandId.Configure, True)
        ' The condition names the property and its required value, giving a match at TypeIndex
        ' 20000 and none at 3.
        command.AddCondition("TypeIndex=20000")

        Assert.True(command.ConditionMatchs(New LonMarkObjectStandIn With {.TypeIndex = 20000}))
        Assert.False(command.ConditionMatchs(New LonMarkObjectStandIn With {.TypeIndex = 3}))
    End Sub

    <Fact>
    Public Sub CommandsAreSortedByScope()
        Dim plugin As New DevicePluginInfo(Nothing)
        plugin.AddCommand("Device", LnsClassId.AppDevice, CommandId.Configure, True, DeviceScope.Device)
        plugin.AddCommand("Object", LnsClassId.LonMarkObject, CommandId.Configure, False, DeviceScope.LonMarkObject)

        ' The two commands share one Commands count of 2, while each scope view holds one of them.
        Assert.Equal(2, plugin.Commands.Count)
        Assert.Single(plugin.Commands.DeviceCommands)
        Assert.Single(plugin.Commands.LonMarkObjectCommands)
        ' Removing through Commands also empties DeviceCommands, so the views read from the same
        ' collection.
        plugin.Commands.Remove(plugin.Commands.DeviceCommands(0))
        Assert.Empty(plugin.Commands.DeviceCommands)
    End Sub

    <Fact>
    Public Sub CommandWithoutDescriptionIsCopiedToAnotherPlugin()
        Dim plugin As New DevicePluginInfo(Nothing)
        plugin.AddCommand("Device", LnsClassId.AppDevice, CommandId.Configure, True, DeviceScope.Device)
        Dim other As New DevicePluginInfo(Nothing)

        Dim copy = CType(plugin.Commands(0).Clone(other), CommandInfo)

        Assert.Equal("Device", copy.Name)
        ' Assert.Same shows that Clone adds the very copy it returns to the other plugin's device
        ' commands.
        Assert.Same(copy, other.Commands.DeviceCommands(0))
    End Sub

End Class
