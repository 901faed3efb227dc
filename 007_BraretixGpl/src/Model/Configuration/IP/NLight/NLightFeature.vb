' Lists device and channel features, each tagged with a display description, the resource type it
' maps to and an object identifier offset. PoleApplicable device features take a ten-wide offset
' range instead of a single offset. Channel features add a FeatureName and reuse the single
' offsets of their device counterparts. Enum values, list order and offsets are independent, so
' the attributes must be read to get the mapping.
Imports System.ComponentModel

Namespace Model.Configuration.IP.NLight

    Public Enum NLightFeature
        ''' <summary>
        ''' Every member has an explicit value, so moving a line changes neither its number nor its
        ''' offset.
        ''' </summary>
        <Description("Online")> <MapToResource(GetType(NLightOnlineResource))> <ObjectIdentifierOffset(0)> Online = 0
        <Description("Measured Light Level")> <MapToResource(GetType(NLightMeasuredLightLevelResource))> <ObjectIdentifierOffset(1)> LightLevel = 1
        <Description("Dimming Input Level")> <MapToResource(GetType(NLightDimmingInputLevelResource))> <ObjectIdentifierOffset(2)> DimInLevel = 2
        <Description("Active Load")> <MapToResource(GetType(NLightActiveLoadResource))> <ObjectIdentifierOffset(3)> ActiveLoad = 3
        ''' <summary>
        ''' BatteryStatus has value 17 but offset 4, so neither the enum value nor the list position
        ''' can stand in for the offset.
        ''' </summary>
        <Description("Battery Status")> <MapToResource(GetType(NLightBatteryStatusResource))> <ObjectIdentifierOffset(4)> BatteryStatus = 17
        ''' <summary>
        ''' Pole ranges are ten wide and do not overlap: DimLevel 10 to 19, Occupied 20 to 29, and
        ''' so on up to SystemInLevel 60 to 69. ProfileState then takes the single offset 70.
        ''' </summary>
        <Description("Dimming Output Level")> <PoleApplicable(True)> <MapToResource(GetType(NLightDimmingOutputLevelResource))> <ObjectIdentifierOffsetRange(10, 19)> DimLevel = 4
        <Description("Occupied")> <PoleApplicable(True)> <MapToResource(GetType(NLightOccupiedResource))> <ObjectIdentifierOffsetRange(20, 29)> Occupied = 5
        <Description("Relay State")> <PoleApplicable(True)> <MapToResource(GetType(NLightRelayStateResource))> <ObjectIdentifierOffsetRange(30, 39)> RelayState = 6
        <Description("Photocell Inhibit")> <PoleApplicable(True)> <MapToResource(GetType(NLightPhotocellInhibitResource))> <ObjectIdentifierOffsetRange(40, 49)> PCellInhibit = 7
        ''' <summary>
        ''' SystemInState and SystemInLevel are listed with the pole features but numbered 15 and
        ''' 16. This puts them after the channel members 9 to 14.
        ''' </summary>
        <Description("System Input State")> <PoleApplicable(True)> <MapToResource(GetType(NLightSystemInputStateResource))> <ObjectIdentifierOffsetRange(50, 59)> SystemInState = 15
        <Description("System Input Level")> <PoleApplicable(True)> <MapToResource(GetType(NLightSystemInputLevelResource))> <ObjectIdentifierOffsetRange(60, 69)> SystemInLevel = 16
        <Description("Profile State")> <MapToResource(GetType(NLightProfileStateResource))> <ObjectIdentifierOffset(70)> ProfileState = 8

        '' Channel features 
        <Description("Online")> <FeatureName("Online")> <MapToResource(GetType(NLightChannelOnlineResource))> <ObjectIdentifierOffset(0)> ChannelOnline = 9
        <Description("Active Load")> <FeatureName("ActiveLoad")> <MapToResource(GetType(NLightChannelActiveLoadResource))> <ObjectIdentifierOffset(3)> ChannelActiveLoad = 10
        <Description("Dimming Output Level")> <FeatureName("DimLevel")> <MapToResource(GetType(NLightChannelDimmingOutputLevelResource))> <ObjectIdentifierOffset(10)> ChannelDimLevel = 11
        <Description("Occupied")> <FeatureName("Occupied")> <MapToResource(GetType(NLightChannelOccupiedResource))> <ObjectIdentifierOffset(20)> ChannelOccupied = 12
        <Description("Relay State")> <FeatureName("RelayState")> <MapToResource(GetType(NLightChannelRelayStateResource))> <ObjectIdentifierOffset(30)> ChannelRelayState = 13
        <Description("Photocell Inhibit")> <FeatureName("PhotocellInhibit")> <MapToResource(GetType(NLightChannelPhotocellInhibitResource))> <ObjectIdentifierOffset(40)> ChannelPhotocellInhibit = 14
    End Enum
End Namespace
