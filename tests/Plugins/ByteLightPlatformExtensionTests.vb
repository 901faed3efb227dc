' Checks which BACnet object identifiers the ByteLight platform extension maps to its group
' resource.
Imports Braretix.Gpl.Model.Configuration.IP.ByteLight
Imports Braretix.Gpl.Model.Platforms.IP.ByteLight
Imports Braretix.Network.Data.Bacnet

''' <summary>The ByteLight plug-in's model side as the IP platform takes it in (022).</summary>
Public Class ByteLightPlatformExtensionTests

    <Fact>
    Public Sub OnlyAnalogOutputsStrictlyBetween20000And21000AreGroups()
        Dim extension As New ByteLightPlatformExtension(Nothing)

        ' Only analog outputs count, and both 20000 and 21000 are excluded, so 20001 is the lowest
        ' group instance. An analog value with the same instance gives Nothing.
        Assert.Equal(GetType(ByteLightGroupResource), extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogOutput, 20001)))
        Assert.Null(extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogOutput, 20000)))
        Assert.Null(extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogOutput, 21000)))
        Assert.Null(extension.GetResourceTypeFromObjectIdentifier(New ObjectIdentifier(ObjectType.AnalogValue, 20001)))
    End Sub

End Class
