' Checks that the IP2 SmartSense module block tells its input ports apart. The CO2 alarm
' high-limit port, fetched by name, counts only as a high-limit port, and the enabled input does
' not count as a deadband port.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.SmartSense

''' <summary>The SmartSense plug-in's model side as the IP platform takes it in (035).</summary>
Public Class SmartSensePlatformExtensionTests

    <Fact>
    Public Sub IP2ModuleTellsItsAlarmLimitPortsApart()
        Dim block As New Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense.IP2SmartSenseModule()
        Dim highLimit = CType(block.InputPorts("CO2AlarmHighLimit"), Braretix.Gpl.Model.Shapes.Blocks.Port)

        Assert.True(block.IsAlarmHighLimitInputPort(highLimit))
        Assert.False(block.IsAlarmLowLimitInputPort(highLimit))
        Assert.False(block.IsAlarmDeadbandInputPort(block.EnabledInput))
    End Sub

End Class
