' Registers the SmartSense application extensions where the IP platform lacks their platform
' extensions, then reloads the device templates. It builds a simple configuration whose schedules
' are shown and gives its first schedule limits of 15 and 28. The simple BLE profile builder then
' fills a default profile. That profile's global configuration schedule collection must hold one
' entry per schedule, carrying its index, occupancy filter and limits. Templates are reloaded
' again in Finally, after the reflected change to a template component.
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation.Default
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data

''' <summary>
''' 036's simple BLE profile of a SmartSense simple configuration whose schedules are shown on the remote control: each
''' schedule of its schedule component is an entry of the global configuration's schedule collection.
''' </summary>
Public Class SimpleBLEProfileScheduleTests

    <Fact>
    Public Sub EachShownScheduleIsAnEntryOfTheProfilesScheduleCollection()
        ' The SmartSense plug-ins as GFX's extension manager registers them (once per run).
        Dim registered = Braretix.Gpl.Model.Platforms.Platform.GetExtensionsForPlatformType(GetType(IPPlatform))
        ' Each check keeps a later test in the same run from registering an extension a second
        ' time.
        If Not registered.Contains(GetType(Braretix.Gpl.Model.Platforms.IP.SmartSense.SmartSensePlatformExtension)) Then
            DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.SmartSense.SmartSenseApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()
        End If
        If Not registered.Contains(GetType(Braretix.Gpl.Model.Platforms.IP.SmartSense.Default.DefaultSmartSensePlatformExtension)) Then
            DirectCast(New Braretix.Gpl.UI.UIPlatforms.IP.SmartSense.Default.DefaultSmartSenseApplicationExtension(Nothing), Braretix.Gpl.UI.IApplicationExtension).Register()
        End If
        IPDeviceTemplateManager.Instance.ReloadTemplates()
        Try
            Dim project As New Braretix.Gpl.Model.Project()
            project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
            ' A device template that offers schedules on the room device (the shipped ones leave them hidden).
            Dim component = CType(project.DevicePlatform, IPPlatform).DeviceTemplate.GetComponent("SmartSenseSimpleConfiguration")
            ' The private field is set through reflection so ShowSchedules can be used on this
            ' template. The reload in Finally rebuilds the templates afterwards.
            component.GetType().GetField("_ShowSchedulesBrowsable", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(component, True)
            Dim config = CType(project.ResourceManager.CreateNextResource(GetType(SmartSenseSimpleConfigurationResource)), SmartSenseSimpleConfigurationResource)
            config.ShowSchedules.Value = True
            config.ScheduleComponent.Value.ShowSchedulesInPca.Value = True
            Dim schedules = config.ScheduleComponent.Value.Schedules.Value
            ' A new configuration may hold no schedules, so one named Comfort is added to give an
            ' entry to check.
            If schedules.Count = 0 Then schedules.Add(New SmartSenseSchedule("Comfort"))
            Dim schedule = schedules(0)
            schedule.ScheduleValueMinValue.Value = 15
            schedule.ScheduleValueMaxValue.Value = 28

            Dim profile As New DefaultSmartSenseBLEProfile()
            ' No compilation data and no module are supplied. The test inspects only the profile
            ' that the builder fills.
            Dim output As New SmartSenseConfigurationCompilationOutput(CType(Nothing, SmartSenseConfigurationCompilationData))
            Call New SmartSenseCompilationSimpleBLEProfileBuilder(New SmartSenseModuleCompilationOutput(output, Nothing), config).BuildProfile(profile)

            ' The elements are cast to the default schedule configuration type. Their count must
            ' equal the schedule count, one entry for each schedule.
            Dim entries = profile.ConfigurationSection.ConfigurationService.GlobalConfigurationCharacteristic.Value.Value.Schedules.Elements.Value.Cast(Of DefaultSmartSenseBLEScheduleConfiguration)().ToList()
            Assert.Equal(schedules.Count, entries.Count)
            Dim entry = entries(0)
            ' The first schedule's entry has index 0. Its occupancy filter is the schedule's enum
            ' filter widened to ULong, and the limits 15 and 28 come through as floats.
            Assert.Equal(0UL, entry.Index.Value.Value)
            Assert.Equal(CULng(schedule.GetOccupancyEnumFilter()), entry.OccupancyFilter.Value.Value)
            Assert.Equal(15.0F, entry.SetpointLowLimit.Value.Value)
            Assert.Equal(28.0F, entry.SetpointHighLimit.Value.Value)
        Finally
            IPDeviceTemplateManager.Instance.ReloadTemplates()
        End Try
    End Sub

End Class
