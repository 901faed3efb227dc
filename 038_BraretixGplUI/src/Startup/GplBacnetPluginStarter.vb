' Configures the BACnet side of the plugin from OdmInfo values. The constructor calls
' SetOdmInformation, which registers OdmInfo name and model type strings as template variables
' under literal keys, then sets the supported model types and rebuilds the platform's requirement
' list. GetModelRegistrationList builds two registration records from the same OdmInfo vendor and
' product values and the entry assembly's path. SelectDevice shows a modal single-selection dialog
' limited to matching devices and returns the confirmed device or Nothing. All of this
' configuration is written to shared members of BacnetDeviceTemplateManager and BacnetPlatform,
' not to fields of the starter.
Imports Braretix.Network.Data
Imports Braretix.Plugin

Namespace Startup
    ''' <summary>
    ''' Adds two things to the inherited BACnet starter: an override for model registrations and a
    ''' device picker for callers that hold an ISelectDeviceProvider. The class declares no fields
    ''' of its own, so every instance writes the same shared registrations.
    ''' </summary>
    Public Class GplBacnetPluginStarter
        Inherits BacnetPluginStarter
        Implements ISelectDeviceProvider

        ''' <summary>
        ''' Template variables, model types and requirements are registered as soon as the starter
        ''' is built.
        ''' </summary>
        Public Sub New()
            ' Sub New has no explicit MyBase.New call, so the parameterless base constructor runs
            ' before this line. The shared registration therefore happens only after base
            ' construction has finished.
            SetOdmInformation()
        End Sub

        ''' <summary>
        ''' Returns two registrations that share vendor id, vendor name, product name and executable
        ''' path and differ only in ModelTypeOrName.
        ''' </summary>
        Protected Overrides Function GetModelRegistrationList() As List(Of BacnetModelRegistrationInfo)
            ' A new list is built on every call, so a caller that changes the returned list does
            ' not affect later calls.
            Dim ResultList As New List(Of BacnetModelRegistrationInfo)
            ' Points both registrations at the running executable; GetEntryAssembly is Nothing
            ' when the process was not started from a managed executable.
            Dim entrypointFileName As String = Reflection.Assembly.GetEntryAssembly.Location

            Dim Info As New BacnetModelRegistrationInfo()

            With Info
                ' CInt throws if BacnetVendorId cannot be converted to an Integer or lies outside
                ' its range.
                .VendorId = CInt(Gpl.Info.Odm.OdmInfo.BacnetVendorId)
                ' VendorId, VendorName and ApplicationName are read from OdmInfo on each call, so
                ' both records carry the values current at that moment.
                .VendorName = Gpl.Info.Odm.OdmInfo.CompanyName
                ' The model type string is the only field that tells the two records apart. It is
                ' a fixed literal, unlike the other fields, which come from OdmInfo or the entry
                ' assembly.
                .ModelTypeOrName = "Mt1..............."
                .ApplicationName = Gpl.Info.Odm.OdmInfo.ProductName
                ' Both records use the same path, captured once before the With blocks.
                .ExecutablePath = entrypointFileName
            End With

            ' Added first, so this record sits at index 0 of the returned list.
            ResultList.Add(Info)

            ' Info is bound to a new object before the second With block, so that block fills its
            ' own record instead of changing the one already added.
            Info = New BacnetModelRegistrationInfo()

            With Info
                .VendorId = CInt(Gpl.Info.Odm.OdmInfo.BacnetVendorId)
                .VendorName = Gpl.Info.Odm.OdmInfo.CompanyName
                ' This second literal must differ from the first; if it matched, the two records
                ' would be equal in every field.
                .ModelTypeOrName = "Mt4..............."
                .ApplicationName = Gpl.Info.Odm.OdmInfo.ProductName
                .ExecutablePath = entrypointFileName
            End With

            ' Added second, so this record sits at index 1.
            ResultList.Add(Info)

            ' The returned list holds exactly two entries. If GetEntryAssembly or CInt throws, the
            ' call ends before anything is returned.
            Return ResultList
        End Function

        ''' <summary>
        ''' Shows a modal picker and returns the single device the user confirmed. The application
        ''' argument is dereferenced for DevicePlatform, so it must not be Nothing.
        ''' </summary>
        Public Function SelectDevice(application As GplApplication) As Braretix.Network.Data.IDevice Implements ISelectDeviceProvider.SelectDevice
            Dim resultDevice As IDevice = Nothing
            ' The selector type supports multiple selection, and the next lines switch it to
            ' single selection.
            Dim OneDeviceSelector As New Utils.SelectDeviceMultiple

            OneDeviceSelector.Application = application
            ' With multiple selection off, SelectedDevice holds at most one device, which matches
            ' the single IDevice this method returns.
            OneDeviceSelector.AllowMultipleSelection = False
            ' Unlike the REST starter, only devices matching IsBcpDevice = True are offered.
            OneDeviceSelector.DeviceQuery = "IsBcpDevice = True"

            ' The current platform device, if any, is preselected; the result is Nothing unless
            ' the dialog returned OK.
            If application.DevicePlatform IsNot Nothing Then
                ' If DevicePlatform exists but its Device is Nothing, the dialog opens with no
                ' preselection.
                OneDeviceSelector.SelectedDevice = application.DevicePlatform.Device
            End If

            ' ShowDialog blocks until the user closes the dialog, and that close sets
            ' DialogResult.
            OneDeviceSelector.ShowDialog()
            OneDeviceSelector.Dispose()

            ' Lets pending window messages run before returning to the caller.
            System.Windows.Forms.Application.DoEvents()

            ' Cancel, or closing the window with its close box, gives a result other than OK and
            ' leads to the Else branch.
            If OneDeviceSelector.DialogResult = DialogResult.OK Then
                resultDevice = OneDeviceSelector.SelectedDevice
            Else
                resultDevice = Nothing
            End If

            ' Callers must check for Nothing, which means no confirmed choice.
            Return resultDevice

        End Function

        ''' <summary>
        ''' Shared so the REST starter can call it without a BACnet starter instance. Both starters
        ''' call it from their constructors, so it can run more than once per process.
        ''' </summary>
        Public Shared Sub SetOdmInformation()
            ' Each key is a string literal, so renaming an OdmInfo member leaves its key
            ' unchanged; the values are read from OdmInfo at call time.
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb103Name", Gpl.Info.Odm.OdmInfo.Ecb103Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb203Name", Gpl.Info.Odm.OdmInfo.Ecb203Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb300BaacName", Gpl.Info.Odm.OdmInfo.Ecb300BaacName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb400BaacName", Gpl.Info.Odm.OdmInfo.Ecb400BaacName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb400BascName", Gpl.Info.Odm.OdmInfo.Ecb400BascName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb403BaacName", Gpl.Info.Odm.OdmInfo.Ecb403BaacName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb403BascName", Gpl.Info.Odm.OdmInfo.Ecb403BascName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb600BaacName", Gpl.Info.Odm.OdmInfo.Ecb600BaacName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecb600BascName", Gpl.Info.Odm.OdmInfo.Ecb600BascName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbPtu107Name", Gpl.Info.Odm.OdmInfo.EcbPtu107Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbPtu207Name", Gpl.Info.Odm.OdmInfo.EcbPtu207Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbPtu208Name", Gpl.Info.Odm.OdmInfo.EcbPtu208Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbPtu307Name", Gpl.Info.Odm.OdmInfo.EcbPtu307Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbPtu308Name", Gpl.Info.Odm.OdmInfo.EcbPtu308Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbVavnName", Gpl.Info.Odm.OdmInfo.EcbVavnName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbVavName", Gpl.Info.Odm.OdmInfo.EcbVavName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbVavsOName", Gpl.Info.Odm.OdmInfo.EcbVavsOName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbVavsName", Gpl.Info.Odm.OdmInfo.EcbVavsName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbVavSv2Name", Gpl.Info.Odm.OdmInfo.EcbVavSv2Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("EcbVvtsName", Gpl.Info.Odm.OdmInfo.EcbVvtsName)
            ' The Ecx controller names come after the Ecb ones. Every key registered before the
            ' ModelType group ends in Name.
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecx400Name", Gpl.Info.Odm.OdmInfo.Ecx400Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecx410Name", Gpl.Info.Odm.OdmInfo.Ecx410Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("Ecx420Name", Gpl.Info.Odm.OdmInfo.Ecx420Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ComSensorName", Gpl.Info.Odm.OdmInfo.ComSensorName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("MultiSensorMLName", Gpl.Info.Odm.OdmInfo.MultiSensorMLName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("MultiSensorMLTName", Gpl.Info.Odm.OdmInfo.MultiSensorMLTName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("MultiSensorMName", Gpl.Info.Odm.OdmInfo.MultiSensorMName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("SmartButtonName", Gpl.Info.Odm.OdmInfo.SmartButtonName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxLight4Name", Gpl.Info.Odm.OdmInfo.ECxLight4Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxLight4DName", Gpl.Info.Odm.OdmInfo.ECxLight4DName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxBlind4Name", Gpl.Info.Odm.OdmInfo.ECxBlind4Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxBlind4LVName", Gpl.Info.Odm.OdmInfo.ECxBlind4LVName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxDuo2D2Name", Gpl.Info.Odm.OdmInfo.ECxDuo2D2Name)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxx50Name", Gpl.Info.Odm.OdmInfo.ECxx50Name)
            ' Keys ending in ModelType start here, for the ComSensor, MultiSensor, ECxLightBlind
            ' and ECSmartComfort families.
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ComSensorModelType", Gpl.Info.Odm.OdmInfo.ComSensorModelType)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("MultiSensorModelType", Gpl.Info.Odm.OdmInfo.MultiSensorModelType)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxLightBlindModelType", Gpl.Info.Odm.OdmInfo.ECxLightBlindModelType)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortModelType", Gpl.Info.Odm.OdmInfo.ECSmartComfortModelType)
            ' ECSmartComfort gets one name key per variant suffix, registered beside its model
            ' type and model name keys.
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSOName", Gpl.Info.Odm.OdmInfo.ECSmartComfortTSOName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortSName", Gpl.Info.Odm.OdmInfo.ECSmartComfortSName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSName", Gpl.Info.Odm.OdmInfo.ECSmartComfortTSName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSFName", Gpl.Info.Odm.OdmInfo.ECSmartComfortTSFName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSOFName", Gpl.Info.Odm.OdmInfo.ECSmartComfortTSOFName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartFullName", Gpl.Info.Odm.OdmInfo.ECSmartFullName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTCHName", Gpl.Info.Odm.OdmInfo.ECSmartAirTCHName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTCName", Gpl.Info.Odm.OdmInfo.ECSmartAirTCName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTHName", Gpl.Info.Odm.OdmInfo.ECSmartAirTHName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTName", Gpl.Info.Odm.OdmInfo.ECSmartAirTName)
            ' ModelName keys for the same four families whose ModelType keys were registered
            ' above, in the same order.
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ComSensorModelName", Gpl.Info.Odm.OdmInfo.ComSensorModelName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("MultiSensorModelName", Gpl.Info.Odm.OdmInfo.MultiSensorModelName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECxLightBlindModelName", Gpl.Info.Odm.OdmInfo.ECxLightBlindModelName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortModelName", Gpl.Info.Odm.OdmInfo.ECSmartComfortModelName)
            ' IRRemote and RJ9Gateway each register a model name, a model type and a device name
            ' as a group of three, though the two groups list them in different orders.
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("IRRemoteModelName", Gpl.Info.Odm.OdmInfo.IRRemoteModelName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("IRRemoteModelType", Gpl.Info.Odm.OdmInfo.IRRemoteModelType)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("IRRemoteName", Gpl.Info.Odm.OdmInfo.IRRemoteName)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("RJ9GatewayModelType", Gpl.Info.Odm.OdmInfo.RJ9GatewayModelType)
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("RJ9GatewayModelName", Gpl.Info.Odm.OdmInfo.RJ9GatewayModelName)
            ' This is the last template variable. After it, the supported model types are set, and
            ' the platform requirements are reset before the loop adds them, so each run of this
            ' method starts the requirements from a reset state.
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.RegisterVariable("RJ9GatewayName", Gpl.Info.Odm.OdmInfo.RJ9GatewayName)

            ' Set the list of supported model types
            Braretix.Gpl.Model.Platforms.Bacnet.BacnetDeviceTemplateManager.SetListOfSupportedModelTypes(New List(Of String)(Gpl.Info.Odm.OdmInfo.BacnetModelTypes.Split({",", " ", ";"}, StringSplitOptions.RemoveEmptyEntries)))

            ' Set the requirements of the platform.
            Model.Platforms.Bacnet.BacnetPlatform.ResetRequirements()
            ' Entries are split on comma, space or semicolon with empty pieces dropped, so "A,
            ' b;;C" gives three items and an empty string gives none. The model type list above is
            ' split the same way.
            For Each Requirement In Gpl.Info.Odm.OdmInfo.SupportedRequirements.Split({",", " ", ";"}, StringSplitOptions.RemoveEmptyEntries)
                ' Requirements are lowercased, so "A" is added as "a"; the model type list keeps
                ' its original case.
                Model.Platforms.Bacnet.BacnetPlatform.AddRequirement(Requirement.ToLower())
            Next
        End Sub

    End Class
End Namespace
