' Starts the scheduler as a LonWorks device plugin and describes it to the plugin host.
' Construction first installs measurement-unit overrides in the shared DrfManager, then publishes
' product IDs, names and supported requirements to the ShortStack template layer. GetPluginInfo
' later builds the plugin description, pairs each supported program ID with its template, and
' points the DRF catalog at the configured user type folders. OnStoppingPlugin disposes that same
' DrfManager. SelectDevice serves ISelectDeviceProvider by showing a single-selection device
' dialog.
Imports Braretix
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Lns.Plugin
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Plugin
Imports Braretix.Scheduler.Utils

Public Class SchedulerLonPluginStarter
    Inherits LonPluginStarter

    Implements ISelectDeviceProvider

    ''' <summary>
    ''' Overrides are set before the ODM information is registered. Both act on shared static
    ''' managers, so every new instance repeats them.
    ''' </summary>
    Public Sub New()
        SetupDrfOverrides()
        SetOdmInformation()
    End Sub

    ''' <summary>
    ''' Builds the description the host sees. The info is bound to the most specific context
    ''' available: the network when one is open, else the server, else Nothing when there is no
    ''' connection context at all.
    ''' </summary>
    Protected Overrides Function GetPluginInfo() As Network.Data.Lon.Lns.Plugin.PluginInfo
        Dim info As Network.Data.Lon.Lns.Plugin.DevicePluginInfo
        If ConnectionContext Is Nothing Then
            info = New Network.Data.Lon.Lns.Plugin.DevicePluginInfo(Nothing)
        ElseIf ConnectionContext.Network Is Nothing Then
            info = New Network.Data.Lon.Lns.Plugin.DevicePluginInfo(ConnectionContext.Server)
        Else
            info = New Network.Data.Lon.Lns.Plugin.DevicePluginInfo(ConnectionContext.Network)
        End If
        info.Scope = Network.Data.Lon.Lns.Plugin.PluginScope.Device
        info.Name = OdmInfo.CompanyName + " " + Scheduler.Info.Odm.OdmInfo.ProductName
        info.ManufacturerName = OdmInfo.CompanyName
        info.ActiveXName = Scheduler.Info.Odm.OdmInfo.ActiveXLauncherName
        ' FilterDevicesTypes is text in OdmInfo. Boolean.Parse accepts only "true" or "false", in
        ' any case and with surrounding spaces, and throws on anything else, including an empty
        ' value.
        info.FilterDeviceTypes = Boolean.Parse(OdmInfo.FilterDevicesTypes)
        info.Version = Scheduler.Tool.RunTime.ApplicationFileVersion(3)
        ' A single command is registered for function profile templates with program device scope,
        ' under the name that OdmInfo supplies.
        info.AddCommand(Scheduler.Info.Odm.OdmInfo.DeviceCommandName, Lns.LnsClassId.FunctionProfileTemplate, Lns.Plugin.CommandId.Unknown, False, Lns.Plugin.DeviceScope.Program)
        ' Each supported program ID is paired with its template name. Adding a product means
        ' adding a pair here and, if templates refer to it, its variables in SetOdmInformation.
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl103Pid, OdmInfo.Ecl103TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl203Pid, OdmInfo.Ecl203TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl300Pid, OdmInfo.Ecl300TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl400Pid, OdmInfo.Ecl400TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl403Pid, OdmInfo.Ecl403TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl600Pid, OdmInfo.Ecl600TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl600V2Pid, OdmInfo.Ecl600V2TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclVavPid, OdmInfo.EclVavTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclVavNPid, OdmInfo.EclVavNTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclVavSPid, OdmInfo.EclVavSTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclVavSV2Pid, OdmInfo.EclVavSV2TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclVavSOPid, OdmInfo.EclVavSOTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclVvtsPid, OdmInfo.EclVvtsTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclPtu107Pid, OdmInfo.EclPtu107TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclPtu207Pid, OdmInfo.EclPtu207TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclPtu208Pid, OdmInfo.EclPtu208TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclPtu307Pid, OdmInfo.EclPtu307TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.EclPtu308Pid, OdmInfo.EclPtu308TemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl203RTUPid, OdmInfo.Ecl203RTUTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl203UHPid, OdmInfo.Ecl203UHTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl203WUPid, OdmInfo.Ecl203WUTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl300WUPid, OdmInfo.Ecl300WUTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl400AHUPid, OdmInfo.Ecl400AHUTemplateName)
        AddProgramIdToDevicePlugin(info, OdmInfo.Ecl600AHUPid, OdmInfo.Ecl600AHUTemplateName)

        ' This assignment changes the shared DrfManager, not only the returned info, so fetching
        ' plugin info also switches the catalog source to DRF files.
        DrfManager.CatalogSource = Drf.DrfCatalogSourceType.DrfFiles
        ' The base folder is the LonWorks path plus types\User, and each configured folder is
        ' resolved relative to it.
        Dim baseDrfFolderPath As String = IO.Path.Combine(Network.Data.Lon.LonWorksUtils.GetLonWorksPath(), "types")
        baseDrfFolderPath = IO.Path.Combine(baseDrfFolderPath, "User")

        ' DrfFolders is a semicolon-separated list with empty entries dropped. Each entry is
        ' trimmed and its backslashes become the platform separator, so "Vendor\Heat; Cool;"
        ' yields types\User\Vendor\Heat and types\User\Cool. An entry given as a rooted path
        ' replaces the base, as Path.Combine does with a rooted second argument.
        Dim drfFolders() As String = Braretix.Gpl.Info.Odm.OdmInfo.DrfFolders.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
        For Each drfFolder In drfFolders
            Dim tmpPath As String = IO.Path.Combine(baseDrfFolderPath, drfFolder.Trim().Replace("\", IO.Path.DirectorySeparatorChar))
            info.FoldersToAddToCatalog.Add(tmpPath)
        Next
        Return info
    End Function

    ''' <summary>
    ''' Registers display strings for DRF measurement units by numeric index, with global file scope
    ''' and the empty program ID. Index 22 is given an empty string, and 92 and 854 both map to the
    ''' Celsius sign.
    ''' </summary>
    Private Sub SetupDrfOverrides()

        DrfManager.AddMeasurementUnitOverride(FileScope.Global, Network.Data.Lon.ProgramIdInfo.Empty, 22, String.Empty)
        DrfManager.AddMeasurementUnitOverride(FileScope.Global, Network.Data.Lon.ProgramIdInfo.Empty, 41, "min")
        DrfManager.AddMeasurementUnitOverride(FileScope.Global, Network.Data.Lon.ProgramIdInfo.Empty, 43, "sec")
        DrfManager.AddMeasurementUnitOverride(FileScope.Global, Network.Data.Lon.ProgramIdInfo.Empty, 92, "°C") 'Celsius
        DrfManager.AddMeasurementUnitOverride(FileScope.Global, Network.Data.Lon.ProgramIdInfo.Empty, 854, "°C") 'Fix °C
        DrfManager.AddMeasurementUnitOverride(FileScope.Global, Network.Data.Lon.ProgramIdInfo.Empty, 855, "°F")
        DrfManager.AddMeasurementUnitOverride(FileScope.Global, Network.Data.Lon.ProgramIdInfo.Empty, 56, "%")

    End Sub

    ''' <summary>
    ''' Publishes each product's program ID and name to the ShortStack template manager under fixed
    ''' variable names. The registered key is the literal string, not the OdmInfo member name, and
    ''' the two can differ in case ("EclVavSv2Pid" reads EclVavSV2Pid, "Ecl600v2Pid" reads
    ''' Ecl600V2Pid).
    ''' </summary>
    Protected Sub SetOdmInformation()
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavPid", OdmInfo.EclVavPid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavName", OdmInfo.EclVavName)

        ShortStackDeviceTemplateManager.RegisterVariable("EclVavSPid", OdmInfo.EclVavSPid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavSName", OdmInfo.EclVavSName)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavSv2Pid", OdmInfo.EclVavSV2Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavSv2Name", OdmInfo.EclVavSV2Name)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavSOPid", OdmInfo.EclVavSOPid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavSOName", OdmInfo.EclVavSOName)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavNPid", OdmInfo.EclVavNPid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVavNName", OdmInfo.EclVavNName)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVvtsPid", OdmInfo.EclVvtsPid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclVvtsName", OdmInfo.EclVvtsName)

        ShortStackDeviceTemplateManager.RegisterVariable("Ecl103Pid", OdmInfo.Ecl103Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl103Name", OdmInfo.Ecl103Name)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203Pid", OdmInfo.Ecl203Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203Name", OdmInfo.Ecl203Name)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl300Pid", OdmInfo.Ecl300Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl300Name", OdmInfo.Ecl300Name)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl400Pid", OdmInfo.Ecl400Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl400Name", OdmInfo.Ecl400Name)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl403Pid", OdmInfo.Ecl403Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl403Name", OdmInfo.Ecl403Name)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl600Pid", OdmInfo.Ecl600Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl600Name", OdmInfo.Ecl600Name)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl600v2Pid", OdmInfo.Ecl600V2Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl600v2Name", OdmInfo.Ecl600V2Name)

        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203RTUPid", OdmInfo.Ecl203RTUPid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203RTUName", OdmInfo.Ecl203RTUName)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203UHPid", OdmInfo.Ecl203UHPid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203UHName", OdmInfo.Ecl203UHName)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203WUPid", OdmInfo.Ecl203WUPid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl203WUName", OdmInfo.Ecl203WUName)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl300WUPid", OdmInfo.Ecl300WUPid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl300WUName", OdmInfo.Ecl300WUName)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl400AHUPid", OdmInfo.Ecl400AHUPid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl400AHUName", OdmInfo.Ecl400AHUName)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl600AHUPid", OdmInfo.Ecl600AHUPid)
        ShortStackDeviceTemplateManager.RegisterVariable("Ecl600AHUName", OdmInfo.Ecl600AHUName)

        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu107Pid", OdmInfo.EclPtu107Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu107Name", OdmInfo.EclPtu107Name)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu207Pid", OdmInfo.EclPtu207Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu207Name", OdmInfo.EclPtu207Name)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu208Pid", OdmInfo.EclPtu208Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu208Name", OdmInfo.EclPtu208Name)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu307Pid", OdmInfo.EclPtu307Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu307Name", OdmInfo.EclPtu307Name)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu308Pid", OdmInfo.EclPtu308Pid)
        ShortStackDeviceTemplateManager.RegisterVariable("EclPtu308Name", OdmInfo.EclPtu308Name)

        ' Requirements are reset before being re-added from SupportedRequirements. That value is
        ' split on commas, spaces and semicolons, empty entries are dropped, and each item is
        ' lower-cased, so "Foo, BAR;baz" adds foo, bar and baz.
        ShortStackPlatform.ResetRequirements()
        Dim requirements() As String = Braretix.Gpl.Info.Odm.OdmInfo.SupportedRequirements.Split(New String() {",", " ", ";"}, StringSplitOptions.RemoveEmptyEntries)
        For Each requirement In requirements
            ShortStackPlatform.AddRequirement(requirement.ToLower())
        Next

    End Sub

    ''' <summary>
    ''' Device XML templates are looked up in a single folder, Templates\Lon under the application's
    ''' startup directory.
    ''' </summary>
    Protected Overrides Function GetXmlDeviceTemplatesFolders() As System.Collections.Generic.List(Of String)

        Return New List(Of String) From {IO.Path.Combine(IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Templates"), "Lon")}
    End Function

    ''' <summary>
    ''' Releases the shared DrfManager that the constructor and GetPluginInfo configure.
    ''' </summary>
    Protected Overrides Sub OnStoppingPlugin()
        DrfManager.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the device dialog in single-selection mode and preselects the device of the
    ''' application's current platform when there is one. Returns the chosen device on OK and
    ''' Nothing on any other result, and the Using block disposes the dialog on both paths.
    ''' </summary>
    Public Function SelectDevice(application As SchedulerApplication) As Network.Data.IDevice Implements ISelectDeviceProvider.SelectDevice
        Using selectDeviceDialog = New SelectDeviceMultiple()
            selectDeviceDialog.SchApplication = application
            selectDeviceDialog.AllowMultipleSelection = False

            If application.PlatForm IsNot Nothing Then selectDeviceDialog.SelectedDevice = application.PlatForm.Device

            If selectDeviceDialog.ShowDialog() = DialogResult.OK Then
                ' Lets pending window messages run, such as repaints after the dialog closes,
                ' before the caller goes on with the selected device.
                System.Windows.Forms.Application.DoEvents()
                Return selectDeviceDialog.SelectedDevice
            End If
        End Using

        Return Nothing
    End Function
End Class
