' Adapts the generic platform model to LON devices driven through a ShortStack-style interface,
' picking a device template from the device's program ID and deriving resource limits, supported
' requirements and memory map entries from it. The constructor loads the template first, then
' hooks device state changes and reformats the constant network variables, both of which read the
' template. Device traffic goes through the LON service: private transfer messages carry firmware,
' model, hardware and memory reads, FTP file reads and writes carry the project backup, and
' network variables carry program state changes. Shared requirement lists and shared platform
' information are common to every instance.
Imports System.IO
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Circuits.Common
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.ShortStack
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Compilation.Tasks
Imports Braretix.Gpl.Model.Debug.ShortStack
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Bacnet.Value
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Common
Imports NLog

Namespace Platforms.ShortStack
	<SupportsDevice("IsDeviceSupported")>
	Public Class ShortStackPlatform
		Inherits CommonPlatform
		Implements ISupportsDeviceTemplate
		Implements IInternalVariablesHolder

		''' <summary>
		''' Byte offset inside the CodeBackup file where project data begins; writing, reading and
		''' the maximum backup size all use it, so changing it moves all three together.
		''' </summary>
		Private Const CodeBackupStartPosition As Integer = &H400
		Public Const DeviceResetPassword As String = "1234"
		''' <summary>
		''' Lower-cased requirement names rebuilt by LoadDeviceTemplate, including one "template:"
		''' entry per template component.
		''' </summary>
		Private m_StaticSupportedRequirements As New List(Of String)
		''' <summary>
		''' Starts at DateTime.MinValue, so the first DeviceIsOnline read always triggers a state
		''' refresh.
		''' </summary>
		Private m_DateOfLastStateRefresh As DateTime
		Private m_ProjectInformation As New ShortStackProjectInformation(Me)
		Private m_DeviceTemplate As DeviceTemplate
		Private m_ResourceTypes As New List(Of Type)
		Private m_ModelTypeVerified As Boolean
		Private m_Logger As Logger = LogManager.GetLogger(Logging.LoggerNameProvider.Platform & ".ShortStack")
		''' <summary>
		''' The single background refresh in flight, if any; a new one is started only after this
		''' one has completed.
		''' </summary>
		Private m_CurrentRefreshStateTask As Threading.Tasks.Task

		Private Shared _PlatformInformation As New ShortStackPlatformInformation
		''' <summary>
		''' Shared across all instances and filled by AddRequirement; an entry here makes
		''' SupportsRequirement return True unless the same name is also an anti-requirement.
		''' </summary>
		Private Shared _AdditionnalRequirements As New List(Of String)
		''' <summary>
		''' Shared anti-requirements; SupportsRequirement checks these first, so they override
		''' static, added and template requirements.
		''' </summary>
		Private Shared _AntiRequirements As New List(Of String)

		Public Shared ReadOnly Property PlatformInformation As ShortStackPlatformInformation
			Get
				Return _PlatformInformation
			End Get
		End Property

		Public ReadOnly Property ProjectInformation As ProjectInformation
			Get
				Return m_ProjectInformation
			End Get
		End Property

		''' <summary>
		''' True when the LON service raises device state change events; DeviceIsOnline then
		''' refreshes state on a background task instead of blocking the caller.
		''' </summary>
		Public Overrides ReadOnly Property SupportsBackgroundOperations As Boolean
			Get
				Return Device.GetService(Of ILonService)().IsFeatureSupported(ServerFeature.DeviceStateChangeEvent)
			End Get
		End Property

		''' <summary>
		''' Returns a possibly stale answer: a refresh runs at most once per
		''' DeviceStateRefreshThrottleInterval milliseconds, and in background mode the checks below
		''' read whatever state the previous refresh left.
		''' </summary>
		Public Overrides ReadOnly Property DeviceIsOnline As Boolean
			Get
				If WorkOffline Then
					Return False
				End If

				Dim connectionService As IConnectionService = Device.GetService(Of IConnectionService)()
				Dim deviceInformationService As IDatabaseDeviceInformationService = Device.GetService(Of IDatabaseDeviceInformationService)()
				Dim lonService As ILonService = Device.GetService(Of ILonService)()

				If DateTime.Now.Subtract(m_DateOfLastStateRefresh).TotalMilliseconds > DeviceStateRefreshThrottleInterval Then
					' Refreshes cached database information first and asks the LON service for
					' fresh state only when that information says the device is online or there is
					' no such service.
					Dim deviceStateRefreshAction As Action = Sub()
																 If deviceInformationService IsNot Nothing Then
																	 DirectCast(deviceInformationService, ISupportCaching).RefreshInformation()
																 End If
																 If deviceInformationService Is Nothing OrElse deviceInformationService.Online Then
																	 If lonService IsNot Nothing Then
																		 lonService.RefreshState()
																	 End If
																 End If
															 End Sub
					If SupportsBackgroundOperations Then
						' Starts a new task only when none is running, so calls arriving during a
						' slow refresh neither queue nor restart work; the timestamp is updated
						' only when a task actually starts.
						If m_CurrentRefreshStateTask Is Nothing OrElse m_CurrentRefreshStateTask.IsCompleted Then
							If m_CurrentRefreshStateTask IsNot Nothing Then m_CurrentRefreshStateTask.Dispose()
							m_CurrentRefreshStateTask = Threading.Tasks.Task.Run(deviceStateRefreshAction)
							m_DateOfLastStateRefresh = DateTime.Now
						End If
					Else
						' Refresh failures are swallowed here, and the timestamp is still updated,
						' so a failing device is retried only after the throttle interval elapses.
						Try
							deviceStateRefreshAction.Invoke()
						Catch ex As Exception
						End Try
						m_DateOfLastStateRefresh = DateTime.Now
					End If
				End If

				' An open connection and an online database entry are both needed; a missing
				' service skips its check, but a missing LON service always yields False.
				If connectionService IsNot Nothing AndAlso Not connectionService.IsOpen Then
					Return False
				End If
				If deviceInformationService IsNot Nothing AndAlso Not deviceInformationService.Online Then
					Return False
				End If
				If lonService IsNot Nothing Then Return lonService.State = DeviceState.DeviceConfigured

				Return False
			End Get
		End Property

		Public ReadOnly Property DeviceTemplate As DeviceTemplate Implements ISupportsDeviceTemplate.DeviceTemplate
			Get
				Return m_DeviceTemplate
			End Get
		End Property

		Public Overrides ReadOnly Property DefaultEndianness As Braretix.Shared.Tools.Endianness
			Get
				Return Braretix.Shared.Tools.Endianness.LittleEndian
			End Get
		End Property

		''' <summary>
		''' LoadDeviceTemplate must run first: FormatDeviceVariables calls
		''' GetMaximumNumberOfResource, which reads m_DeviceTemplate.
		''' </summary>
		Public Sub New(ByVal device As Braretix.Network.Data.IDevice, ByVal synchronizingObject As System.ComponentModel.ISynchronizeInvoke)
			MyBase.New(device, synchronizingObject)

			LoadDeviceTemplate()

			' This subscription is removed again in InternalDispose.
			AddHandler device.GetService(Of ILonService)().DeviceStateChanged,
				AddressOf OnDeviceStatusChanged
			VerifyModelType()

			'Determinate the name of the variables values.
			FormatDeviceVariables()
		End Sub

		''' <summary>
		''' An empty or null name counts as supported. Otherwise anti-requirements are checked
		''' first, then the static and added lists in lower case, then the template's
		''' RequirementsComponent case-insensitively; no match returns False.
		''' </summary>
		Public Overrides Function SupportsRequirement(ByVal requirementName As String) As Boolean
			If String.IsNullOrEmpty(requirementName) Then Return True

			If _AntiRequirements.Contains(requirementName.ToLower) Then
				Return False
			End If

			If m_StaticSupportedRequirements.Contains(requirementName.ToLower) OrElse
				_AdditionnalRequirements.Contains(requirementName.ToLower) Then
				Return True
			End If

			'Now check in the device template requirements:
			Dim reqComponent As RequirementsComponent = DirectCast(
				m_DeviceTemplate.GetComponent(GetType(RequirementsComponent)), RequirementsComponent)
			If reqComponent IsNot Nothing Then
				For Each requirement In reqComponent.Requirements
					If String.Equals(requirement, requirementName, StringComparison.InvariantCultureIgnoreCase) Then
						Return True
					End If
				Next
			End If

			'Otherwise not supported
			Return False
		End Function

		''' <summary>
		''' Check if the currently loaded device supports Extended IO.
		''' </summary>
		''' <returns>A boolean indicating whether extended IO is supported</returns>
		Public Function SupportsExtendedIO() As Boolean
			Return DeviceTemplate.IsComponentSupported(GetType(ExtendedIOComponent))
		End Function

		Public Shared Sub ResetRequirements()
			_AdditionnalRequirements.Clear()
			_AntiRequirements.Clear()
		End Sub

		''' <summary>
		''' A leading "-" marks an anti-requirement; Trim removes dashes at both ends and
		''' lowercases, so "-Wireless-" adds "wireless" to the anti list. A value that trims to
		''' empty, such as "-", and any duplicate are ignored. The lists are shared by all
		''' instances.
		''' </summary>
		Public Shared Sub AddRequirement(ByVal value As String)
			'Determines whether it is a regular or an anti requirement.
			Dim requirements As List(Of String) = If(value.StartsWith("-"), _AntiRequirements, _AdditionnalRequirements)
			Dim cleanedValue As String = value.Trim("-"c).ToLower
			If Not String.IsNullOrEmpty(cleanedValue) AndAlso
				 Not requirements.Contains(cleanedValue) Then
				requirements.Add(cleanedValue)
			End If
		End Sub

		''' <summary>
		''' Looked up by name through the SupportsDevice attribute. Unlike LoadDeviceTemplate, which
		''' falls back to the "Default" template, this returns False when no template matches the
		''' program ID.
		''' </summary>
		Friend Shared Function IsDeviceSupported(ByVal device As IDevice) As Boolean
			Dim lonService As ILonService = If(device Is Nothing, Nothing, device.GetService(Of ILonService)())
			If lonService Is Nothing Then Return False

			If lonService.ProgramId Is Nothing Then Return False
			Return ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(lonService.ProgramId.ProgramId) IsNot Nothing
		End Function

		''' <summary>
		''' The four pre-build tasks are added in this order: shape requirements, persistence,
		''' SmartVue, then configuration validation.
		''' </summary>
		Public Overrides Function CreateCompiler() As IProjectCompiler
			Dim compiler As New ShortStackProjectCodeCompiler(Me)
			compiler.PreBuildTasks.Add(New ShapeRequirementsBuildTask(Me))
			compiler.PreBuildTasks.Add(New PersistenceCheckBuildTask(Me))
			compiler.PreBuildTasks.Add(New Compilation.ShortStack.Tasks.SmartVueBuildTask(Me))
			compiler.PreBuildTasks.Add(New ConfigurationValidationBuildTask(Me))
			Return compiler
		End Function

		Public Overrides Function CreateDebugger() As Debug.GplDebugger
			Return New ShortStackDebugger(Me, SynchronizingObject)
		End Function

		Public Overrides Function CreateOutputSender() As OutputSender
			Return New ShortStackOutputSender
		End Function

		Public Overrides Function GetDefaultToolbox() As Toolbox
			'Load toolbox from xml resource
			Using elementStream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(GetType(Project).Namespace & ".ShortStackDefaultToolbox.xml")
				Dim toolbox As New Toolbox(elementStream)
				'Merges the toolbox with loaded extensions
				MergeToolboxWithExtensions(toolbox)
				Return toolbox
			End Using
		End Function

		Protected Overrides Function GetPlatformSpecificBlockReplaceXml() As IO.Stream
			Return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream _
			   (GetType(Project).Namespace & ".ShortStackBlockReplace.xml")
		End Function

		''' <summary>
		''' Select Case True takes the first case that holds, so order matters: the three well-known
		''' types are mapped to template components before the subclass test, and a fixed quantity
		''' attribute wins over a configuration info attribute.
		''' </summary>
		Public Overrides Function GetMaximumNumberOfResource(resourceType As Type) As Integer
			If resourceType Is Nothing Then Return 0
			'this is the list of all WellKnownType resources

			Select Case True

				Case resourceType Is GetType(PersistentValueResource)
					Return m_DeviceTemplate.GetComponentMaximumQuantity("PersistentStorage")
				Case resourceType Is GetType(InternalTimerResource)
					Return m_DeviceTemplate.GetComponentMaximumQuantity("InternalTimer")
				Case resourceType Is GetType(InternalVariableResource)
					Return m_DeviceTemplate.GetComponentMaximumQuantity("InternalVariable")

				' Any type outside the ShortStack resource hierarchy reports 0.
				Case Not resourceType.IsSubclassOf(GetType(Configuration.ShortStack.ShortStackResource))
					'All other resources should not expose max count
					Return 0

				Case resourceType.IsDefined(GetType(FixedResourceQuantityAttribute), True)
					'If a fixed quantity attribute is set
					Return DirectCast(resourceType.GetCustomAttributes(GetType(FixedResourceQuantityAttribute), True)(0), FixedResourceQuantityAttribute).Quantity

				Case resourceType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True)
					'This header is configurable and explicitly defined in a specific conpoment
					Dim attribute As ResourceConfigurationInfoAttribute = DirectCast(resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
					Return m_DeviceTemplate.GetComponentMaximumQuantity(attribute.ComponentName)

				Case Else
					'All other ST resources, unsupported on this device
					Return 0
			End Select
		End Function

		''' <summary>
		''' Used by the backup size, write and read methods, so all three address the same file.
		''' </summary>
		Public Function GetCodeBackupMemoryMapEntry() As MemoryMapEntry
			Return DirectCast(m_DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("CodeBackup")
		End Function

		''' <summary>
		''' Space left after the reserved start offset; for example, an entry of 8192 bytes leaves
		''' 8192 - 1024 = 7168 bytes for project data.
		''' </summary>
		Protected Overrides Function GetDeviceBackupMaximumSize() As Integer
			Return GetCodeBackupMemoryMapEntry.TotalLength - CodeBackupStartPosition
		End Function

		''' <summary>
		''' Checks if the project data size allows to save the project inside the device
		''' </summary>
		Public Overrides Function CheckBackupSize() As Boolean
			' The size is recomputed before the check; a size of 0 or less also fails, so an empty
			' project is never written.
			ProjectInformation.UpdateProjectSize()
			Dim projectSize As Integer = ProjectInformation.ProjectSize
			Dim remainingSpace As Integer = GetDeviceBackupMaximumSize()
			If projectSize < 1 OrElse projectSize > remainingSpace Then
				Return False
			Else
				' Trace
				Dim myLogger = LogManager.GetLogger("PlatformTraceSource")
				myLogger.Info(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_ImportFromDevice_ReadingInfo, projectSize))

				Return True
			End If
		End Function

		''' <summary>
		''' The data goes to the backup file first; the backup information and size are then
		''' recorded and written to the device, and ReadProjectDataFromDeviceBackup later relies on
		''' that stored size.
		''' </summary>
		Protected Overrides Sub WriteProjectDataToDeviceBackup(ByVal project As Model.Project, ByVal data() As Byte)
			'Writes data to device
			Dim entry As MemoryMapEntry = GetCodeBackupMemoryMapEntry()
			Device.GetService(Of ILonService)().WriteFtpFile(entry.FileId, CodeBackupStartPosition, data)
			ProjectInformation.UpdateBackupInformation()
			ProjectInformation.ProjectSize = data.Length
			ProjectInformation.WriteToDevice(project)
		End Sub

		Protected Overrides Function ReadProjectDataFromDeviceBackup() As Byte()
			Dim entry As MemoryMapEntry = GetCodeBackupMemoryMapEntry()
			' Reads exactly ProjectSize bytes from the same offset the write used, so the result
			' is only as correct as the size last stored in ProjectInformation.
			Return Device.GetService(Of ILonService)().ReadFtpFile(entry.FileId, CodeBackupStartPosition, ProjectInformation.ProjectSize)
		End Function

		Protected Overrides Function GetLegacyProjectFilenames() As String()
			'XML file "Project.xml" was renamed to "GPLProject.xml" in version 3.20
			'To Be able to upgrade project version from version previous to 3.20 :
			'   => we check that file "Project" exists within Zip shortstack project
			Return New String() {"Project"}
		End Function

		''' <summary>
		''' The base hook gets the list without PID resources; only SaveExternalProjectFiles asks
		''' for the extended list.
		''' </summary>
		Protected Overrides Function CreateInternalPointsResourceWriter(ByVal project As Project) As ResourceWriter
			Return CreateInternalPointsResourceWriter(project, False)
		End Function

		''' <summary>
		''' Collects resource usage of each listed ShortStack type in this fixed order and hands the
		''' combined list to the ShortStack writer; PID resources are included only when
		''' writeExtendedResources is True.
		''' </summary>
		Private Overloads Function CreateInternalPointsResourceWriter(ByVal project As Project, ByVal writeExtendedResources As Boolean) As ResourceWriter
			Dim resources As New List(Of ResourceUsageInfo)
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackObjectValueResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackObjectConstantResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackSetpointConstantResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackHardwareInputResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackHardwareOutputResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackLightOutputResource), True))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackSunblindOutputResource), True))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackMultiSensorResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackNetworkVariableResource), False))
			If writeExtendedResources Then resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackPidResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackWirelessInputResource), True))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackSmartVueModuleResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackSpaceComfortControllerResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(Configuration.ShortStack.ShortStackGenericLonMarkObjectResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackVavActuatorResource), False))
			resources.AddRange(project.ResourceManager.GetResources(GetType(ShortStackVavDiffPressureResource), False))

			Return New ShortStackResourceWriter(project, resources)
		End Function

		Protected Overrides Function GetInternalPointsFilename() As String
			Return "InternalPoints"
		End Function

		Public Overrides Function SaveExternalProjectFiles(ByVal project As Project) As List(Of Braretix.Shared.Tools.ZipEntry)
			'Write project version to properties
			If DeviceTemplate IsNot Nothing Then
				project.Properties.CustomProperties.WriteProperty("DeviceModelName", DeviceTemplate.ModelName)
				project.Properties.CustomProperties.WriteProperty("DeviceModelType", DeviceTemplate.ModelType)
			End If

			Dim zip As List(Of Braretix.Shared.Tools.ZipEntry) = MyBase.SaveExternalProjectFiles(project)

			'Write LcdScreen xml file (only if there is a LcdScreen in the project)
			Try

				' Only the LCD screen resource at index 0 is looked at; when there is none,
				' nothing is added.
				Dim lcdScreenResource As ShortStackLcdScreenCustomizableResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(ShortStackLcdScreenCustomizableResource), 0), ShortStackLcdScreenCustomizableResource)
				Dim lcdScreenXmlStream As New IO.MemoryStream
				Dim lcdScreenXmlDocument As New Xml.XmlDocument

				If lcdScreenResource IsNot Nothing Then
					'If the LcdScreen is present then write it
					lcdScreenXmlDocument.LoadXml(lcdScreenResource.ConfigHolder.ToXml)
					lcdScreenXmlDocument.Save(lcdScreenXmlStream)

					zip.Add(New Braretix.Shared.Tools.ZipEntry("Info\LcdScreen.xml", lcdScreenXmlStream))
				End If

			Catch ex As Exception
				m_Logger.Debug("Error while saving LcdScreen.xml in the project file.", ex)

			End Try
			' Each optional file sits in its own Try, so a failure is logged at debug level, the
			' file is left out, and the base entries are still returned.
			Try
				'Write the internalPoints.xml file in which all values are present
				Dim internalPointsXmlStream As New IO.MemoryStream()
				Dim internalPointsXmlDocument As New Xml.XmlDocument()
				' Passes True, so this copy of the internal points also contains PID resources.
				internalPointsXmlDocument.LoadXml(CreateInternalPointsResourceWriter(project, True).ToXml())
				internalPointsXmlDocument.Save(internalPointsXmlStream)

				zip.Add(New Braretix.Shared.Tools.ZipEntry("Info\InternalPoints.xml", internalPointsXmlStream))
			Catch ex As Exception
				m_Logger.Debug("Error while saving InternalPoints.xml in the project file.", ex)
			End Try

			Return zip
		End Function

		Public Overrides Function CreateSynchronizationManager() As SynchronizationManager
			Return New ShortStackSynchronizationManager(Me, Nothing)
		End Function

		Public Overrides Function IsDeviceReadyForGpl() As Boolean
			'In newest x20 ShortStack devices, the cpu is not started automatically
			'This will be handled in the CPUStateChangeRequest section of IsDeviceReadyToDebug
			Return True
		End Function

		''' <summary>
		''' Needs a successful compilation whose output is StackBasedOutput. Returns True only when
		''' output bytes 0 and 1 both equal the two bytes read from the device; the first mismatch
		''' returns False.
		''' </summary>
		Public Overrides Function IsDeviceReadyToDebug(ByVal compiler As IProjectCompiler) As Boolean
			If compiler.Output Is Nothing OrElse Not compiler.Output.CompilationSucceeded Then Return False
			Dim outputCode() As Byte = DirectCast(compiler.Output, StackBasedOutput).ByteCode
			Dim deviceCode() As Byte = GetDeviceApplicationCRC()
			Dim deviceCodeIndex = 0
			Dim different As Boolean = True
			For outputCodeIndex As Integer = 0 To 1
				If outputCode(outputCodeIndex) <> deviceCode(deviceCodeIndex) Then
					different = False
					Exit For
				End If
				deviceCodeIndex += 1
			Next
			Return different
		End Function

		''' <summary>
		''' Reads two bytes from the start of the template's "CompiledCode" memory map entry through
		''' the LON FTP file service.
		''' </summary>
		Private Function GetDeviceApplicationCRC() As Byte()
			Dim entry As MemoryMapEntry = DirectCast(DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("CompiledCode")
			Dim ft As New FileTransfer
			Try
				ft.FileIndex = entry.FileId
				ft.ReadBufferLength = 2
				ft.StartPosition = entry.FileOffset + 0
				Device.GetService(Of ILonService)().ReadFtpFile(ft)
				Return ft.Data
			Catch ex As Exception
				Throw
			End Try
		End Function

		Public Overrides Sub SetupDeviceForGpl()
			Return
		End Sub

		''' <summary>
		''' Unlike DeviceIsOnline, this refreshes synchronously on every call, has no throttle and
		''' ignores WorkOffline.
		''' </summary>
		Public Overrides Function IsDeviceCurrentlyOnline() As Boolean
			Dim lonService As ILonService = Device.GetService(Of ILonService)()
			lonService.RefreshState()
			Return lonService.State = DeviceState.DeviceConfigured
		End Function

		''' <summary>
		''' Passes the state change to the base handler before VerifyModelType runs.
		''' </summary>
		Private Sub OnDeviceStatusChanged(ByVal sender As Object, ByVal e As Braretix.Network.Data.Lon.DeviceStateChangedEventArgs)
			OnDeviceConnectionStateChanged(e)

			VerifyModelType()
		End Sub

		Private Sub OnModelTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
			LoadDeviceTemplate()
		End Sub

		''' <summary>
		''' Picks the template by the program ID's product-scope string, falling back to "Default",
		''' and rebuilds the static requirement list from scratch so no entry from a previous
		''' template survives.
		''' </summary>
		Private Sub LoadDeviceTemplate()
			Dim lonService As ILonService = Device.GetService(Of ILonService)()

			m_DeviceTemplate = ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(lonService.ProgramId.ToString(Drf.FileScope.Product, False))
			If m_DeviceTemplate Is Nothing Then
				m_DeviceTemplate = ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType("Default")
			End If

			m_StaticSupportedRequirements.Clear()
			'The ShortStack requirement is the default requirement
			m_StaticSupportedRequirements.Add("shortstack")
			m_StaticSupportedRequirements.Add("advancedmath")
			m_StaticSupportedRequirements.Add("wireless")
			m_StaticSupportedRequirements.Add("advancedplatforms")
			m_StaticSupportedRequirements.Add("nullabletype")

			If Platform.IsDebugVersion Then
				m_StaticSupportedRequirements.Add("debug")
			End If

			For Each component In m_DeviceTemplate.Components
				'Automatically support components in the template
				m_StaticSupportedRequirements.Add("template:" & component.Name.ToLower())
			Next

			Dim profileComponent As LonMarkProfileComponent
			profileComponent = DirectCast(m_DeviceTemplate.GetComponent(GetType(LonMarkProfileComponent)), LonMarkProfileComponent)
			' PlatformInformation is shared, so the main type index from the most recently loaded
			' template applies to every instance; 0 is used when the template has no LonMark
			' profile component.
			PlatformInformation.GenericLonMarkObjectMainTypeIndex = If(profileComponent Is Nothing, 0, profileComponent.Main)
		End Sub

		''' <summary>
		''' Reads the device version from the device
		''' </summary>
		''' <returns>The device version read</returns>
		Protected Overrides Function ReadVersionFromDevice() As Version
			' A template without a firmware upgrade component reports version 0.0 without
			' contacting the device.
			Dim firmwareComponent As FirmwareUpgradeComponent = DirectCast(m_DeviceTemplate.GetComponent(GetType(FirmwareUpgradeComponent)), FirmwareUpgradeComponent)
			If firmwareComponent Is Nothing Then
				Return New Version("0.0")
			End If

			Return ReadVersionFromDevice(CByte(firmwareComponent.VersionId))
		End Function

		''' <summary>
		''' A one-byte reply is the form SendPrivateTransferMessage returns for an error or
		''' unsupported message, so it maps to 0.0; any other reply is parsed as ASCII version text,
		''' such as "3.2".
		''' </summary>
		Public Overloads Function ReadVersionFromDevice(firmwareId As Byte) As Version
			Dim reply As Byte() = SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.GetFirmwareVersion, New Byte() {firmwareId})
			If reply.Length = 1 Then Return New Version("0.0")
			Return New Version(Text.Encoding.ASCII.GetString(reply))
		End Function


		''' <summary>
		''' Returns an empty string when the template has no firmware component; otherwise the reply
		''' bytes are converted to text with BinaryConverter using 16 and little-endian order.
		''' </summary>
		Public Function ReadModelTypeFromDevice() As String
			Dim firmwareComponent As FirmwareUpgradeComponent =
				DirectCast(m_DeviceTemplate.GetComponent(GetType(FirmwareUpgradeComponent)), FirmwareUpgradeComponent)
			If firmwareComponent Is Nothing Then Return String.Empty

			Return Braretix.Shared.Tools.BinaryConverter.ToString(SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.RetreiveModelType, New Byte() {CByte(firmwareComponent.VersionId)}), 16, Braretix.Shared.Tools.Endianness.LittleEndian)
		End Function

		Private Sub VerifyModelType()
		End Sub


		Public Overrides Function GetEnumerationManagers(ByVal project As Project) As System.Collections.Generic.List(Of CustomEnumerations.IEnumerationManager)
			Dim enumerations As List(Of CustomEnumerations.IEnumerationManager) = MyBase.GetEnumerationManagers(project)

			Return enumerations
		End Function

		Public Function GetNodeObject() As ILonMarkObject
			' The node object is the LonMark object with type index 0; SendProgramChangeRequest
			' writes its request variable.
			Return CType(Device.GetService(Of ILonService).GetObjectFromQuery("LonMarkObjects:TypeIndex=0", False), ILonMarkObject)
		End Function

		Public Function GetProgramObject() As ILonMarkObject
			Return CType(Device.GetService(Of ILonService).GetObjectFromQuery("LonMarkObjects:TypeIndex=" & PlatformInformation.ProgramLonMarkObjectTypeIndex, False), ILonMarkObject)
		End Function

		''' <summary>
		''' Prepends the message ID to the payload, sends one explicit message with a 1000 value
		''' passed as the timeout, then strips the reply. For example, ID 5 with payload {7} sends
		''' {5, 7}; a reply {5, 0, a, b, c} returns {a, b, c}.
		''' </summary>
		Public Function SendPrivateTransferMessage(ByVal direction As ExplicitMessageType, ByVal messageId As PrivateTransferService, ByVal data As Byte()) As Byte()
			Dim lonService As ILonService = Device.GetService(Of ILonService)()
			Dim messageData(data.Length) As Byte 'The first byte is the Private Transfer Message ID
			messageData(0) = CByte(messageId)
			Array.Copy(data, 0, messageData, 1, data.Length)
			Dim reply As Byte() = lonService.SendMessage(New ExplicitMessage(direction, CType(ShortStackExplicitMessageCode.PrivateTransferServiceCommand, ExplicitMessageCode), messageData), 1, 1000).Data
			If (reply IsNot Nothing) AndAlso
				 (reply.Length > 0) Then
				' A reply that echoes the ID with a zero status byte counts as success; the
				' filtered copy has length reply.Length - 2.
				If (reply(0) = messageId) AndAlso
					 (reply(1) = 0) Then
					'Private message reply should start with the MessageID
					'The following Byte indicates success if 0 or Error ID otherwise.
					Dim filteredReply(reply.Length - 3) As Byte
					Array.Copy(reply, 2, filteredReply, 0, filteredReply.Length)
					Return filteredReply
				Else
					'When the PrivateMessageId is not supported the whole message is ignored
					'So the reply data does not contain the PrivateMessageId
					Return New Byte() {reply(1)}
				End If
			End If
			' A null or empty reply is passed through unchanged.
			Return reply
		End Function

		Public Sub SendProgramChangeRequest(ByVal request As Lon.Drf.ObjectRequest)
			' Defaults to polling every second for up to thirty seconds.
			SendProgramChangeRequest(request, 1000, 30000)
		End Sub

		''' <summary>
		''' Writes the request to the node object's nviRequest and polls the program object's
		''' nvoProgramStatus until its state matches the target state. Throws NotSupportedException
		''' when either object is missing and ProgramChangeFailedException on an outdated catalog, a
		''' network failure or a timeout.
		''' </summary>
		Public Sub SendProgramChangeRequest(ByVal request As Lon.Drf.ObjectRequest, ByVal pollInterval As Integer, ByVal timeOut As Integer)
			Dim programObject As ILonMarkObject = GetProgramObject()
			Dim nodeObject As ILonMarkObject = GetNodeObject()
			If (programObject Is Nothing) OrElse
				 (nodeObject Is Nothing) Then
				Throw New NotSupportedException(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported)
			End If
			Dim nci As INetworkVariable = CType(CType(nodeObject, ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=nviRequest", False), INetworkVariable)
			Dim nco As INetworkVariable = CType(CType(programObject, ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=nvoProgramStatus", False), INetworkVariable)
			' Without child field nodes the "state", "object_id" and "object_request" paths below
			' cannot be resolved.
			If Not nco.RootFieldNode.HasChildren Then Throw New ProgramChangeFailedException("The Standard DRF catalog is out-of-date.")
			Dim timedOut As Boolean = True
			Try
				nco.Refresh()
				Dim stateFieldNode As Lon.Drf.EnumTreeNode = CType(nco.RootFieldNode.GetNodeFromPath("state"), Lon.Drf.EnumTreeNode)
				' When the program is already in the target state, this Return leaves the method
				' before the timeout check, so no request is sent and no exception is raised.
				If stateFieldNode.NumericValue = GetTargetStateForProgramRequest(request) Then
					Return
				End If
				Dim requestDateTime As DateTime = DateTime.Now
				' Integer division truncates to whole seconds: 30000 gives 30 s and 1500 gives 1
				' s.
				Dim maximumDelay As New TimeSpan(0, 0, timeOut \ 1000)
				DirectCast(nci.RootFieldNode.GetNodeFromPath("object_id"), Braretix.Shared.Properties.ObjectProperty).Value = _
					 programObject.Index
				DirectCast(nci.RootFieldNode.GetNodeFromPath("object_request"), Braretix.Shared.Properties.ObjectProperty).Value = _
					 request
				' Both fields are set before a single Save, so the device receives the object ID
				' and the request together.
				nci.Save()
				Do While DateTime.Now.Subtract(requestDateTime) < maximumDelay
					nco.Refresh()
					stateFieldNode = CType(nco.RootFieldNode.GetNodeFromPath("state"), Lon.Drf.EnumTreeNode)
					If stateFieldNode.NumericValue = GetTargetStateForProgramRequest(request) Then
						timedOut = False
						Exit Do
					End If
					Thread.Sleep(pollInterval)
				Loop
			Catch ex As Lon.NetworkException
				Throw New ProgramChangeFailedException("Unable to communicate with the device.", ex)
			Catch
				Throw
			End Try
			If timedOut Then Throw New ProgramChangeFailedException("The device had not completed the requested program state change in the expected delay.")

		End Sub

		''' <summary>
		''' Disable maps to Halted; Enable, Restart and CommitDownload map to Running;
		''' PrepareDownload maps to Idle. Any other request returns Nothing, which is the enum's
		''' default value.
		''' </summary>
		Private Function GetTargetStateForProgramRequest(ByVal request As Drf.ObjectRequest) As ShortStackProgramState
			Select Case request
				Case Lon.Drf.ObjectRequest.Disabled
					Return ShortStackProgramState.Halted
				Case Lon.Drf.ObjectRequest.Enable
					Return ShortStackProgramState.Running
				Case Lon.Drf.ObjectRequest.Restart
					Return ShortStackProgramState.Running
				Case Lon.Drf.ObjectRequest.CommitDownload
					Return ShortStackProgramState.Running
				Case Lon.Drf.ObjectRequest.PrepareDownload
					Return ShortStackProgramState.Idle
			End Select
			Return Nothing
		End Function

		Public Function ReadHardwareIdentifierFromDevice() As String
			Return Braretix.Shared.Tools.BinaryConverter.ToString(SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.GetHardwareID, New Byte() {2}), 16, Braretix.Shared.Tools.Endianness.LittleEndian)
		End Function

		''' <summary>
		''' Removes the handler added in the constructor so the LON service no longer calls into a
		''' disposed platform.
		''' </summary>
		Protected Overrides Sub InternalDispose()
			MyBase.InternalDispose()
			'Unsuscribes to events used for product autodetection
			If Device IsNot Nothing Then
				RemoveHandler Device.GetService(Of ILonService).DeviceStateChanged,
					 AddressOf OnDeviceStatusChanged
			End If
		End Sub

		''' <summary>
		''' For each constant kind, walks group indexes 0 to max - 1 and changes a device variable's
		''' format only when its current format name differs, ignoring case. A max of 0 skips that
		''' kind.
		''' </summary>
		Private Sub FormatDeviceVariables()
			Dim lonService As ILonService = Device.GetService(Of ILonService)()
			Dim constantIndex As Integer
			Dim formatToApply As String
			Dim resource As INetworkVariable

			'First Enum Constants
			Dim max As Integer = GetMaximumNumberOfResource(GetType(ShortStackEnumConstantCommonResource))
			formatToApply = String.Empty
			For constantIndex = 0 To max - 1
				resource = GetNciForConstant(constantIndex, GetType(ShortStackEnumConstantCommonResource), formatToApply)
				If resource IsNot Nothing AndAlso Not String.Equals(resource.Format.FormatName, formatToApply, StringComparison.InvariantCultureIgnoreCase) Then
					resource.ChangeFormat(New TypeFormatInfo(formatToApply, Drf.FileScope.First, lonService.ProgramId), True)
				End If
			Next

			'Then Numeric Constants
			max = GetMaximumNumberOfResource(GetType(ShortStackNumericConstantCommonResource))
			formatToApply = String.Empty
			For constantIndex = 0 To max - 1
				resource = GetNciForConstant(constantIndex, GetType(ShortStackNumericConstantCommonResource), formatToApply)
				If resource IsNot Nothing AndAlso Not String.Equals(resource.Format.FormatName, formatToApply, StringComparison.InvariantCultureIgnoreCase) Then
					resource.ChangeFormat(New TypeFormatInfo(formatToApply, Drf.FileScope.First, lonService.ProgramId), True)
				End If
			Next

			'Then Boolean Constants
			max = GetMaximumNumberOfResource(GetType(ShortStackBooleanConstantCommonResource))
			formatToApply = String.Empty
			For constantIndex = 0 To max - 1
				resource = GetNciForConstant(constantIndex, GetType(ShortStackBooleanConstantCommonResource), formatToApply)
				If resource IsNot Nothing AndAlso Not String.Equals(resource.Format.FormatName, formatToApply, StringComparison.InvariantCultureIgnoreCase) Then
					resource.ChangeFormat(New TypeFormatInfo(formatToApply, Drf.FileScope.First, lonService.ProgramId), True)
				End If
			Next
		End Sub

		''' <summary>
		''' Maps a group index to the device variable name and the format name, returning the format
		''' through formatToApply. Enum groups hold 31 values, so index 1 gives values 32 to 62,
		''' name "nciCe32_62" and format "UNVT_constant_enum_32to62". Numeric groups hold 7, so
		''' index 0 gives "nciCn01_07".
		''' </summary>
		Private Function GetNciForConstant(ByVal constantIndex As Integer, ByVal constantType As Type, ByRef formatToApply As String) As INetworkVariable
			Dim name As String = String.Empty
			Dim valuesPerGroup As Integer
			Dim firstValueIndex As Integer

			Select Case True

				Case constantType Is GetType(ShortStackEnumConstantCommonResource)
					valuesPerGroup = 31
					firstValueIndex = (constantIndex * valuesPerGroup) + 1
					Dim lastValueIndex As Integer = firstValueIndex + valuesPerGroup - 1
					name = "nciCe" & String.Format("{0:D2}_{1:D2}", firstValueIndex, lastValueIndex)
					formatToApply = String.Format("UNVT_constant_enum_{0}to{1}", firstValueIndex, lastValueIndex)

				Case constantType Is GetType(ShortStackBooleanConstantCommonResource)
					'Compute maximum of constant with full device model
					Dim max As Integer = GetMaximumNumberOfResource(GetType(ShortStackBooleanConstantResource))
					' Boolean group size is capped by the template's full boolean constant count.
					' For example, with 16 values per group and a maximum of 10, the group is 10
					' and index 0 gives "nciCb01_10".
					valuesPerGroup = Math.Min(ShortStackBooleanConstantCommonResource.GetNumberOfValuesPerGroup(Me), max)
					firstValueIndex = (constantIndex * valuesPerGroup) + 1
					Dim lastValueIndex As Integer = firstValueIndex + valuesPerGroup - 1
					name = "nciCb" & String.Format("{0:D2}_{1:D2}", firstValueIndex, lastValueIndex)
					formatToApply = String.Format("UNVT_constant_bool_{0}to{1}", firstValueIndex, lastValueIndex)

				Case constantType Is GetType(ShortStackNumericConstantCommonResource)
					valuesPerGroup = 7
					firstValueIndex = (constantIndex * valuesPerGroup) + 1
					Dim lastValueIndex As Integer = firstValueIndex + valuesPerGroup - 1
					name = "nciCn" & String.Format("{0:D2}_{1:D2}", firstValueIndex, lastValueIndex)
					formatToApply = String.Format("UNVT_constant_numf_{0}to{1}", firstValueIndex, lastValueIndex)
			End Select

			Dim service As ILonService = Device.GetService(Of ILonService)()
			' Returns Nothing when no variable with that programmatic name exists, and callers
			' then skip the format change.
			Dim nci As INetworkVariable = DirectCast(service.GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & name, False), INetworkVariable)

			Return nci
		End Function

		''' <summary>
		''' Get the PresentValue for an Internal variable
		''' </summary>
		''' <param name="index">The index of the internal variable</param>
		''' <returns>The PresentValue</returns>
		Private Function GetPresentValue(ByVal index As Integer) As Single Implements IInternalVariablesHolder.GetPresentValue

			' An 11-byte request: byte 0 selects the read/write memory element, the index is
			' written from byte 1, and byte 6 holds the pointer format. The value is read as a
			' little-endian Single from offset 7 of the filtered reply. Returns 0 when there is no
			' reply or the reply is only an error code.
			Dim data As Byte() = New Byte(10) {}
			data(0) = &H30 'The MEI 'read/write memory element'

			'Memory Zone index 1st Byte, then the 2nd byte is the Memory offset index
			Braretix.Shared.Tools.BinaryConverter.PutBytes(index, data, 1, Braretix.Shared.Tools.Endianness.LittleEndian)

			data(6) = &H0 'The Pointer Format

			data = SendPrivateTransferMessage(ExplicitMessageType.Read, PrivateTransferService.ReadWriteMemoryElement, data)
			If data IsNot Nothing AndAlso data.Length >= 7 + 4 Then
				Return Braretix.Shared.Tools.BinaryConverter.ToSingle(data, 7, Braretix.Shared.Tools.Endianness.LittleEndian)
			End If
			Return 0
		End Function

		''' <summary>
		''' The base handlers are registered before the four ShortStack handlers.
		''' </summary>
		Protected Overrides Sub RegisterReferenceAnalysisHandlers(ByVal analyzer As ReferenceAnalyzer)
			MyBase.RegisterReferenceAnalysisHandlers(analyzer)

			analyzer.RegisterAnalysisHandler(New ShortStackSmartVueReferenceAnalysisHandler)
			analyzer.RegisterAnalysisHandler(New ShortStackAssociationRelationReferenceAnalysisHandler)
			analyzer.RegisterAnalysisHandler(New CommonILimitedResourceReferenceAnalysisHandler(New Type() {GetType(ShortStackSmartVueModuleResource)}))
			analyzer.RegisterAnalysisHandler(New CommonVariableOnViewModelReferenceAnalysisHandler)

		End Sub

		''' <summary>
		''' An empty renumbering returns before the base validation runs.
		''' </summary>
		Public Overrides Sub ValidateResourcesRenumbering(ByVal renumberingInfo As Configuration.ResourceRenumberInfoColllection)
			If renumberingInfo.Count = 0 Then
				Return
			End If
			MyBase.ValidateResourcesRenumbering(renumberingInfo)

			If renumberingInfo.ContainsType(GetType(Configuration.ShortStack.ShortStackHardwareOutputResource)) Then
				Dim hwOutputs As List(Of ResourceUsageInfo) = renumberingInfo.GetResources(GetType(Configuration.ShortStack.ShortStackHardwareOutputResource))
				' The extra check applies only when at least one renumbered hardware output is of
				' the floating signal type.
				Dim floatingHardwareOutput As ResourceUsageInfo = hwOutputs.Where(Function(res) DirectCast(res, ShortStackHardwareOutputResource).SignalType.Value = OutputSignalType.Floating).FirstOrDefault
				If floatingHardwareOutput IsNot Nothing Then
					'floating output block candidates for renumbering
					'get current renumbering hardware outputs
					Dim renumberedIndexes As Dictionary(Of Integer, Integer) = renumberingInfo.GetResourceIndexesMapping(GetType(Configuration.ShortStack.ShortStackHardwareOutputResource))
					' Every floating output resource in the project is fetched through the first
					' renumbered output's resource manager.
					Dim floatingOutputs As List(Of ResourceUsageInfo) = hwOutputs(0).ResourceManager.GetResources(GetType(Configuration.ShortStack.ShortStackFloatingOutputResource), True)
					For Each floatingOutput As ShortStackFloatingOutputResource In floatingOutputs
						' For each floating output that uses a renumbered hardware output, the new
						' pair is validated, with unmapped indexes kept as they are. For example,
						' open 3 and close 4 with mapping {3→5} validates the pair (5, 4).
						If renumberedIndexes.ContainsKey(CType(floatingOutput.OpenOutput.Value, Integer)) OrElse renumberedIndexes.ContainsKey(CType(floatingOutput.CloseOutput.Value, Integer)) Then
							'Renumbering makes associated hardware outputs change => out of 2 hardware outputs are disponible.
							'Hence validate result.
							Dim newOpen As Integer = CType(If(renumberedIndexes.ContainsKey(CType(floatingOutput.OpenOutput.Value, Integer)), renumberedIndexes(CType(floatingOutput.OpenOutput.Value, Integer)), floatingOutput.OpenOutput.Value), Integer)
							Dim newClose As Integer = CType(If(renumberedIndexes.ContainsKey(CType(floatingOutput.CloseOutput.Value, Integer)), renumberedIndexes(CType(floatingOutput.CloseOutput.Value, Integer)), floatingOutput.CloseOutput.Value), Integer)
							floatingOutput.ValidateOutputIndexPair(newOpen, newClose)
						End If
					Next
				End If

			End If
		End Sub

	End Class
End Namespace
