' Builds a LON device plugin description whose names, program IDs, type indexes and DRF folders
' all come from Info.Odm.OdmInfo. Construction does two things in order. It first registers
' measurement-unit label overrides with the static DrfManager. It then copies ODM values into
' static model-layer registries: NeuronChipPlatform.PlatformInformation, the short stack template
' manager's named variables and the short stack requirement list. GetPluginInfo later reads the
' same OdmInfo values to describe the plugin, its device and LonMark object commands, its
' supported program IDs and the DRF folders to add to the catalog. GetXmlDeviceTemplatesFolders
' names the template folder, OnStoppingPlugin disposes the DrfManager, and SelectDevice shows a
' single-choice device dialog; the registries are static, so they are shared by the whole process
' rather than owned by one instance.
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Network.Data.Lon.Lns.Plugin
Imports Braretix.Gpl.Model


Namespace Startup
    ''' <summary>
    ''' Define information required by the plugin to add custom initialization/termination logic in the plugin.
    ''' </summary>
    Public Class GplLonPluginStarter
        Inherits Braretix.Plugin.LonPluginStarter
        Implements ISelectDeviceProvider


        ''' <summary>
        ''' Initializes a new instance of the <see cref="GplLonPluginStarter" /> class.
        ''' </summary>
        Public Sub New()
            ' Both setup steps run when the starter is constructed, not when the plugin is
            ' started, so the static DRF and model registries are filled as soon as an instance
            ' exists.
            Me.SetupDrfOverrides()
            ' SetOdmInformation runs CInt conversions and a Split on branding values, so an
            ' unconvertible value throws here and the starter cannot be constructed at all.
            Me.SetOdmInformation()

        End Sub

        ''' <summary>
        ''' Gets the associated plugin information.
        ''' </summary>
        ''' <returns>The associated plugin information</returns>
        Protected Overrides Function GetPluginInfo() As Braretix.Network.Data.Lon.Lns.Plugin.PluginInfo
            ' The information will be sent to the devices
            Dim pluginInfo As DevicePluginInfo

            ' Passes the most specific LNS object available to the DevicePluginInfo constructor.
            ' No connection context gives Nothing, a context whose Network is Nothing gives its
            ' Server, and an open network gives the Network. For example, a context connected to a
            ' server that has not yet opened a network takes the middle branch.
            If Me.ConnectionContext Is Nothing Then
                pluginInfo = New DevicePluginInfo(Nothing)
            ElseIf Me.ConnectionContext.Network Is Nothing Then
                pluginInfo = New DevicePluginInfo(Me.ConnectionContext.[Server])
            Else
                pluginInfo = New DevicePluginInfo(Me.ConnectionContext.Network)
            End If
            ' Marks the plugin itself as device-scoped; the commands added below carry their own
            ' class and command IDs.
            pluginInfo.Scope = PluginScope.Device
            ' The display name is company and product joined by a single space, so CompanyName "X"
            ' with ProductName "Y" gives "X Y"; an empty ProductName leaves a trailing space.
            pluginInfo.Name = Info.Odm.OdmInfo.CompanyName & " " & Info.Odm.OdmInfo.ProductName
            pluginInfo.ManufacturerName = Info.Odm.OdmInfo.CompanyName
            pluginInfo.ActiveXName = Info.Odm.OdmInfo.ActiveXLauncherName
            ' Boolean.Parse accepts only "True" or "False", in any case and with surrounding
            ' whitespace. Any other text throws FormatException and Nothing throws
            ' ArgumentNullException, so a bad branding entry makes GetPluginInfo fail rather than
            ' fall back to a default.
            pluginInfo.FilterDeviceTypes = Boolean.Parse(Info.Odm.OdmInfo.FilterDevicesTypes)
            ' The version comes from the entry assembly, the executable that started the process,
            ' not from this plugin assembly. Only three components are kept, so 4.2.7.1530 is
            ' reported as "4.2.7".
            pluginInfo.Version = System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString(3)

            ' Gets the information about the "device" commands exposed in the plugin.
            pluginInfo.AddCommand(Info.Odm.OdmInfo.DeviceCommandName, LnsClassId.AppDevice, CommandId.Configure, True,
                    DeviceScope.Device)

            ' Add "LMO" command.
            Dim lmoCommand As New LonMarkObjectCommandInfo(pluginInfo, Info.Odm.OdmInfo.LmoCommandName, String.Empty,
                                                            LnsClassId.LonMarkObject, CommandId.Configure,
                                                            True)
            ' The condition text is the literal prefix plus the configured index, so an index
            ' value of 10 produces "TypeIndex=10". SetOdmInformation converts this same OdmInfo
            ' value with CInt into FreeProgLonMarkObjectTypeIndex, so the command condition and
            ' the model refer to one configured index.
            lmoCommand.AddCondition("TypeIndex=" & Info.Odm.OdmInfo.FreeProgLonMarkObjectTypeIndex)
            pluginInfo.AddCommand(lmoCommand)

            ' Add "Programs" supported by the plugin. Note that each "Program Id" must be added to the plugin here.
            ' Note that this will help the application filter of the list of all devices only to those of interest (with the "Show only devices supported by installed plugins" checkbox in the device database dialog).
            ' When a plugin needs to be associated to a Program Id, the Program Id must be defined as a constant in the UI and a specific plugin will need be added here.
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecp103Pid, Info.Odm.OdmInfo.Ecp103TemplateName)
            ' These ECP program IDs are the same ones SetOdmInformation copies into
            ' NeuronChipPlatform.PlatformInformation, so adding an ECP model needs an entry in
            ' both methods.
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecp203Pid, Info.Odm.OdmInfo.Ecp203TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecp300Pid, Info.Odm.OdmInfo.Ecp300TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecp400Pid, Info.Odm.OdmInfo.Ecp400TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecp403Pid, Info.Odm.OdmInfo.Ecp403TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecp500Pid, Info.Odm.OdmInfo.Ecp500TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EcpPTUAPid, Info.Odm.OdmInfo.EcpPTUATemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EcpPTUPid, Info.Odm.OdmInfo.EcpPTUTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EcpVAVPid, Info.Odm.OdmInfo.EcpVAVTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EcpVAVSPid, Info.Odm.OdmInfo.EcpVAVSTemplateName)

            ' Unlike the ECP group, these ECL program IDs are not pushed to NeuronChipPlatform.
            ' SetOdmInformation instead registers each of them, together with a matching name, as
            ' a short stack template variable.
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl103Pid, Info.Odm.OdmInfo.Ecl103TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl203Pid, Info.Odm.OdmInfo.Ecl203TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl300Pid, Info.Odm.OdmInfo.Ecl300TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl400Pid, Info.Odm.OdmInfo.Ecl400TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl403Pid, Info.Odm.OdmInfo.Ecl403TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl600Pid, Info.Odm.OdmInfo.Ecl600TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl600V2Pid, Info.Odm.OdmInfo.Ecl600V2TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclVavPid, Info.Odm.OdmInfo.EclVavTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclVavNPid, Info.Odm.OdmInfo.EclVavNTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclVavSPid, Info.Odm.OdmInfo.EclVavSTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclVavSV2Pid, Info.Odm.OdmInfo.EclVavSV2TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclVavSOPid, Info.Odm.OdmInfo.EclVavSOTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclVvtsPid, Info.Odm.OdmInfo.EclVvtsTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclVavIRCPid, Info.Odm.OdmInfo.EclVavIRCTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclPtu107Pid, Info.Odm.OdmInfo.EclPtu107TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclPtu207Pid, Info.Odm.OdmInfo.EclPtu207TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclPtu208Pid, Info.Odm.OdmInfo.EclPtu208TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclPtu307Pid, Info.Odm.OdmInfo.EclPtu307TemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.EclPtu308Pid, Info.Odm.OdmInfo.EclPtu308TemplateName)

            ' These ECL application variants follow the same rule as the group above: each ID here
            ' is also registered with its name as a short stack variable in SetOdmInformation.
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl203RTUPid, Info.Odm.OdmInfo.Ecl203RTUTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl203UHPid, Info.Odm.OdmInfo.Ecl203UHTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl203WUPid, Info.Odm.OdmInfo.Ecl203WUTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl300WUPid, Info.Odm.OdmInfo.Ecl300WUTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl400AHUPid, Info.Odm.OdmInfo.Ecl400AHUTemplateName)
            Me.AddProgramIdToDevicePlugin(pluginInfo, Info.Odm.OdmInfo.Ecl600AHUPid, Info.Odm.OdmInfo.Ecl600AHUTemplateName)

            ' Add folders containing the DRF files shipped with the plugin
            ' NOTE: Adding Folder will force drf manager reload. If this is done more than once in a row then last
            '           folder wins and multiple reloading is triggered in small amount of time
            ' Force usage of Global Catalog
            Braretix.Network.Data.Lon.Drf.DrfManager.CatalogSource = Braretix.Network.Data.Lon.Drf.DrfCatalogSourceType.Global
            ' Resolves the user types folder under the LonWorks installation, which is the base
            ' for every configured DRF folder. If GetLonWorksPath returned C:\LonWorks, the result
            ' would be C:\LonWorks\types\User.
            Dim pluginUserDirectory = System.IO.Path.Combine(Braretix.Network.Data.Lon.LonWorksUtils.GetLonWorksPath(), "types")
            pluginUserDirectory = System.IO.Path.Combine(pluginUserDirectory, "User")
            ' Add all folders configured in branding.xml
            Dim drfFolders As String() = Info.Odm.OdmInfo.DrfFolders.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
            ' DrfFolders is semicolon-separated with empty entries dropped, so "A;;B;" yields two
            ' folders and an empty setting adds none. Entries are added in the configured order
            ' and duplicates are not removed.
            For Each drfFolder As String In drfFolders
                ' Trimming lets "A; B" work in the branding value. An entry made only of spaces
                ' survives RemoveEmptyEntries and trims to "", which Path.Combine turns into the
                ' User folder itself.
                drfFolder = drfFolder.Trim()
                ' Converts backslashes to the platform separator; on Windows the separator is
                ' already a backslash, so the text is unchanged.
                drfFolder = drfFolder.Replace("\", System.IO.Path.DirectorySeparatorChar)
                ' Path.Combine returns the second path unchanged when it is rooted. So
                ' "Vendor\Drf" becomes ...\types\User\Vendor\Drf, while an absolute entry such as
                ' "D:\Drf" bypasses the User folder entirely.
                drfFolder = System.IO.Path.Combine(pluginUserDirectory, drfFolder)
                ' Only the combined path is stored and no existence check is made, so a misspelled
                ' folder name is still added to the list.
                pluginInfo.FoldersToAddToCatalog.Add(drfFolder)
            Next

            ' Returns the plugin information.
            Return pluginInfo
        End Function

        ''' <summary>
        ''' Setup DRF overrides in the application context
        ''' </summary>
        Private Sub SetupDrfOverrides()
            ' Make sure we make the "empty" unit non-forceable
            ' Set empty (22) to ""
            DrfManager.AddMeasurementUnitOverride(FileScope.Global, ProgramIdInfo.Empty, 22, String.Empty)
            ' Set Minutes (41) to "min"
            DrfManager.AddMeasurementUnitOverride(FileScope.Global, ProgramIdInfo.Empty, 41, "min")
            ' Set Seconds (43) to "sec"
            DrfManager.AddMeasurementUnitOverride(FileScope.Global, ProgramIdInfo.Empty, 43, "sec")
            ' Set Degree C (92) to "°C"
            DrfManager.AddMeasurementUnitOverride(FileScope.Global, ProgramIdInfo.Empty, 92, "°C")
            ' Set Delta Degree C (854) to "°C"
            DrfManager.AddMeasurementUnitOverride(FileScope.Global, ProgramIdInfo.Empty, 854, "°C")
            ' Set Delta Degree F (855) to "°F"
            DrfManager.AddMeasurementUnitOverride(FileScope.Global, ProgramIdInfo.Empty, 855, "°F")
            ' Set Percent (56) to "%"
            DrfManager.AddMeasurementUnitOverride(FileScope.Global, ProgramIdInfo.Empty, 56, "%")
        End Sub

        ''' <summary>
        ''' Setup the ODM supplied BCX Object Type references used in the IM6.
        ''' </summary>
        Protected Sub SetOdmInformation()
            ' Initialize Constants for retrieving current object type index
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.Ecp103Pid = Info.Odm.OdmInfo.Ecp103Pid
            ' Together with the preceding assignment, these copy the same ten ECP program IDs that
            ' GetPluginInfo advertises into the NeuronChip platform's static information, without
            ' conversion. A new ECP model needs a line here as well.
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.Ecp203Pid = Info.Odm.OdmInfo.Ecp203Pid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.Ecp300Pid = Info.Odm.OdmInfo.Ecp300Pid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.Ecp400Pid = Info.Odm.OdmInfo.Ecp400Pid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.Ecp403Pid = Info.Odm.OdmInfo.Ecp403Pid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.Ecp500Pid = Info.Odm.OdmInfo.Ecp500Pid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.EcpPTUAPid = Info.Odm.OdmInfo.EcpPTUAPid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.EcpPTUPid = Info.Odm.OdmInfo.EcpPTUPid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.EcpVAVPid = Info.Odm.OdmInfo.EcpVAVPid
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.EcpVAVSPid = Info.Odm.OdmInfo.EcpVAVSPid
            ' From here on each value passes through CInt before assignment. A value that cannot
            ' be converted throws InvalidCastException, or OverflowException if it is outside the
            ' Integer range, out of the constructor. For string input, fractional text is rounded
            ' half to even, so "2.5" becomes 2.
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.OutputSignalTypesTypeIndex = CInt(Info.Odm.OdmInfo.OutputSignalTypesTypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.DamperResponseTypeIndex = CInt(Info.Odm.OdmInfo.DamperResponseTypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.KFactorTypeIndex = CInt(Info.Odm.OdmInfo.KFactorTypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.ObjectOptionsTypeIndex = CInt(Info.Odm.OdmInfo.ObjectOptionsTypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.ConstantNum1to7TypeIndex = CInt(Info.Odm.OdmInfo.ConstantNum1to7TypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.ConstantNum8to14TypeIndex = CInt(Info.Odm.OdmInfo.ConstantNum8to14TypeIndex)
            ' Visual Basic identifiers ignore case, so the lower-case "n" in the source property
            ' name makes no difference to which member is read.
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.ConstantNum15to21TypeIndex = CInt(Info.Odm.OdmInfo.Constantnum15to21TypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.ConstantNum22to28TypeIndex = CInt(Info.Odm.OdmInfo.ConstantNum22to28TypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.ConstantEnum1to31TypeIndex = CInt(Info.Odm.OdmInfo.ConstantEnum1to31TypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.NodeObjectLonMarkObjectTypeIndex = CInt(Info.Odm.OdmInfo.NodeObjectLonMarkObjectTypeIndex)
            Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform.PlatformInformation.FreeProgLonMarkObjectTypeIndex = CInt(Info.Odm.OdmInfo.FreeProgLonMarkObjectTypeIndex)

            ' Setup some short stack information
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavPid", Info.Odm.OdmInfo.EclVavPid)
            ' Each registration pairs a literal key with an OdmInfo value, and the key text is
            ' independent of the property name. For example, the key "Ecl600v2Pid" is fed from
            ' property Ecl600V2Pid, so renaming a property does not rename its key.
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavName", Info.Odm.OdmInfo.EclVavName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavSPid", Info.Odm.OdmInfo.EclVavSPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavSName", Info.Odm.OdmInfo.EclVavSName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavSv2Pid", Info.Odm.OdmInfo.EclVavSV2Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavSv2Name", Info.Odm.OdmInfo.EclVavSV2Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavSOPid", Info.Odm.OdmInfo.EclVavSOPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavSOName", Info.Odm.OdmInfo.EclVavSOName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavNPid", Info.Odm.OdmInfo.EclVavNPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavNName", Info.Odm.OdmInfo.EclVavNName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVvtsPid", Info.Odm.OdmInfo.EclVvtsPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVvtsName", Info.Odm.OdmInfo.EclVvtsName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavIRCPid", Info.Odm.OdmInfo.EclVavIRCPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclVavIRCName", Info.Odm.OdmInfo.EclVavIRCName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl103Pid", Info.Odm.OdmInfo.Ecl103Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl103Name", Info.Odm.OdmInfo.Ecl103Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203Pid", Info.Odm.OdmInfo.Ecl203Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203Name", Info.Odm.OdmInfo.Ecl203Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl300Pid", Info.Odm.OdmInfo.Ecl300Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl300Name", Info.Odm.OdmInfo.Ecl300Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl400Pid", Info.Odm.OdmInfo.Ecl400Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl400Name", Info.Odm.OdmInfo.Ecl400Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl403Pid", Info.Odm.OdmInfo.Ecl403Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl403Name", Info.Odm.OdmInfo.Ecl403Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl600Pid", Info.Odm.OdmInfo.Ecl600Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl600Name", Info.Odm.OdmInfo.Ecl600Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl600v2Pid", Info.Odm.OdmInfo.Ecl600V2Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl600v2Name", Info.Odm.OdmInfo.Ecl600V2Name)
            ' From here the ECx, sensor, button and ECSmart entries register only name keys, with
            ' no matching program ID key.
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecx400Name", Info.Odm.OdmInfo.Ecx400Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecx410Name", Info.Odm.OdmInfo.Ecx410Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecx420Name", Info.Odm.OdmInfo.Ecx420Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ComSensorName", Info.Odm.OdmInfo.ComSensorName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorMLName", Info.Odm.OdmInfo.MultiSensorMLName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorMLTName", Info.Odm.OdmInfo.MultiSensorMLTName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorMName", Info.Odm.OdmInfo.MultiSensorMName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("SmartButtonName", Info.Odm.OdmInfo.SmartButtonName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxLight4Name", Info.Odm.OdmInfo.ECxLight4Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxLight4DName", Info.Odm.OdmInfo.ECxLight4DName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxBlind4Name", Info.Odm.OdmInfo.ECxBlind4Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxBlind4LVName", Info.Odm.OdmInfo.ECxBlind4LVName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxDuo2D2Name", Info.Odm.OdmInfo.ECxDuo2D2Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxx50Name", Info.Odm.OdmInfo.ECxx50Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu107Pid", Info.Odm.OdmInfo.EclPtu107Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu107Name", Info.Odm.OdmInfo.EclPtu107Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu207Pid", Info.Odm.OdmInfo.EclPtu207Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu207Name", Info.Odm.OdmInfo.EclPtu207Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu208Pid", Info.Odm.OdmInfo.EclPtu208Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu208Name", Info.Odm.OdmInfo.EclPtu208Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu307Pid", Info.Odm.OdmInfo.EclPtu307Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu307Name", Info.Odm.OdmInfo.EclPtu307Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu308Pid", Info.Odm.OdmInfo.EclPtu308Pid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("EclPtu308Name", Info.Odm.OdmInfo.EclPtu308Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203RTUPid", Info.Odm.OdmInfo.Ecl203RTUPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203RTUName", Info.Odm.OdmInfo.Ecl203RTUName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203UHPid", Info.Odm.OdmInfo.Ecl203UHPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203UHName", Info.Odm.OdmInfo.Ecl203UHName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203WUPid", Info.Odm.OdmInfo.Ecl203WUPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl203WUName", Info.Odm.OdmInfo.Ecl203WUName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl300WUPid", Info.Odm.OdmInfo.Ecl300WUPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl300WUName", Info.Odm.OdmInfo.Ecl300WUName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl400AHUPid", Info.Odm.OdmInfo.Ecl400AHUPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl400AHUName", Info.Odm.OdmInfo.Ecl400AHUName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl600AHUPid", Info.Odm.OdmInfo.Ecl600AHUPid)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("Ecl600AHUName", Info.Odm.OdmInfo.Ecl600AHUName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartComfortTSOName", Info.Odm.OdmInfo.ECSmartComfortTSOName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartComfortSName", Info.Odm.OdmInfo.ECSmartComfortSName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartComfortTSName", Info.Odm.OdmInfo.ECSmartComfortTSName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartComfortTSFName", Info.Odm.OdmInfo.ECSmartComfortTSFName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartComfortTSOFName", Info.Odm.OdmInfo.ECSmartComfortTSOFName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartFullName", Info.Odm.OdmInfo.ECSmartFullName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartAirTCHName", Info.Odm.OdmInfo.ECSmartAirTCHName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartAirTCName", Info.Odm.OdmInfo.ECSmartAirTCName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartAirTHName", Info.Odm.OdmInfo.ECSmartAirTHName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartAirTName", Info.Odm.OdmInfo.ECSmartAirTName)
            ' Five ModelType keys follow, for ECSmartComfort, IRRemote, MultiSensor, ComSensor and
            ' ECxLightBlind; their ModelName keys are registered further down.
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartComfortModelType", Info.Odm.OdmInfo.ECSmartComfortModelType)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("IRRemoteModelType", Info.Odm.OdmInfo.IRRemoteModelType)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorModelType", Info.Odm.OdmInfo.MultiSensorModelType)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ComSensorModelType", Info.Odm.OdmInfo.ComSensorModelType)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxLightBlindModelType", Info.Odm.OdmInfo.ECxLightBlindModelType)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("IRRemoteName", Info.Odm.OdmInfo.IRRemoteName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorMLName", Info.Odm.OdmInfo.MultiSensorMLName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorMLTName", Info.Odm.OdmInfo.MultiSensorMLTName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorMName", Info.Odm.OdmInfo.MultiSensorMName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ComSensorName", Info.Odm.OdmInfo.ComSensorName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxLight4DALIName", Info.Odm.OdmInfo.ECxLight4DALIName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxLight4DName", Info.Odm.OdmInfo.ECxLight4DName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxLight4Name", Info.Odm.OdmInfo.ECxLight4Name)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxBlind4LVName", Info.Odm.OdmInfo.ECxBlind4LVName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxBlind4Name", Info.Odm.OdmInfo.ECxBlind4Name)
            ' Model name keys for the same five families whose ModelType keys were registered
            ' above.
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ComSensorModelName", Info.Odm.OdmInfo.ComSensorModelName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("MultiSensorModelName", Info.Odm.OdmInfo.MultiSensorModelName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECxLightBlindModelName", Info.Odm.OdmInfo.ECxLightBlindModelName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("ECSmartComfortModelName", Info.Odm.OdmInfo.ECSmartComfortModelName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("IRRemoteModelName", Info.Odm.OdmInfo.IRRemoteModelName)


            ' Information used for ECx Gateways
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("RJ9GatewayModelType", Info.Odm.OdmInfo.RJ9GatewayModelType)
            ' The gateway registers all three kinds of key at once: model type, model name and
            ' device name.
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("RJ9GatewayModelName", Info.Odm.OdmInfo.RJ9GatewayModelName)
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.RegisterVariable("RJ9GatewayName", Info.Odm.OdmInfo.RJ9GatewayName)


            ' Reset a list of supported requirements
            Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform.ResetRequirements()
            ' ResetRequirements runs first, so the list reflects only the current branding value.
            ' Splitting on comma, space or semicolon with empty entries removed turns "Foo,
            ' Bar;baz" into three requirements, and an empty value leaves the list empty after the
            ' reset.
            Dim requirements As String() = Info.Odm.OdmInfo.SupportedRequirements.Split(New String() {",", " ", ";"}, StringSplitOptions.RemoveEmptyEntries)
            For Each requirement In requirements
                ' Each requirement is lowercased with the current culture before it is added, so
                ' "Foo" and "FOO" in the setting both arrive as "foo".
                Braretix.Gpl.Model.Platforms.ShortStack.ShortStackPlatform.AddRequirement(requirement.ToLower())
            Next

        End Sub

        ''' <summary>
        ''' Method allowing specializing the localtion where the DeviceTemplates are stored.
        ''' </summary>
        ''' <returns></returns>
        Protected Overrides Function GetXmlDeviceTemplatesFolders() As System.Collections.Generic.List(Of String)
            ' The list holds one folder: Templates\Lon under Application.StartupPath, the
            ' directory of the executable that started the process. For example, C:\App gives
            ' C:\App\Templates\Lon; it does not depend on the LonWorks path used for DRF folders.
            Return New System.Collections.Generic.List(Of String) From
            {
                System.IO.Path.Combine(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Templates"), "Lon")
            }
        End Function


        ''' <summary>
        ''' Call when the plugin stops.  Should be overridden to stop plugin specific processing.
        ''' </summary>
        Protected Overrides Sub OnStoppingPlugin()
            ' Releases the underlying DRF manager resources.
            Braretix.Network.Data.Lon.Drf.DrfManager.Dispose()
        End Sub

        ''' <summary>
        ''' Allow selecting a single device
        ''' </summary>
        ''' <returns></returns>
        Public Function SelectDevice(application As GplApplication) As IDevice Implements ISelectDeviceProvider.SelectDevice
            ' Manage Select Device Here
            Dim dlg = New SelectDeviceMultiple
            ' The application argument must not be Nothing: it is handed to the dialog and then
            ' dereferenced for its DevicePlatform, which would throw NullReferenceException.
            dlg.Application = application
            ' With multiple selection off, SelectedDevice holds at most one device, matching the
            ' single IDevice this method returns.
            dlg.AllowMultipleSelection = False
            If application.DevicePlatform IsNot Nothing Then
                ' Preselects the device the application is already bound to; with no platform,
                ' SelectedDevice keeps the dialog's own default.
                dlg.SelectedDevice = application.DevicePlatform.Device
            End If
            ' ShowDialog is modal and returns only after the user closes the dialog.
            dlg.ShowDialog()
            ' The dialog is disposed before its results are read, so the DialogResult and
            ' SelectedDevice checks below rely on those properties staying readable after
            ' disposal.
            dlg.Dispose()

            ' Only an OK result returns a device; Cancel or closing the window falls through to
            ' Nothing.
            If dlg.DialogResult = DialogResult.OK Then
                ' DoEvents processes pending window messages, such as repaints of the area the
                ' closed dialog covered, before the selection is handed back to the caller.
                System.Windows.Forms.Application.DoEvents()
                Return dlg.SelectedDevice
            End If

            ' Nothing means no device was chosen, so callers must check for it before using the
            ' result.
            Return Nothing

        End Function

    End Class


End Namespace
