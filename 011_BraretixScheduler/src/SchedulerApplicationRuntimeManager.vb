Imports System.IO
Imports System.Text

Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data.Scheduler
Imports Braretix.Plugin
Imports Braretix.Shared.Runtime

''' <summary>
''' The SchedulerApplicationRuntimeManager is used to initialize some settings for the Scheduler (Theming,...) and start the application
''' </summary>
Public Class SchedulerApplicationRuntimeManager
	Inherits Braretix.Plugin.ApplicationRuntimeManager

	''' <summary>
	''' Stays Nothing until InitializeDll has run.
	''' </summary>
	Private Shared m_Instance As SchedulerApplicationRuntimeManager

	''' <summary>
	''' This property returns itself and should only be use in case someone needs to access the instance directly from the outside.
	''' </summary>
	Public Shared ReadOnly Property Instance() As SchedulerApplicationRuntimeManager
		Get
			Return m_Instance
		End Get
	End Property

	Private Shared m_IsPlugin As Boolean

	Protected Overrides ReadOnly Property DisplayMessageDuringStartup As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsDirectConnection As Boolean
		Get
			Try
				' Boolean.Parse accepts only "True" or "False" (any case, surrounding spaces
				' allowed), so null, empty or any other text throws and direct connection
				' stays off.
				Return Boolean.Parse(OdmInfo.SupportsDirectConnection)
			Catch ex As Exception
				Return False
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property ReleaseMode As Braretix.Plugin.ReleaseMode
		Get
			Return Braretix.Plugin.ReleaseMode.Release
		End Get
	End Property

	Public Overrides ReadOnly Property ExternalParametersFileName As String
		Get
			Return "GfxStartupInfo.txt"
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsNetworkBrowsing As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides ReadOnly Property ServerConnectionHelpFilePath As String
		Get
			' A null or empty name gives Nothing instead of a path to the startup folder
			' itself.
			If (String.IsNullOrEmpty(OdmInfo.ConnectToServerHelpFileName)) Then
				Return Nothing
			Else
				Return Path.Combine(Application.StartupPath, OdmInfo.ConnectToServerHelpFileName)
			End If
		End Get
	End Property

	Public Overrides ReadOnly Property ServerConnectionHelpFileTopicId As Integer
		Get
			Return 16
		End Get
	End Property

	''' <summary>
	''' Initialize some settings and start the Scheduler application
	''' </summary>
	''' <param name="args">The arguments</param>
	<STAThread>
	Public Shared Sub Main(args As String())
		InitializeDll(args, True)
		' InitializeDll must run first, because it is what sets m_Instance; without it this
		' line fails on Nothing.
		m_Instance.StartApplication()
	End Sub

	''' <summary>
	''' Initialize some settings and assign the m_IsPlugin value
	''' </summary>
	''' <param name="args">The arguments</param>
	''' <param name="isPlugin">The variable isPlugin</param>
	Public Shared Sub InitializeDll(dllPath As String)
		InitializeDll(Nothing, False)
	End Sub

	Public Shared Sub InitializeDll(args As String(), isPlugin As Boolean)

		' Set before the instance is created, because SetOdmInformation reads this shared
		' flag.
		m_IsPlugin = isPlugin

		'When running in plugin mode, the log messages are sent to the NLog subsystem.
		'This shows up in the batch processor interface
		ErrorManager.UseNLog = True

		' The instance exists before the checks below because IsServerSupported is an instance
		' method.
		m_Instance = New SchedulerApplicationRuntimeManager()

		'If we are directly connected, we must ensure that the right "server" communication channel is created 
		If (m_Instance.SupportsDirectConnection) Then
			' Each server type is checked on its own, so zero, one or several handlers may be
			' registered.
			If (m_Instance.IsServerSupported("bacnet")) Then
				DirectConnectionManager.RegisterConnectionHandlerType(GetType(BacnetAXConnectionHandler))
			End If
			If (m_Instance.IsServerSupported("lonax")) Then
				DirectConnectionManager.RegisterConnectionHandlerType(GetType(LonAXConnectionHandler))
			End If
			If (m_Instance.IsServerSupported("lns")) Then
				DirectConnectionManager.RegisterConnectionHandlerType(GetType(LnsConnectionHandler)) ' Ln Connection in direct connection is based on LnsConnectionHandler naming
			End If
		End If


	End Sub

	''' <summary>
	''' Constructor that configure the settings of the SchedulerApplicationRuntimeManager
	''' </summary>
	Public Sub New()
		ConfigureSettings()
	End Sub

	'Configure the UnitsFile's source and path
	Private Sub ConfigureSettings()
		UnitsManager.UnitsSource = UnitsFileSource.CustomPath
		' For example, this gives StartupPath\Config\EngineeringUnits.xml.
		UnitsManager.UnitsFileCustomPath = Path.Combine(Path.Combine(Application.StartupPath, "Config"), "EngineeringUnits.xml")
	End Sub

	Private Sub InitializeDrfCatalogs()
		'When stand-alone, the DRF catalogs are used to populate controllers with iAPPs and nciIn values
		'Force folder as a source for now
		DrfManager.XmlDrfDirectory = Path.Combine(Path.Combine(Application.StartupPath, "Config"), "Catalog")
		DrfManager.CatalogSource = Braretix.Network.Data.Lon.Drf.DrfCatalogSourceType.XmlFolders

		'Add the runtime directory that contains the catalog compiled from the installed AX library
		If (Not Directory.Exists(SandboxRuntimeXmlCatalogDirectory)) Then
			' Created up front so the builder has a destination and the folder added to the
			' catalog exists.
			Directory.CreateDirectory(SandboxRuntimeXmlCatalogDirectory)
		End If

		' The refresh runs before the folder is added so that the catalog reads the
		' regenerated files. A failed refresh is only logged, so the folder is still added
		' with whatever it already held, which may be nothing.
		RefreshSandboxRuntimeXmlCatalog()
		DrfManager.AddFoldersToCatalog(DrfCatalogSourceType.XmlFolders, New String() {SandboxRuntimeXmlCatalogDirectory})
	End Sub

	Public ReadOnly Property SandboxRuntimeXmlCatalogDirectory As String
		Get
			'Warning: directory name is used for external reference by the Braretix.Gpl.XmlDrfBuilder.exe utility. Do not change the directory name!
			Return Path.Combine(
				Path.Combine(Path.Combine(
				Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ApplicationInformation.CompanyName), ApplicationInformation.ApplicationName), "Catalog"
			)
		End Get
	End Property

	Private Sub RefreshSandboxRuntimeXmlCatalog()
		Try
			Using builderProcess As New Process()
				builderProcess.StartInfo = New ProcessStartInfo()
				builderProcess.StartInfo.FileName = Path.Combine(Application.StartupPath, "Braretix.Gpl.XmlDrfBuilder.exe")
				builderProcess.StartInfo.Arguments = BuildXmlDrfBuilderArguments()
				builderProcess.StartInfo.RedirectStandardOutput = False
				builderProcess.StartInfo.UseShellExecute = False
				builderProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
				builderProcess.StartInfo.CreateNoWindow = True
				builderProcess.Start()
				' Startup blocks here until the builder exits, with no timeout.
				builderProcess.WaitForExit()
				' A non-zero exit is turned into an exception so it goes through the same logging
				' as a failed start. Startup continues either way.
				If (builderProcess.ExitCode <> 0) Then
					Throw New Exception("Execution of Braretix.Gpl.XmlDrfBuilder.exe failed!")
				End If
			End Using

		Catch ex As Exception
			' Errors, including a missing builder executable, are logged and not rethrown, so
			' startup goes on with the existing catalog.
			ErrorManager.LogError(ex, "The runtime XmlDrf catalog could not be refreshed!")
		End Try
	End Sub

	Private Function BuildXmlDrfBuilderArguments() As String
		Dim args As New StringBuilder

		args.Append("generate ")
		args.Append("-CA ")
		args.Append("-FA ")
		' The whole switch is quoted so a destination with spaces stays one argument, e.g.
		' "-dest:C:\Program Data\Catalog". Each switch ends in a space so the next one can be
		' appended directly.
		args.AppendFormat("""-dest:{0}"" ", SandboxRuntimeXmlCatalogDirectory)

		'Add the DRF catalog directories
		If (Not String.IsNullOrEmpty(DrfManager.LdrfCatalogFilePath)) Then
			For Each drfFolder In LonWorksUtils.GetDrfFolders(DrfManager.LdrfCatalogFilePath)
				args.AppendFormat("""-src:{0}"" ", drfFolder)
			Next
		End If

		'Add all iApp and nci definitions to be included
		For Each drfFile As Braretix.Network.Data.Lon.Drf.TypeFile In DrfManager.GetAllFiles(Of Braretix.Network.Data.Lon.Drf.TypeFile)(True)
			' "D" gives the plain decimal of the scope, so a scope of 2 and a ProgramId of ABC
			' produce "-xset:2_ABC". This switch is not quoted, so a space in ProgramId would
			' split it into two arguments.
			args.AppendFormat("-xset:{0}_{1} ", CInt(drfFile.Scope).ToString("D"), drfFile.ProgramId)
		Next

		Return args.ToString
	End Function

	''' <summary>
	''' Set the application and company name if m_IsPlugin is true
	''' </summary>
	Protected Overrides Sub SetOdmInformation()
		If (m_IsPlugin) Then
			ApplicationInformation.ApplicationName = Scheduler.Info.Odm.OdmInfo.ProductName
			ApplicationInformation.CompanyName = OdmInfo.CompanyName
			ApplicationInformation.ShortCompanyName = OdmInfo.ShortCompanyName
		End If
	End Sub

	''' <summary>
	''' Checks that the specified serverName is in the list of SupportedServerTypes (for this scheduler)
	''' </summary>
	''' <param name="serverName">The name of the server to verify </param>
	''' <returns>true if the specified serverName is in the list of SupportedServerTypes (for this scheduler), otherwise returns false</returns>
	Protected Function IsServerSupported(serverName As String) As Boolean
		' Entries may be separated by commas, spaces or semicolons, and empty entries are
		' dropped, so "bacnet; lonax" yields two names. Matching ignores case.
		For Each server As String In OdmInfo.SupportedServerTypes.Split(New String() {",", " ", ";"}, StringSplitOptions.RemoveEmptyEntries)
			If (String.Equals(server, serverName, StringComparison.InvariantCultureIgnoreCase)) Then
				Return True
			End If
		Next
		Return False
	End Function

	Protected Overrides Function CreateDisclaimerForm() As System.Windows.Forms.Form
		' The base form must be a DisclaimerWindow; anything else makes CType throw.
		Dim form As DisclaimerWindow = CType(MyBase.CreateDisclaimerForm(), DisclaimerWindow)
		form.ApplicationName = Scheduler.Info.Odm.OdmInfo.ProductName
		form.CompanyLogo = OdmInfo.CompanyLogo
		Return form
	End Function

	''' <summary>
	''' Create the Main window of the Scheduler application
	''' </summary>
	''' <returns>Return the main window</returns>
	Protected Overrides Function CreateMainForm() As System.Windows.Forms.Form
		Return New Main()
	End Function

	Protected Overrides Sub OnStartingApplication()

		'Initialize the DRF catalogs. This should be done before the main window is shown so that 
		'view taking longer than a sec to initialize aren't annoying.
		InitializeDrfCatalogs()

		' Both starters are registered after the catalogs are initialized.
		PluginStartupManager.RegisterStarterType(GetType(SchedulerLonPluginStarter))
		PluginStartupManager.RegisterStarterType(GetType(SchedulerBacnetPluginStarter))
	End Sub

	Protected Overrides Sub OnStoppingApplication()
		' User settings are saved only when the application stops normally through this
		' override.
		My.Settings.Save()
		' The server is closed with no window left to pass its events to: left open, its reader
		' would report a lost connection to the closed window as the process ends.
		Dim server As IObjectServer = PluginStarter?.ConnectionContext?.Server
		If TypeOf server Is IEventSynchronizable Then CType(server, IEventSynchronizable).Synchronizer = Nothing
		If server IsNot Nothing Then server.CloseConnection()
	End Sub

End Class


''' <summary>
''' The Platform Starter that create the SchedulerBacnetPlatform
''' </summary>
Public Class SchedulerBacnetPluginStarter
	Inherits BacnetPluginStarter
	Implements ISelectDeviceProvider

	''' <summary>
	''' Constructor that set the odm information
	''' </summary>
	Public Sub New()
		' Runs in the constructor, so the template variables and requirements are set whenever
		' a starter is created.
		SetOdmInformation()
	End Sub

	Protected Overrides Function GetModelRegistrationList() As List(Of BacnetModelRegistrationInfo)

		' The Scheduler requires a valid BACnet stack when going live to assign dynamic device instance
		' When adding a device in a controller, it must also register to the stack and return a device instance
		Dim registrationInfo As New BacnetModelRegistrationInfo

		' CInt on a string throws if the text is not numeric and rounds a decimal to the
		' nearest even integer, e.g. "2.5" becomes 2.
		registrationInfo.VendorId = CInt(OdmInfo.BacnetVendorId)
		registrationInfo.VendorName = OdmInfo.CompanyName

		registrationInfo.ApplicationName = Scheduler.Info.Odm.OdmInfo.ProductName
		registrationInfo.ExecutablePath = GetExecutablePath()

		Return New List(Of BacnetModelRegistrationInfo) From {registrationInfo}
	End Function

	Private Function GetExecutablePath() As String
		Dim executablePath As String = Reflection.Assembly.GetExecutingAssembly().Location
		' Keeps the assembly folder up to and including the last backslash, then appends the
		' executable name, e.g. "C:\App\Scheduler.dll" gives "C:\App\" & ExecutableName. With
		' no backslash, LastIndexOf returns -1, so only the name is returned.
		Return executablePath.Substring(0, executablePath.LastIndexOf("\") + 1) & Scheduler.Info.Odm.OdmInfo.ExecutableName
	End Function

	Public Function SelectDevice(ByVal application As SchedulerApplication) As Network.Data.IDevice Implements ISelectDeviceProvider.SelectDevice

		Using scanWindow As New Braretix.Scheduler.Utils.SelectDeviceMultiple

			scanWindow.SchApplication = application
			scanWindow.AllowMultipleSelection = False
			' Only BCP devices are offered, and only one can be picked.
			scanWindow.DeviceQuery = "IsBcpDevice = True"

			If (Not application.PlatForm Is Nothing) Then
				' Preselects the current device only when the application already has a
				' platform.
				scanWindow.SelectedDevice = application.PlatForm.Device
			End If

			Dim result As DialogResult = scanWindow.ShowDialog

			If (result = DialogResult.OK) Then
				' Pending window messages are processed before the caller continues with the
				' selected device.
				System.Windows.Forms.Application.DoEvents()
				Return scanWindow.SelectedDevice
			End If

		End Using
		' Cancel or any other non-OK result returns Nothing. The window is disposed by Using
		' in every case.
		Return Nothing

	End Function

	''' <summary>
	''' Set the odm information registered in BacnetDeviceTemplateManager and BacnetPlatform
	''' </summary>
	''' <remarks></remarks>
	Protected Sub SetOdmInformation()
		BacnetDeviceTemplateManager.RegisterVariable("Ecb103Name", OdmInfo.Ecb103Name)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb203Name", OdmInfo.Ecb203Name)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb300BaacName", OdmInfo.Ecb300BaacName)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb400BaacName", OdmInfo.Ecb400BaacName)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb400BascName", OdmInfo.Ecb400BascName)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb403BaacName", OdmInfo.Ecb403BaacName)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb403BascName", OdmInfo.Ecb403BascName)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb600BaacName", OdmInfo.Ecb600BaacName)
		BacnetDeviceTemplateManager.RegisterVariable("Ecb600BascName", OdmInfo.Ecb600BascName)
		BacnetDeviceTemplateManager.RegisterVariable("EcbPtu107Name", OdmInfo.EcbPtu107Name)
		BacnetDeviceTemplateManager.RegisterVariable("EcbPtu207Name", OdmInfo.EcbPtu207Name)
		BacnetDeviceTemplateManager.RegisterVariable("EcbPtu208Name", OdmInfo.EcbPtu208Name)
		BacnetDeviceTemplateManager.RegisterVariable("EcbPtu307Name", OdmInfo.EcbPtu307Name)
		BacnetDeviceTemplateManager.RegisterVariable("EcbPtu308Name", OdmInfo.EcbPtu308Name)
		BacnetDeviceTemplateManager.RegisterVariable("EcbVavnName", OdmInfo.EcbVavnName)
		BacnetDeviceTemplateManager.RegisterVariable("EcbVavName", OdmInfo.EcbVavName)
		BacnetDeviceTemplateManager.RegisterVariable("EcbVavsOName", OdmInfo.EcbVavsOName)
		BacnetDeviceTemplateManager.RegisterVariable("EcbVavsName", OdmInfo.EcbVavsName)
		BacnetDeviceTemplateManager.RegisterVariable("EcbVavSv2Name", OdmInfo.EcbVavSv2Name)
		BacnetDeviceTemplateManager.RegisterVariable("EcbVvtsName", OdmInfo.EcbVvtsName)

		BacnetDeviceTemplateManager.RegisterVariable("Ecx400Name", OdmInfo.Ecx400Name)
		BacnetDeviceTemplateManager.RegisterVariable("Ecx410Name", OdmInfo.Ecx410Name)
		BacnetDeviceTemplateManager.RegisterVariable("Ecx420Name", OdmInfo.Ecx420Name)
		BacnetDeviceTemplateManager.RegisterVariable("ComSensorName", OdmInfo.ComSensorName)
		BacnetDeviceTemplateManager.RegisterVariable("MultiSensorMLName", OdmInfo.MultiSensorMLName)
		BacnetDeviceTemplateManager.RegisterVariable("MultiSensorMLTName", OdmInfo.MultiSensorMLTName)
		BacnetDeviceTemplateManager.RegisterVariable("MultiSensorMName", OdmInfo.MultiSensorMName)
		BacnetDeviceTemplateManager.RegisterVariable("SmartButtonName", OdmInfo.SmartButtonName)
		BacnetDeviceTemplateManager.RegisterVariable("ECxLight4Name", OdmInfo.ECxLight4Name)
		BacnetDeviceTemplateManager.RegisterVariable("ECxLight4DName", OdmInfo.ECxLight4DName)
		BacnetDeviceTemplateManager.RegisterVariable("ECxBlind4Name", OdmInfo.ECxBlind4Name)
		BacnetDeviceTemplateManager.RegisterVariable("ECxBlind4LVName", OdmInfo.ECxBlind4LVName)
		BacnetDeviceTemplateManager.RegisterVariable("ECxDuo2D2Name", OdmInfo.ECxDuo2D2Name)
		BacnetDeviceTemplateManager.RegisterVariable("ECxx50Name", OdmInfo.ECxx50Name)

		BacnetDeviceTemplateManager.RegisterVariable("ComSensorModelType", OdmInfo.ComSensorModelType)
		BacnetDeviceTemplateManager.RegisterVariable("MultiSensorModelType", OdmInfo.MultiSensorModelType)
		BacnetDeviceTemplateManager.RegisterVariable("ECxLightBlindModelType", OdmInfo.ECxLightBlindModelType)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortModelType", OdmInfo.ECSmartComfortModelType)

		BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSOName", OdmInfo.ECSmartComfortTSOName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortSName", OdmInfo.ECSmartComfortSName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSName", OdmInfo.ECSmartComfortTSName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSFName", OdmInfo.ECSmartComfortTSFName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartComfortTSOFName", OdmInfo.ECSmartComfortTSOFName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartFullName", OdmInfo.ECSmartFullName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTCHName", OdmInfo.ECSmartAirTCHName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTCName", OdmInfo.ECSmartAirTCName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTHName", OdmInfo.ECSmartAirTHName)
		BacnetDeviceTemplateManager.RegisterVariable("ECSmartAirTName", OdmInfo.ECSmartAirTName)
		BacnetDeviceTemplateManager.RegisterVariable("IRRemoteModelType", OdmInfo.IRRemoteModelType)
		BacnetDeviceTemplateManager.RegisterVariable("IRRemoteName", OdmInfo.IRRemoteName)
		BacnetDeviceTemplateManager.RegisterVariable("RJ9GatewayModelType", OdmInfo.RJ9GatewayModelType)
		BacnetDeviceTemplateManager.RegisterVariable("RJ9GatewayModelName", OdmInfo.RJ9GatewayModelName)
		BacnetDeviceTemplateManager.RegisterVariable("RJ9GatewayName", OdmInfo.RJ9GatewayName)

		' Same splitting rules as IsServerSupported. Duplicate entries are kept.
		BacnetDeviceTemplateManager.SetListOfSupportedModelTypes(New List(Of String)(OdmInfo.BacnetModelTypes.Split(New String() {",", " ", ";"}, StringSplitOptions.RemoveEmptyEntries)))

		' Reset runs before the loop so the requirements reflect only the current
		' SupportedRequirements value.
		Braretix.Gpl.Model.Platforms.Bacnet.BacnetPlatform.ResetRequirements()
		For Each requirement As String In OdmInfo.SupportedRequirements.Split(New String() {",", " ", ";"}, StringSplitOptions.RemoveEmptyEntries)
			' Requirements are lower-cased with the current culture, e.g. "Live;Sim" adds
			' "live" and "sim".
			Braretix.Gpl.Model.Platforms.Bacnet.BacnetPlatform.AddRequirement(requirement.ToLower)
		Next

	End Sub
End Class
