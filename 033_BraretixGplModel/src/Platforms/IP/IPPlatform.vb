' Adapts the general platform model to BACnet/IP controllers reached through a device object and
' the services it exposes. The device template is chosen from the model id reported by the
' device's information services, and that template drives supported requirements, resource index
' limits and maximum quantities, and file paths. Project data, reference files and internal-points
' data are read from and written to a database copy under the device's unique identifier and to
' the controller itself, with the database tried first when reading. BACnet object identifiers are
' mapped to resource types and resources, and platform extensions are consulted for resource
' types, device-file permissions, compiler tasks, output-sender tasks, synchronization and project
' saving. Timer values are converted between time bases and posted over REST.
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Common.Debug
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms.IP.Rest
Imports System.ComponentModel
Imports Braretix.Shared.Encryption
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Platforms.Common.Threading
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model.CodeLibrary
Imports System.Reflection
Imports System.Text
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Shared.Globalization
Imports Braretix.Gpl.Model.CodeLibrary.Events
Imports NLog
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Network.Data.Rest.Services.V1.IP
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Gpl.Model.Manipulation.Analysis

Namespace Platforms.IP
    ''' <summary>
    ''' The three attributes name shared methods of this class by string (IsDeviceSupported,
    ''' GetDeviceTemplateManager, ChangeDeviceTemplate), so renaming any of those methods requires
    ''' changing the matching string here as well.
    ''' </summary>
    <SupportsDeviceAttribute("IsDeviceSupported")> _
    <DeviceTemplateManagerProviderAttribute("GetDeviceTemplateManager")>
    <ChangeDeviceTemplateProviderAttribute("ChangeDeviceTemplate")>
    Public Class IPPlatform
        Inherits Platform
        Implements Common.DeviceTemplates.ISupportsDeviceTemplate, IInternalVariablesHolder, ISupportsProjectControllerSpecificData

#Region "Constants"

        ''' <summary>
        ''' Serves both as the database file name for reference information and as the name of the
        ''' root element of an empty reference document.
        ''' </summary>
        Private Const ReferenceInformationFileName As String = "GPI_References"

#End Region

#Region "Fields"

        ''' <summary>
        ''' Holds lower-case requirement names; SupportsRequirement compares a lower-cased request
        ''' against it, so any entry added in mixed case would never match.
        ''' </summary>
        Private m_StaticSupportedRequirements As List(Of String) = New List(Of String)
        ''' <summary>
        ''' Starts at DateTime.MinValue, so the first read of DeviceIsOnline always finds the
        ''' throttle interval exceeded and starts a refresh.
        ''' </summary>
        Protected m_DateOfLastStateRefresh As System.DateTime
        Private m_DeviceTemplate As DeviceTemplate
        ''' <summary>
        ''' The background refresh started by DeviceIsOnline; a new one is started only once this is
        ''' Nothing or completed.
        ''' </summary>
        Protected m_CurrentRefreshStateTask As System.Threading.Tasks.Task
        Private m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Platform + ".IP")

#End Region

#Region "Properties"
        Public ReadOnly Property DeviceTemplate() As DeviceTemplate Implements ISupportsDeviceTemplate.DeviceTemplate
            Get
                Return m_DeviceTemplate
            End Get
        End Property

        ''' <summary>
        ''' Answers from the cached state of the services and, at most once per throttle interval,
        ''' starts a background refresh that updates that state for later reads; the value returned
        ''' is therefore based on the state before the refresh just started.
        ''' </summary>
        Public Overrides ReadOnly Property DeviceIsOnline() As Boolean
            Get
                ' Working offline short-circuits everything, including the throttled refresh.
                If WorkOffline Then
                    Return False
                End If


                ' Any of these services may be absent on a given device; each check below treats a
                ' missing service as not blocking, except that with no BACnet service the result
                ' falls through to offline.
                Dim ipConnectionSvc As IConnectionService = Device.GetService(Of IConnectionService)()
                Dim dbDeviceInformationService = Device.GetService(Of IDatabaseDeviceInformationService)()
                Dim bacnetService As IBacnetService = Device.GetService(Of IBacnetService)()

                ' Example: with a throttle interval of 5000 ms, reads at 0 ms and 3000 ms start
                ' one refresh only; a read at 6000 ms may start the next.
                If Date.Now.Subtract(m_DateOfLastStateRefresh).TotalMilliseconds > DeviceStateRefreshThrottleInterval Then

                    ' Keeps at most one refresh running; while the previous one is still busy, the
                    ' timestamp is not updated, so the next read tries again.
                    If m_CurrentRefreshStateTask Is Nothing OrElse m_CurrentRefreshStateTask.IsCompleted Then
                        If m_CurrentRefreshStateTask IsNot Nothing Then
                            ' Only a completed task is disposed here, which Task allows; disposing
                            ' a running task would throw.
                            m_CurrentRefreshStateTask.Dispose()
                        End If

                        m_CurrentRefreshStateTask = System.Threading.Tasks.Task.Run(
                            Sub()
                                ' The database information is refreshed first so that its Online
                                ' flag, checked next, reflects the newest data before deciding
                                ' whether to query BACnet.
                                If dbDeviceInformationService IsNot Nothing Then
                                    DirectCast(dbDeviceInformationService, ISupportCaching).RefreshInformation()
                                End If

                                ' Skips the BACnet state refresh when the database reports the
                                ' device offline, avoiding requests to a controller already known
                                ' to be unreachable.
                                If dbDeviceInformationService Is Nothing OrElse dbDeviceInformationService.Online Then
                                    If bacnetService IsNot Nothing Then
                                        bacnetService.RefreshState()
                                    End If
                                End If
                            End Sub)
                        ' Stamped when the refresh starts, not when it finishes, so the throttle
                        ' interval counts from the start of each refresh.
                        m_DateOfLastStateRefresh = Date.Now
                    End If
                End If

                ' Checks run in order connection, database, BACnet; the first service that reports
                ' a problem decides the result.
                If ipConnectionSvc IsNot Nothing AndAlso Not ipConnectionSvc.IsOpen Then
                    Return False
                ElseIf dbDeviceInformationService IsNot Nothing AndAlso Not dbDeviceInformationService.Online Then
                    Return False
                ElseIf bacnetService IsNot Nothing Then
                    ' Any BACnet state other than a failed or timed-out request counts as online,
                    ' including states that have not yet responded.
                    Select Case bacnetService.State
                        Case DeviceStatus.RequestFailed, DeviceStatus.RequestTimedOut
                            Return False
                        Case Else
                            Return True
                    End Select
                Else
                    ' Reached only when no BACnet service exists and neither earlier service
                    ' reported a problem.
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Little-endian matches how GetInternalVariablePresentValue packs the index and reads the
        ''' returned value.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultEndianness As Endianness
            Get
                Return Endianness.LittleEndian
            End Get
        End Property

        Public Overrides ReadOnly Property LiveConfiguration() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property AllowTurningOffDebugging() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SupportsBackupToDevice() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SupportsUnlimitedNumberOfResources() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list rather than a copy, so subclasses overriding
        ''' InitializeStaticRequirements can add or remove entries directly.
        ''' </summary>
        Protected ReadOnly Property StaticSupportedRequirements() As List(Of String)
            Get
                Return m_StaticSupportedRequirements
            End Get
        End Property

#End Region

#Region "Platform Implementation"

        ''' <summary>
        ''' Services are registered before the template is loaded, and the template is loaded before
        ''' anything else can ask for requirements, because template loading reads services and
        ''' requirement checks read the template.
        ''' </summary>
        Public Sub New(ByVal device As Network.Data.IDevice, ByVal synchronizingObject As ISynchronizeInvoke)
            MyBase.New(device, synchronizingObject)

            RegisterDeviceServices(device)

            LoadDeviceTemplate()

            Dim connectionService As Braretix.Network.Data.Services.IConnectionService = device.GetService(Of Network.Data.Services.IConnectionService)()

            If connectionService IsNot Nothing Then
                ' The handler is removed again in InternalDispose; both use the connection service
                ' found on the device at the time of the call.
                AddHandler connectionService.ConnectionStateChanged, AddressOf OnDeviceConnectionStateChanged
            End If
        End Sub

        ''' <summary>
        ''' Overridable so subclasses can register different or additional services; it runs from
        ''' the constructor, before this class's own fields past the base are set up by
        ''' LoadDeviceTemplate.
        ''' </summary>
        Protected Overridable Sub RegisterDeviceServices(ByVal device As Network.Data.IDevice)
            device.AddService(New RestGfxService(device))
        End Sub

        ''' <summary>
        ''' Looks the connection service up again rather than storing it, so the handler removed is
        ''' the one on whatever connection service the device has now.
        ''' </summary>
        Protected Overrides Sub InternalDispose()
            MyBase.InternalDispose()

            Dim connectionService As Braretix.Network.Data.Services.IConnectionService = Device.GetService(Of Network.Data.Services.IConnectionService)()

            If connectionService IsNot Nothing Then
                RemoveHandler connectionService.ConnectionStateChanged, AddressOf OnDeviceConnectionStateChanged
            End If
        End Sub

        ''' <summary>
        ''' Adapts the event signature (sender plus args) to the base method, which takes only the
        ''' args.
        ''' </summary>
        Private Sub OnDeviceConnectionStateChanged(ByVal sender As Object, ByVal e As Braretix.Network.Data.ConnectionStateChangedEventArgs)
            MyBase.OnDeviceConnectionStateChanged(e)
        End Sub

#Region "Device Template Functions"

        ''' <summary>
        ''' The template must be set before static requirements are built, because the requirement
        ''' list includes one entry per template component.
        ''' </summary>
        Private Sub LoadDeviceTemplate()
            InitializeDeviceTemplate()

            InitializeStaticRequirements()
        End Sub

        Private Sub InitializeDeviceTemplate()
            ' Prefers the database information service's model id and falls back to the device
            ' information service; with neither, the empty string is passed on and resolves to the
            ' default template.
            Dim modelType As String = String.Empty

            Dim dbInfoService = Device.GetService(Of IDatabaseDeviceInformationService)
            If dbInfoService IsNot Nothing Then
                modelType = dbInfoService.ModelId
            Else
                Dim infoService = Device.GetService(Of IDeviceInformationService)
                If infoService IsNot Nothing Then
                    modelType = infoService.ModelId
                End If
            End If

            m_DeviceTemplate = GetTemplateForDeviceModelType(modelType)
        End Sub

        ''' <summary>
        ''' Any model type without its own template, including the empty string, falls back to the
        ''' template registered as "Default".
        ''' </summary>
        Protected Overridable Function GetTemplateForDeviceModelType(modelType As String) As DeviceTemplate
            Dim template As DeviceTemplate = IPDeviceTemplateManager.Instance.GetTemplateForModelType(modelType)
            If template Is Nothing Then
                Return IPDeviceTemplateManager.Instance.GetTemplateForModelType("Default")
            Else
                Return template
            End If
        End Function

        ''' <summary>
        ''' Gets the static requirements for the device.
        ''' </summary>
        Protected Overridable Sub InitializeStaticRequirements()
            ' Cleared first so that RefreshDeviceTemplate rebuilds the list instead of appending
            ' duplicates.
            m_StaticSupportedRequirements.Clear()
            m_StaticSupportedRequirements.Add("ip")
            m_StaticSupportedRequirements.Add("ip.bacnet")
            m_StaticSupportedRequirements.Add("advancedmath")
            m_StaticSupportedRequirements.Add("advancedplatforms")
            m_StaticSupportedRequirements.Add("nullabletype")

            ' Only debug builds report the "debug" requirement, so debug-only shapes are accepted
            ' only in those builds.
            If IsDebugVersion Then
                m_StaticSupportedRequirements.Add("debug")
            End If

            ' Example: a template component named "InternalTimer" adds the requirement
            ' "template:internaltimer".
            For Each component In m_DeviceTemplate.Components
                m_StaticSupportedRequirements.Add("template:" & component.Name.ToLower)
            Next
        End Sub


        ''' <summary>
        ''' Re-reads the model id and rebuilds both the template and the static requirement list,
        ''' for use after the device's model has changed.
        ''' </summary>
        Public Sub RefreshDeviceTemplate()
            LoadDeviceTemplate()
        End Sub

#End Region

#Region "Read/Write Methods"

        ''' <summary>
        ''' Reads the project file from the database copy kept on the root device; returns Nothing
        ''' when this device is the root, a service is missing or the file does not exist.
        ''' </summary>
        Public Function ReadProjectDataFromDatabase() As Byte()
            Dim dbInfoService As IDatabaseInformationService = Device.GetService(Of IDatabaseInformationService)()
            Dim fileService As IFileService = Device.GetRoot.GetService(Of IFileService)()

            If Device IsNot Device.GetRoot() AndAlso dbInfoService IsNot Nothing AndAlso fileService IsNot Nothing Then
                ' The database path uses only the file name of the device path, under this
                ' device's unique identifier; example: device path "cfg/Main.ext" becomes
                ' "{identifier}/Main.ext".
                Dim filePath As String = String.Format("{0}/{1}", dbInfoService.UniqueIdentifier, System.IO.Path.GetFileName(GetProjectDeviceFilePath()))
                Try
                    Return fileService.ReadFile(filePath)
                Catch ex As IO.FileNotFoundException
                    'File does not exist
                End Try
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the project file directly from the controller, only when it is online and exposes
        ''' a file service; a missing file yields Nothing.
        ''' </summary>
        Public Function ReadProjectDataFromDevice() As Byte()
            Dim fileService As IFileService = Device.GetService(Of IFileService)()

            If DeviceIsOnline AndAlso fileService IsNot Nothing Then
                Try
                    Return fileService.ReadFile(GetProjectDeviceFilePath())
                Catch ex As IO.FileNotFoundException
                    'Project file does not exist, nothing to do
                End Try
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' The database copy wins; the controller is asked only when the database has nothing.
        ''' </summary>
        Protected Overrides Function ReadProjectDataFromServer() As Byte()
            Dim projectData As Byte() = ReadProjectDataFromDatabase()

            If projectData Is Nothing Then
                projectData = ReadProjectDataFromDevice()
            End If

            Return projectData
        End Function

        ''' <summary>
        ''' Looks up a code-library file whose name matches the device's "deviceApplication" custom
        ''' property; returns an empty string when the device has no such property, the property is
        ''' empty, the folder is missing or nothing matches.
        ''' </summary>
        Protected Overrides Function GetDefaultProjectFilename() As String
            If TypeOf Device Is ICustomPropertyProvider Then
                Dim name As String = DirectCast(Device, ICustomPropertyProvider).GetCustomPropertyValue("deviceApplication")

                If String.IsNullOrEmpty(name) Then
                    Return String.Empty
                End If

                ' The search folder is "CodeLibrary" under the application base directory, then
                ' the company code-library folder below it.
                Dim codeLibraryPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CodeLibrary")
                codeLibraryPath = IO.Path.Combine(codeLibraryPath, OdmInfo.CompanyCodeLibraryName)
                Dim foundFiles As String() = New String() {}

                If IO.Directory.Exists(codeLibraryPath) Then
                    ' The property value is used as the search pattern, so wildcards in it are
                    ' honoured, and all subfolders are searched.
                    foundFiles = IO.Directory.GetFiles(codeLibraryPath, name, IO.SearchOption.AllDirectories)
                End If

                ' With several matches, the first path in the array returned by the search is
                ' used.
                If foundFiles.Length > 0 Then
                    Return foundFiles(0)
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Writes the same bytes to both places: the database keyed by file name only, then the
        ''' controller at the full template path; each write is skipped when its own conditions are
        ''' not met.
        ''' </summary>
        Protected Overrides Sub WriteProjectDataToServer(ByVal data As Byte())
            WriteFileInDatabase(System.IO.Path.GetFileName(GetProjectDeviceFilePath()), data)
            WriteFileInDevice(GetProjectDeviceFilePath(), data)
        End Sub

        ''' <summary>
        ''' Without a "Project" component the fixed name "Project.gfx" is used; otherwise the
        ''' component's path keeps its folder and name but takes the project save extension.
        ''' </summary>
        Public Function GetProjectDeviceFilePath() As String
            If DeviceTemplate.GetComponent("Project") Is Nothing Then
                Return "Project.gfx"
            Else
                Return System.IO.Path.ChangeExtension(DirectCast(DeviceTemplate.GetComponent("Project"), DeviceFileComponent).FilePath, OdmInfo.ProjectSaveExtension)
            End If
        End Function

#End Region

        ''' <summary>
        ''' Records the template's model name and type in the project's custom properties, then adds
        ''' an internal-points XML entry to the files the base method returns.
        ''' </summary>
        Public Overrides Function SaveExternalProjectFiles(ByVal project As Braretix.Gpl.Model.Project) As List(Of Braretix.Shared.Tools.ZipEntry)
            If DeviceTemplate IsNot Nothing Then
                project.Properties.CustomProperties.WriteProperty("DeviceModelName", DeviceTemplate.ModelName)
                project.Properties.CustomProperties.WriteProperty("DeviceModelType", DeviceTemplate.ModelType)
            End If

            ' The base method runs after the model properties are written, so they are already set
            ' on the project when the base files are gathered.
            Dim files As List(Of ZipEntry) = MyBase.SaveExternalProjectFiles(project)

            Try
                ' The writer's XML is loaded into an XmlDocument and saved into a memory stream,
                ' which becomes the "Info\InternalPoints.xml" entry in the project archive.
                Dim internalPointsStream As New System.IO.MemoryStream()
                Dim internalPointsDoc As New Xml.XmlDocument()
                internalPointsDoc.LoadXml(CreateInternalPointsResourceWriter(project).ToXml())
                internalPointsDoc.Save(internalPointsStream)
                files.Add(New ZipEntry("Info\InternalPoints.xml", internalPointsStream))
            Catch ex As Exception
                ' A failure here is only logged at debug level; the project is still saved, just
                ' without the internal-points entry.
                m_Logger.Debug("Error while saving InternalPoints.xml in the project file.", ex)
            End Try

            Return files
        End Function

        ''' <summary>
        ''' Stores the internal-points XML as UTF-8 in the database, named after the file name of
        ''' the template's "InternalPoints" component.
        ''' </summary>
        Protected Overrides Sub SaveInternalPoints(ByVal project As Braretix.Gpl.Model.Project)
            Dim writer As ResourceWriter = CreateInternalPointsResourceWriter(project)
            If writer IsNot Nothing Then
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(writer.ToXml())
                Dim filePath As String = DirectCast(Me.DeviceTemplate.GetComponent("InternalPoints"), DeviceFileComponent).FilePath
                WriteFileInDatabase(IO.Path.GetFileName(filePath), bytes)
            End If
        End Sub

        ''' <summary>
        ''' Pairs the project with the full list of internal-point resources so the same XML is
        ''' produced for the project archive and for the database.
        ''' </summary>
        Private Function CreateInternalPointsResourceWriter(currentProject As Project) As ResourceWriter
            Return New IPResourceWriter(currentProject, GetInternalPointsResources(currentProject))
        End Function

        ''' <summary>
        ''' Collects, in a fixed order, the resource kinds that count as internal points; the
        ''' ordering here is the order the writer receives them.
        ''' </summary>
        Private Function GetInternalPointsResources(currentProject As Project) As List(Of ResourceUsageInfo)
            Dim internalPointsResources As New List(Of ResourceUsageInfo)
            ' Value objects are gathered first; the second argument of GetResources is passed as
            ' True for some kinds and False for others, exactly as listed.
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPAnalogValueResource), True))
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPBinaryValueResource), True))
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPMultiStateValueResource), True))

            'Internal variable hardware inputs
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(Of BacnetIPHardwareInputResource)(False).Where(Function(res) res.SignalInterpretation.Value <> BacnetIPInputSignalInterpretation.Thermistor))

            'Internal variable hardware outputs
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(Of BacnetIPHardwareOutputResource)(False).Where(Function(res) res.SignalType.Value <> BacnetIPOutputSignalType.ToggleOnOffImpulse))

            'BMODULE objects
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPLightAndSunblindModuleInputResource), False))
            ' The light and sunblind outputs sit next to the module inputs above, keeping the
            ' module objects together.
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPLightOutputResource), False))
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPSunblindOutputObjectResource), False))

            'rMultiSensor
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPMultiSensorObjectResource), False))

            'PID Block
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPPidResource), False))

            'Smartvue Channel
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPSmartVueObjectResource), False))

            'VAV Actuator
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPVavActuatorCommandResource), True))
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPVavActuatorPositionResource), True))
            internalPointsResources.AddRange(currentProject.ResourceManager.GetResources(GetType(BacnetIPVavDiffPressureResource), True))

            ' Extensions append their own internal-point resources after all built-in ones.
            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                internalPointsResources.AddRange(extension.GetInternalPointsResources(currentProject))
            Next

            Return internalPointsResources
        End Function

        ''' <summary>
        ''' Reference information is kept in the root device's database, so nothing is saved when
        ''' the root has no database file service.
        ''' </summary>
        Protected Overrides Sub SaveToolboxReferences(ByVal project As Project)
            'Saving project reference information in database
            Dim dbFileService As IDatabaseFileService = Device.GetRoot().GetService(Of IDatabaseFileService)()

            If dbFileService IsNot Nothing Then
                MyBase.SaveToolboxReferences(project)
            End If
        End Sub

        ''' <summary>
        ''' Always returns a document: the stored reference file when it exists and parses,
        ''' otherwise a new document whose root element is named after the reference file.
        ''' </summary>
        Public Overrides Function GetReferencesXmlDocument() As Xml.XmlDocument
            Dim refFileDoc As Xml.XmlDocument = Nothing
            Try
                Dim dbFileService As IDatabaseFileService = Device.GetRoot().GetService(Of IDatabaseFileService)()

                If dbFileService IsNot Nothing AndAlso dbFileService.FileExists(Device.GetRoot(), ReferenceInformationFileName) Then
                    refFileDoc = New Xml.XmlDocument
                    ' Decoded as UTF-16 to match SaveReferenceInformationDocument, which encodes
                    ' with Encoding.Unicode.
                    refFileDoc.LoadXml(Encoding.Unicode.GetString(dbFileService.ReadFile(Device.GetRoot(), ReferenceInformationFileName)))
                End If
            Catch ex As Exception
            End Try

            ' Any failure while reading or parsing above was swallowed, leaving refFileDoc Nothing
            ' and landing here.
            If refFileDoc Is Nothing Then
                refFileDoc = New Xml.XmlDocument
                refFileDoc.AppendChild(refFileDoc.CreateElement(ReferenceInformationFileName))
            End If
            Return refFileDoc
        End Function

        ''' <summary>
        ''' Each referenced extension is stored on the root device under its valid extension name,
        ''' the same key GetReferenceFileData reads back.
        ''' </summary>
        Protected Overrides Sub SaveReferenceFile(ByVal reference As ExtensionReference)
            Dim dbFileService As IDatabaseFileService = Device.GetRoot().GetService(Of IDatabaseFileService)()

            If dbFileService IsNot Nothing Then
                dbFileService.WriteFile(Device.GetRoot, reference.GetValidExtensionName(), reference.Data)
            End If
        End Sub

        ''' <summary>
        ''' Only the InnerXml is written, so an XML declaration, if any, is not stored.
        ''' </summary>
        Protected Overrides Sub SaveReferenceInformationDocument(ByVal referenceDocument As Xml.XmlDocument)
            Dim dbFileService As IDatabaseFileService = Device.GetRoot().GetService(Of IDatabaseFileService)()

            If dbFileService IsNot Nothing Then
                dbFileService.WriteFile(Device.GetRoot, ReferenceInformationFileName, Encoding.Unicode.GetBytes(referenceDocument.InnerXml))
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when the root has no database file service; otherwise the read is not
        ''' guarded, so errors from the service reach the caller.
        ''' </summary>
        Public Overrides Function GetReferenceFileData(reference As ExtensionReferenceBase) As Byte()
            Dim dbFileService As IDatabaseFileService = Device.GetRoot().GetService(Of IDatabaseFileService)()

            If dbFileService Is Nothing Then
                Return Nothing
            End If

            Return dbFileService.ReadFile(Device.GetRoot(), reference.GetValidExtensionName())
        End Function

        ''' <summary>
        ''' Same rules as ReadProjectDataFromDatabase: the root device itself writes nothing, and
        ''' the target path is "{unique identifier}/{filePath}".
        ''' </summary>
        Private Sub WriteFileInDatabase(ByVal filePath As String, ByVal data As Byte())
            Dim dbInfoService As IDatabaseInformationService = Device.GetService(Of IDatabaseInformationService)()
            Dim fileService As IFileService = Device.GetRoot.GetService(Of IFileService)()

            If Device IsNot Device.GetRoot() AndAlso dbInfoService IsNot Nothing AndAlso fileService IsNot Nothing Then
                Dim fileURL As String = String.Format("{0}/{1}", dbInfoService.UniqueIdentifier, filePath)
                fileService.WriteFile(fileURL, data)
            End If
        End Sub

        ''' <summary>
        ''' Writes to the controller's own file service; the root device may write whenever it has
        ''' that service, but any other device must also be online.
        ''' </summary>
        Private Sub WriteFileInDevice(ByVal filePath As String, ByVal data As Byte())
            Dim fileService As IFileService = Device.GetService(Of IFileService)()
            Dim canWriteFileInDevice As Boolean = fileService IsNot Nothing

            If Device IsNot Device.GetRoot() Then
                canWriteFileInDevice = canWriteFileInDevice AndAlso DeviceIsOnline
            End If

            If canWriteFileInDevice Then
                fileService.WriteFile(filePath, data)
            End If
        End Sub

        ''' <summary>
        ''' The toolbox reads the embedded resource inside its constructor, before the Using block
        ''' disposes the stream, and extension toolboxes are merged in before it is returned.
        ''' </summary>
        Public Overrides Function GetDefaultToolbox() As Toolboxes.Toolbox
            Using toolboxStream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl.Model.IPDefaultToolbox.xml")
                Dim defaultToolbox As New Toolboxes.Toolbox(toolboxStream)
                MyBase.MergeToolboxWithExtensions(defaultToolbox)
                Return defaultToolbox
            End Using
        End Function

        ''' <summary>
        ''' Returns an open stream over the embedded resource; the caller owns and must dispose it.
        ''' </summary>
        Protected Overrides Function GetPlatformSpecificBlockReplaceXml() As IO.Stream
            Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl.Model.IPBlockReplace.xml")
        End Function

        ''' <summary>
        ''' After the base aliases, maps the two limit-enable paths to their short property names
        ''' for each of the six resource types listed, so both names resolve to the same property.
        ''' </summary>
        Public Overrides Sub InitializeVariableNameResolver(ByVal variableNameResolver As ObjectTypePropertyNameAliasCollection)
            MyBase.InitializeVariableNameResolver(variableNameResolver)

            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPAnalogValueResource), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPAnalogValueResource), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")

            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPHardwareInputResource), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPHardwareInputResource), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")

            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPHardwareOutputResource), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPHardwareOutputResource), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")

            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPSunblindOutputObjectResource), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPSunblindOutputObjectResource), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")

            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPSmartVueObjectResource), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPSmartVueObjectResource), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")

            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPMultiSensorObjectResource), "Alarm/LimitEnable/LowLimit", "LowlimitEnable")
            variableNameResolver.AddObjectTypePropertyNameAlias(GetType(BacnetIPMultiSensorObjectResource), "Alarm/LimitEnable/HighLimit", "HighlimitEnable")
        End Sub

        ''' <summary>
        ''' Internal variables, internal timers and persistent values, including their subclasses,
        ''' are always flagged not modifiable on top of whatever the base allows.
        ''' </summary>
        Public Overrides Function GetResourceMode(ByVal resourceType As Type) As ResourceMode
            Dim baseResource = MyBase.GetResourceMode(resourceType)

            If GetType(InternalVariableResource).IsAssignableFrom(resourceType) Then
                Return baseResource Or ResourceMode.NotModifiable
            ElseIf GetType(InternalTimerResource).IsAssignableFrom(resourceType) Then
                Return baseResource Or ResourceMode.NotModifiable
            ElseIf GetType(PersistentValueResource).IsAssignableFrom(resourceType) Then
                Return baseResource Or ResourceMode.NotModifiable
            Else
                Return baseResource
            End If
        End Function

        ''' <summary>
        ''' Uses the template component named by the type's configuration-info attribute; types
        ''' without that attribute, or whose component is absent from the template, use the base
        ''' minimum.
        ''' </summary>
        Public Overrides Function GetResourceMinimumIndex(resourceType As System.Type) As Integer
            If Not resourceType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
                Return MyBase.GetResourceMinimumIndex(resourceType)
            End If

            ' The attribute lookup includes inherited attributes, and only the first one found is
            ' used.
            Dim gfxInfoAttribute As ResourceConfigurationInfoAttribute = DirectCast(resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
            Dim component As DeviceTemplateComponent = DeviceTemplate.GetComponent(gfxInfoAttribute.ComponentName)

            If component Is Nothing Then
                Return MyBase.GetResourceMinimumIndex(resourceType)
            Else
                Return component.MinimumIndex
            End If
        End Function

        ''' <summary>
        ''' Cases are tested top to bottom and the first true one wins, so the exact-type checks for
        ''' PID analog values, persistent values, timers, variables and pre-configuration holders
        ''' apply before the IP-resource check.
        ''' </summary>
        Public Overrides Function GetMaximumNumberOfResource(ByVal resourceType As Type) As Integer
            Select Case True
                ' PID analog values are never limited; they come from AnalogValue instances beyond
                ' the normal analog-value range, as decided in
                ' GetResourceTypeFromObjectIdentifier.
                Case resourceType Is GetType(BacnetIPPidAnalogValueResource)
                    Return Integer.MaxValue
                Case resourceType Is GetType(PersistentValueResource)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity("PersistentStorage")
                Case resourceType Is GetType(InternalTimerResource)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity("InternalTimer")
                Case resourceType Is GetType(InternalVariableResource)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity("InternalVariable")
                Case resourceType Is GetType(PreConfigurationHolderResource)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity("PreConfigurationHolder")
                ' Any type that is not a subclass of IPResource and not one of the types above is
                ' not available on this platform.
                Case Not resourceType.IsSubclassOf(GetType(IPResource))
                    Return 0
                ' A fixed quantity declared on the type wins over the template's component
                ' maximum.
                Case resourceType.IsDefined(GetType(FixedResourceQuantityAttribute), True)
                    Return DirectCast(resourceType.GetCustomAttributes(GetType(FixedResourceQuantityAttribute), True)(0), FixedResourceQuantityAttribute).Quantity
                Case resourceType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True)
                    Dim gfxInfoAttribute As ResourceConfigurationInfoAttribute = DirectCast(resourceType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
                    Return m_DeviceTemplate.GetComponentMaximumQuantity(gfxInfoAttribute.ComponentName)
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Extensions are asked first and the first non-Nothing answer is used; otherwise the
        ''' BACnet object type and instance number choose a built-in type, and either result passes
        ''' through the inherited-type surrogate resolution.
        ''' </summary>
        Public Overridable Function GetResourceTypeFromObjectIdentifier(identifier As ObjectIdentifier) As Type
            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                Dim rType = extension.GetResourceTypeFromObjectIdentifier(identifier)
                If rType IsNot Nothing Then
                    Return ResolveInheritedTypeSurrogate(Me, rType)
                End If
            Next

            Dim t As Type

            ' Instance ranges below work on the zero-based index (InstanceId minus 1).
            Select Case identifier.ObjectType
                Case ObjectType.AnalogInput, ObjectType.BinaryInput, ObjectType.MultiStateInput
                    'Default resource type for hardware inputs
                    t = GetType(BacnetIPHardwareInputResource)

                    'BMODULE inputs
                    If identifier.InstanceId - 1 >= 8000 Then
                        ' Example for inputs: InstanceId 8001 gives index 8000 and a module input;
                        ' 7001 gives a multi-sensor object; 5001 gives a SmartVue object; 4000
                        ' stays a hardware input.
                        t = GetType(BacnetIPLightAndSunblindModuleInputResource)
                        'rMultiSensor
                    ElseIf identifier.InstanceId - 1 >= 7000 Then
                        t = GetType(BacnetIPMultiSensorObjectResource)
                        'Smartvue Channel
                    ElseIf identifier.InstanceId - 1 >= 5000 Then
                        t = GetType(BacnetIPSmartVueObjectResource)
                    End If

                    'VAV
                    If (SupportsRequirement("VAV")) Then
                        ' The VAV check runs after the range checks, so instances 105 and 106
                        ' become VAV resources whenever the VAV requirement is supported.
                        Select Case identifier.InstanceId
                            Case 105 : t = GetType(BacnetIPVavDiffPressureResource)
                            Case 106 : t = GetType(BacnetIPVavActuatorPositionResource)
                        End Select
                    End If

                Case ObjectType.AnalogOutput, ObjectType.BinaryOutput, ObjectType.MultiStateOutput
                    'Default resource type for hardware outputs
                    t = GetType(BacnetIPHardwareOutputResource)

                    'BMODULE outputs
                    If identifier.InstanceId - 1 >= 8000 Then
                        ' Example for outputs at index 8000 and above: InstanceId 8031 gives index
                        ' 8030, remainder 30, a sunblind output; 8021 gives remainder 20, a light
                        ' output; 8011 gives remainder 10 and stays a hardware output.
                        If (identifier.InstanceId - 1) Mod 100 >= 30 Then
                            t = GetType(BacnetIPSunblindOutputObjectResource)
                        ElseIf (identifier.InstanceId - 1) Mod 100 >= 20 Then
                            t = GetType(BacnetIPLightOutputResource)
                        End If
                    End If

                    'VAV
                    If (SupportsRequirement("VAV")) Then
                        Select Case identifier.InstanceId
                            Case 107 : t = GetType(BacnetIPVavActuatorCommandResource)
                        End Select
                    End If

                Case ObjectType.AnalogValue
                    t = GetType(BacnetIPAnalogValueResource)

                    ' Example: if the analog-value maximum index is 99, InstanceId 100 (index 99)
                    ' is an analog value and InstanceId 101 (index 100) is a PID analog value.
                    If identifier.InstanceId - 1 > GetResourceMaximumIndex(GetType(BacnetIPAnalogValueResource)) Then
                        t = GetType(BacnetIPPidAnalogValueResource)
                    End If

                Case ObjectType.BinaryValue
                    t = GetType(BacnetIPBinaryValueResource)

                Case ObjectType.MultiStateValue
                    t = GetType(BacnetIPMultiStateValueResource)

                Case ObjectType.Loop
                    t = GetType(BacnetIPPidResource)

                Case ObjectType.Calendar
                    t = GetType(BacnetIPCalendarResource)

                Case ObjectType.Schedule
                    t = GetType(BacnetIPScheduleResource)

                Case ObjectType.Device
                    t = GetType(BacnetIPDeviceResource)

                Case ObjectType.NotificationClass
                    t = GetType(BacnetIPNotificationClassResource)

                Case ObjectType.TrendLog
                    t = GetType(BacnetIPTrendLogResource)
                Case Else
                    t = Nothing
            End Select

            ' Unknown object types leave t Nothing, which is passed to the surrogate resolution as
            ' it is.
            Return ResolveInheritedTypeSurrogate(Me, t)
        End Function
        ''' <summary>
        ''' Maps an identifier to the resource at its index, or Nothing when the type is unknown,
        ''' the index is out of range, the type is unsupported, or the resource does not exist and
        ''' autoCreate is False.
        ''' </summary>
        Public Function GetResourceFromObjectIdentifier(ByVal resourceManager As ResourceManager, ByVal identifier As ObjectIdentifier, ByVal autoCreate As Boolean) As IPResource
            Dim resourceType As Type = GetResourceTypeFromObjectIdentifier(identifier)
            If resourceType Is Nothing Then
                Return Nothing
            End If

            Dim minIndex As Integer = resourceManager.Project.DevicePlatform.GetResourceMinimumIndex(resourceType)
            Dim maxIndex As Integer = resourceManager.Project.DevicePlatform.GetResourceMaximumIndex(resourceType)
            ' BACnet instances are one-based and resource indexes zero-based; example: InstanceId
            ' 1 is resource index 0.
            Dim instanceIndex As Integer = identifier.InstanceId - 1

            ' The limits come from the project's own device platform, which may differ from this
            ' instance.
            If instanceIndex < minIndex OrElse instanceIndex > maxIndex Then
                Return Nothing
            End If

            If Not IsResourceSupported(resourceType) Then
                Return Nothing
            End If

            ' The final argument is passed as True here, as in the other index lookups of this
            ' class.
            Dim res As IPResource = resourceManager.GetResourceInfo(resourceType, instanceIndex, True)

            ' With autoCreate, a missing resource is created inactive at that index rather than
            ' left absent.
            If autoCreate AndAlso res Is Nothing Then
                res = resourceManager.CreateInactiveResource(resourceType, instanceIndex)
            End If

            Return res
        End Function

        ''' <summary>
        ''' Both the base check and, when present, the type's platform attribute must accept this
        ''' platform's runtime type; a subclass platform is therefore checked under its own type.
        ''' </summary>
        Public Overrides Function IsResourceSupported(resourceType As System.Type) As Boolean
            If Not MyBase.IsResourceSupported(resourceType) Then
                Return False
            End If

            If resourceType.IsDefined(GetType(PlatformResourceAttribute), True) Then
                Return DirectCast(resourceType.GetCustomAttributes(GetType(PlatformResourceAttribute), True)(0), PlatformResourceAttribute).IsSupported(Me.GetType())
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Internal variables are treated as already configured when the helper numbers new
        ''' resources.
        ''' </summary>
        Public Overrides Function CreateAutoIncrementHelper(project As Project) As AutoIncrementHelper
            Dim helper As New AdvancedAutoIncrementHelper(project)
            helper.PresumedConfiguredResourceTypes.Add(GetType(InternalVariableResource))
            Return helper
        End Function

        ''' <summary>
        ''' Serializes the resource's current state to XML; AssignResourceConfigurationData reads
        ''' this form back.
        ''' </summary>
        Public Overridable Function GetResourceConfigurationData(res As AdvancedConfigurableResource) As IResourceConfigurationData
            Return New XmlResourceConfigurationData(ObjectXmlHelper.WriteToXml(res))
        End Function

        ''' <summary>
        ''' The data argument is checked for null and XML type only; the device entries are written
        ''' from the resource itself by the file-entry writer.
        ''' </summary>
        Public Overridable Sub WriteResourceConfigurationDataToDevice(res As AdvancedConfigurableResource, data As IResourceConfigurationData)
            If data Is Nothing Then
                Throw New ArgumentNullException("data", "Argument cannot be null.")
            End If

            If Not TypeOf data Is IXmlResourceConfigurationData Then
                Throw New ArgumentException(String.Format("Incompatible data type. Expected: {0}, Actual: {1}.", GetType(IXmlResourceConfigurationData).Name, data.GetType.Name))
            End If

            Dim fileEntryWriter As New IPDeviceFileEntryWriter(Me)
            fileEntryWriter.WriteEntries(res)
        End Sub

        ''' <summary>
        ''' Reads the resource's configuration file from the controller; returns Nothing when the
        ''' resource is not an IP resource, has no device file path, or the device has no file
        ''' service.
        ''' </summary>
        Public Overridable Function GetResourceConfigurationDataFromDevice(res As AdvancedConfigurableResource) As IResourceConfigurationData
            Dim discoveryResult As Boolean = False
            Dim deviceFilePath As String = String.Empty
            Dim ipRes As IPResource = TryCast(res, IPResource)
            If ipRes IsNot Nothing Then
                ' The third argument receives a discovery result that this method does not use
                ' further.
                deviceFilePath = IPResource.GetResourceDeviceFilePath(Me, ipRes, discoveryResult)
            End If

            If String.IsNullOrEmpty(deviceFilePath) Then
                Return Nothing
            End If

            Dim fileService = Device.GetService(Of IFileService)
            If fileService Is Nothing Then
                Return Nothing
            End If

            Try
                Return New XmlResourceConfigurationData(Encoding.UTF8.GetString(fileService.ReadFile(deviceFilePath)))
            Catch ex As IO.FileNotFoundException
                ' A missing file becomes empty XML data, which AssignResourceConfigurationData
                ' treats as nothing to apply.
                Return New XmlResourceConfigurationData(String.Empty)
            End Try
        End Function

        ''' <summary>
        ''' Applies XML configuration to the resource and optionally saves it; empty XML leaves the
        ''' resource unchanged and skips the save.
        ''' </summary>
        Public Overridable Sub AssignResourceConfigurationData(res As AdvancedConfigurableResource, data As IResourceConfigurationData, saveAfter As Boolean)
            Dim configurationData As IXmlResourceConfigurationData = TryCast(data, IXmlResourceConfigurationData)
            If configurationData Is Nothing Then
                Throw New ArgumentException(String.Format("Incompatible data type. Expected: {0}, Actual: {1}.", GetType(IXmlResourceConfigurationData).Name, data.GetType.Name))
            End If

            If Not String.IsNullOrEmpty(configurationData.XmlData) Then
                ObjectXmlHelper.ReadFromXml(res, configurationData.XmlData)
                If saveAfter Then
                    res.Save()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Uses the runtime type of the usage info together with its index.
        ''' </summary>
        Public Function CanCreateResourceDeviceFile(resource As ResourceUsageInfo) As Boolean
            Return CanCreateResourceDeviceFile(resource.GetType, resource.Index)
        End Function

        ''' <summary>
        ''' Any extension can veto; after that, the template component for the type can forbid
        ''' creation; with neither objecting the answer is True.
        ''' </summary>
        Public Function CanCreateResourceDeviceFile(resourceType As System.Type, index As Integer) As Boolean
            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                If extension.CanCreateResourceDeviceFile(resourceType, index) = False Then
                    Return False
                End If
            Next

            Dim component As DeviceFileComponent = IPDeviceFileEntryWriter.GetDeviceFileComponentFromObject(Me, resourceType)
            If component IsNot Nothing AndAlso component.CanCreateFile = False Then
                Return False
            End If

            Return True
        End Function

        Public Function CanDeleteResourceDeviceFile(resource As ResourceUsageInfo) As Boolean
            Return CanDeleteResourceDeviceFile(resource.GetType, resource.Index)
        End Function

        ''' <summary>
        ''' Mirrors CanCreateResourceDeviceFile but for deletion: any extension veto or a component
        ''' that forbids deletion gives False.
        ''' </summary>
        Public Function CanDeleteResourceDeviceFile(resourceType As System.Type, index As Integer) As Boolean
            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                If extension.CanDeleteResourceDeviceFile(resourceType, index) = False Then
                    Return False
                End If
            Next

            Dim component As DeviceFileComponent = IPDeviceFileEntryWriter.GetDeviceFileComponentFromObject(Me, resourceType)
            If component IsNot Nothing AndAlso component.CanDeleteFile = False Then
                Return False
            End If

            Return True
        End Function

#Region "ISupportedRequirements Implementation"
        ''' <summary>
        ''' A requirement is met when it is empty, in the static list (compared lower-case), or
        ''' listed by the template's requirements component (compared case-insensitively).
        ''' </summary>
        Public Overrides Function SupportsRequirement(ByVal requirementName As String) As Boolean
            ' Null or empty names always count as supported, so shapes without a requirement are
            ' never rejected.
            If String.IsNullOrEmpty(requirementName) Then
                Return True
            End If

            ' Example: "IP.BACnet" lower-cases to "ip.bacnet" and matches a static entry.
            If m_StaticSupportedRequirements.Contains(requirementName.ToLower) Then
                Return True
            End If

            ' The component is looked up by type rather than by name; a template without it
            ' supports only the static requirements.
            Dim ReqComponent = DirectCast(m_DeviceTemplate.GetComponent(GetType(RequirementsComponent)), RequirementsComponent)

            If ReqComponent IsNot Nothing Then
                For Each requirement In ReqComponent.Requirements
                    If (String.Equals(requirement, requirementName, StringComparison.InvariantCultureIgnoreCase)) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function
#End Region

#End Region

#Region "Device Detection"

        ''' <summary>
        ''' Accepts only dynamic devices; among those, a device with no reported model id is
        ''' accepted and a device with a model id is accepted only if a template exists for that
        ''' model.
        ''' </summary>
        Friend Shared Function IsDeviceSupported(ByVal device As Network.Data.IDevice) As Boolean
            If Not TypeOf device Is Network.Data.DynamicDevice Then
                Return False
            End If

            Dim modelType As String = String.Empty

            Dim dbInfoService As IDatabaseDeviceInformationService = DirectCast(device.GetService(Of IDatabaseDeviceInformationService), IDatabaseDeviceInformationService)
            If dbInfoService IsNot Nothing Then
                modelType = dbInfoService.ModelId
            Else
                Dim infoService As IDeviceInformationService = DirectCast(device.GetService(Of IDeviceInformationService), IDeviceInformationService)
                If infoService IsNot Nothing Then
                    modelType = infoService.ModelId
                End If
            End If

            ' No model id yet counts as supported; the platform will then use the default
            ' template.
            If String.IsNullOrEmpty(modelType) Then
                Return True
            End If

            ' Unlike the platform constructor, unknown model types are rejected here rather than
            ' falling back to the default template.
            If IPDeviceTemplateManager.Instance.GetTemplateForModelType(modelType) IsNot Nothing Then
                Return True
            End If

            Return False
        End Function

        Public Shared Function GetDeviceTemplateManager() As IPDeviceTemplateManager
            Return IPDeviceTemplateManager.Instance
        End Function

        ''' <summary>
        ''' Stores the template's model type as the device's model id, then asks the REST database
        ''' information service, if present, to refresh its services so they match the new model.
        ''' </summary>
        Public Shared Sub ChangeDeviceTemplate(ByVal device As Network.Data.IDevice, ByVal deviceTemplate As DeviceTemplate)
            ChangeDeviceModelId(device, deviceTemplate.ModelType)
            Dim restDatabaseInfoSvc = device.GetService(Of RestDatabaseDeviceInformationService)
            If restDatabaseInfoSvc IsNot Nothing Then
                restDatabaseInfoSvc.RefreshServices()
            End If
        End Sub
#End Region

#Region "Compiler"

        ''' <summary>
        ''' Built-in pre-build tasks are added in this fixed order, then each extension receives the
        ''' compiler with all of them already in the list.
        ''' </summary>
        Public Overrides Function CreateCompiler() As IProjectCompiler
            Dim compiler As New IPProjectCodeCompiler(Me)
            compiler.PreBuildTasks.Add(New Compilation.Tasks.ShapeRequirementsBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Tasks.PersistenceCheckBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.IP.Tasks.IPSmartVueBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Tasks.ConfigurationValidationBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.Tasks.ResourceReferencesBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.IP.Tasks.IPNameSpacesCheckBuildTask(Me))
            compiler.PreBuildTasks.Add(New Compilation.IP.Tasks.IPDuplicateObjectNameCheckBuildTask(Me))

            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                extension.OnCompilerCreated(compiler)
            Next

            Return compiler
        End Function

        ''' <summary>
        ''' Devices with a file service get the file-based debugger; others get the plain IP
        ''' debugger.
        ''' </summary>
        Public Overrides Function CreateDebugger() As GplDebugger
            If Device.GetService(Of Braretix.Network.Data.Services.IFileService)() IsNot Nothing Then
                Return New Braretix.Gpl.Model.Debug.IP.IPFileDebugger(Me, 1, SynchronizingObject)
            Else
                Return New Braretix.Gpl.Model.Debug.IP.IPDebugger(Me, SynchronizingObject)
            End If
        End Function

        Public Overrides Function CreateOutputSender() As OutputSender
            Dim ipOutputSender As New IPOutputSender
            AddOutputSenderTasks(ipOutputSender)
            Return ipOutputSender
        End Function

        ''' <summary>
        ''' Lets every extension add its own tasks to the output sender; CreateOutputSender calls it
        ''' right after construction.
        ''' </summary>
        Protected Sub AddOutputSenderTasks(sender As OutputSender)

            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                extension.AddOutputSenderTasks(sender)
            Next

        End Sub
#End Region

#Region "Synchronization"
        ''' <summary>
        ''' The second constructor argument is passed as Nothing.
        ''' </summary>
        Public Overrides Function CreateSynchronizationManager() As Configuration.SynchronizationManager
            Return New Configuration.IP.Synchronization.IPSynchronizationManager(Me, Nothing)
        End Function

        ''' <summary>
        ''' Lets every extension register its synchronization tasks with the manager.
        ''' </summary>
        Public Sub InitializeSynchronizationTasks(manager As Configuration.SynchronizationManager)
            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                extension.InitializeSynchronizationTasks(manager)
            Next
        End Sub
#End Region

        ''' <summary>
        ''' Unlike DeviceIsOnline, refreshes synchronously and counts only the Responsive state as
        ''' online; it assumes the device has a BACnet service.
        ''' </summary>
        Public Overrides Function IsDeviceCurrentlyOnline() As Boolean
            Device.GetService(Of IBacnetService).RefreshState()
            Return Device.GetService(Of IBacnetService).State = DeviceStatus.Responsive
        End Function

        ''' <summary>
        ''' Considers the device ready when the program code on the controller has the same CRC32 as
        ''' the compiled bytecode; devices without a file service are always ready.
        ''' </summary>
        Public Overrides Function IsDeviceReadyToDebug(ByVal compiler As IProjectCompiler) As Boolean
            If Device.GetService(Of IFileService) Is Nothing Then
                Return True
            End If

            Dim variableList As New Dictionary(Of DeviceFileComponentFormatParameter, String)
            variableList.Add(DeviceFileComponentFormatParameter.RootId, CInt(ProjectResolutionMode.Root))
            ' and with the program object's instance, as the sent program's path is (IPProgramOutput).
            variableList.Add(DeviceFileComponentFormatParameter.ProgramInstance, CStr(Configuration.IP.Synchronization.IPConfigurationAnalyzer.ProgramObjectInstanceId))

            ' The code file path comes from the template's "ProgramCode" component with the
            ' root-id and program-instance placeholders filled in.
            Dim codeFilePath As String = DeviceFileComponent.FormatParameters(DirectCast(DeviceTemplate.GetComponent("ProgramCode"), DeviceFileComponent).FilePath, variableList)

            ' The compiler output must be an IPOutput; its bytecode is what would be sent to the
            ' controller.
            Dim compiledData As Byte() = (DirectCast(compiler.Output, IPOutput)).ByteCode

            Dim existingData As Byte()

            ' A missing code file is compared as empty data, so it matches only compiled data with
            ' the same CRC as an empty array.
            Try
                existingData = Device.GetService(Of IFileService).ReadFile(codeFilePath)
            Catch ex As IO.FileNotFoundException
                existingData = New Byte() {}
            End Try

            Dim compiledCrc As UInt32
            Dim existingCrc As UInt32


            ' Both hashes come from one CRC32 instance, then each 4-byte hash is turned into an
            ' unsigned integer for comparison.
            Using crcAlgo As New CRC32
                Dim compiledDataCrcBytes As Byte() = crcAlgo.ComputeHash(compiledData)
                Dim existingDataCrcBytes As Byte() = crcAlgo.ComputeHash(existingData)

                compiledCrc = BinaryConverter.ToUInt32(compiledDataCrcBytes)
                existingCrc = BinaryConverter.ToUInt32(existingDataCrcBytes)
            End Using

            Return existingCrc = compiledCrc
        End Function


#Region "Device Status Info"
        ''' <summary>
        ''' Falls back to version 1.0 when the device has no information service.
        ''' </summary>
        Protected Overrides Function ReadVersionFromDevice() As Version
            Dim deviceInfoSvc As IDeviceInformationService = Device.GetService(Of IDeviceInformationService)

            If deviceInfoSvc Is Nothing Then
                Return New Version(1, 0)
            Else
                Return deviceInfoSvc.SoftwareVersion
            End If
        End Function
#End Region

#Region "Internal Variable Value Holder Implementation"
        ''' <summary>
        ''' Builds an 11-byte request (VB array bound 10), with a fixed first byte, the index in
        ''' little-endian order from offset 1 and byte 6 cleared, sends it as private data with code
        ''' 6, and reads a little-endian single from offset 7 of the reply.
        ''' </summary>
        Protected Overridable Function GetInternalVariablePresentValue(index As Integer) As Single
            Dim data As Byte() = New Byte(10) {}
            data(0) = &H30
            BinaryConverter.PutBytes(index, data, 1, Endianness.LittleEndian)
            data(6) = 0
            data = Device.GetService(Of IBacnetService).SendPrivateData(6, data)

            Return BinaryConverter.ToSingle(data, 7, Endianness.LittleEndian)
        End Function
        ''' <summary>
        ''' The interface member delegates to the overridable method so subclasses can change how
        ''' the value is read.
        ''' </summary>
        Private Function GetInternalVariablePresentValueSafe(index As Integer) As Single Implements IInternalVariablesHolder.GetPresentValue
            Return GetInternalVariablePresentValue(index)
        End Function
#End Region

#Region "Project Save/Load"
        ''' <summary>
        ''' Starts from the controller's configurable resource list, drops entries this platform
        ''' cannot map to a type, and appends the project's logical tree resource when present.
        ''' </summary>
        Public Function GetDeviceResourceList(project As Project) As List(Of ResourceInfo)
            Dim res As List(Of ResourceInfo) = Device.GetService(Of IGfxService).GetConfigurableResourceList

            ' Entries whose object type resolves to Nothing for this platform are removed.
            res.RemoveAll(Function(info As ResourceInfo) info.GetObjectType(Me) Is Nothing)

            ' The logical tree resource is looked up at index 0.
            Dim treeResource As LogicalTreeResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(LogicalTreeResource), 0, True), LogicalTreeResource)
            If treeResource IsNot Nothing Then
                res.Add(treeResource.GetResourceInfo)
            End If

            Return res
        End Function

        ''' <summary>
        ''' Loads controller-specific data by default.
        ''' </summary>
        Public Overloads Overrides Function GetProjectFromServer() As Project
            Return GetProjectFromServer(True)
        End Function

        ''' <summary>
        ''' Prefers the project stored in the database and falls back to the project file on the
        ''' controller.
        ''' </summary>
        Public Overloads Function GetProjectFromServer(loadControllerSpecifiData As Boolean) As Project
            Dim loadedProject As Project = Nothing

            Dim projectData As Byte() = ReadProjectDataFromDatabase()

            If projectData IsNot Nothing Then
                loadedProject = ReadProjectFromData(projectData)
            End If

            If loadedProject Is Nothing Then

                ' The controller's project is read inside an implicit-resolution context that
                ' applies only while the project is parsed.
                Using New ProjectResolutionContextInjectionScope(New ProjectResolutionContext(ProjectResolutionMode.ImplictResolution))
                    projectData = ReadProjectDataFromDevice()
                    loadedProject = ReadProjectFromData(projectData)
                End Using
            End If

            ' The applicator is constructed with the loaded project and not kept here.
            If loadControllerSpecifiData Then
                Dim dataApplicator As New DelayedControllerSpecificDataApplicator(loadedProject)
            End If
            Return loadedProject
        End Function

        ''' <summary>
        ''' After the base save, pushes controller-specific data when the device is online and
        ''' supports the data store, then lets every extension save; the base method's result is
        ''' returned unchanged.
        ''' </summary>
        Public Overrides Function SaveProject(project As Project, returnProjectCopy As Boolean, savingProject As Boolean) As Project
            Dim newProject As Project = MyBase.SaveProject(project, returnProjectCopy, savingProject)

            If DeviceIsOnline AndAlso
                IPControllerSpecificDataStoreReadWriteHelper.IsControllerSpecificDataStoreSupported(Me) Then
                WriteProjectControllerSpecificDataToDevice(project)
            End If

            ' Extensions receive the project that was passed in, not the copy the base method may
            ' return.
            For Each extension In GetPlatformExtensions().OfType(Of IPPlatformExtension)()
                extension.SaveProject(project)
            Next

            Return newProject
        End Function

        ''' <summary>
        ''' True only when both the project and the controller hold specific data and the
        ''' controller's store belongs to the same project identifier.
        ''' </summary>
        Private Function CanApplyControllerSpecificDataToProject(currentProject As Project) As Boolean Implements ISupportsProjectControllerSpecificData.CanApplyControllerSpecificDataToProject
            Dim projectDataStore As New IPControllerSpecificDataStore(currentProject.Identifier)
            IPControllerSpecificDataHelper.GatherProjectControllerSpecificData(currentProject, projectDataStore)

            ' Checks the project side first, so the controller is not read when the project has
            ' nothing to apply.
            If projectDataStore.IsEmpty OrElse Not projectDataStore.ContainsSpecificData Then
                Return False
            End If

            ' Passing False returns the controller's store as read, even when empty.
            Dim deviceDataStore As IPControllerSpecificDataStore = GetControllerSpecificDataStore(currentProject, False)
            Return Not deviceDataStore.IsEmpty AndAlso String.Equals(deviceDataStore.ProjectIdentifier, currentProject.Identifier) AndAlso deviceDataStore.ContainsSpecificData
        End Function

        Public Sub ApplyControllerSpecificDataToProject(project As Project) Implements ISupportsProjectControllerSpecificData.ApplyControllerSpecificDataToProject
            IPControllerSpecificDataHelper.ApplyControllerSpecificDataToProject(project, GetControllerSpecificDataStore(project, True))
        End Sub

        ''' <summary>
        ''' Reads the store from the controller; with createIfEmpty and no specific data on the
        ''' controller, builds a store from the project and updates it from the controller's project
        ''' file instead.
        ''' </summary>
        Protected Overridable Function GetControllerSpecificDataStore(project As Project, createIfEmpty As Boolean) As IPControllerSpecificDataStore
            Dim deviceDataStore As New IPControllerSpecificDataStore()
            Dim reader As New IPControllerSpecificDataStoreReader(deviceDataStore)
            reader.ReadFromDevice(Me)

            If createIfEmpty Then
                If deviceDataStore.IsEmpty OrElse Not deviceDataStore.ContainsSpecificData Then
                    ' If the controller's project file cannot be read, the empty store read from
                    ' the controller is returned.
                    Dim deviceProject As Project = GetProjectForControllerSpecificDataStore()
                    If deviceProject IsNot Nothing Then
                        ' The controller's project is bound to this platform before its data is
                        ' used to update the store.
                        deviceProject.SetDevicePlatform(Me)
                        Dim projectDataStore As New IPControllerSpecificDataStore(project.Identifier)
                        IPControllerSpecificDataHelper.GatherProjectControllerSpecificData(project, projectDataStore)
                        IPControllerSpecificDataHelper.UpdateControllerSpecificDataStoreFromProject(projectDataStore, deviceProject)
                        Return projectDataStore
                    End If
                End If
            End If

            Return deviceDataStore
        End Function

        ''' <summary>
        ''' Returns the project read from the controller's project file, or Nothing on any failure;
        ''' a missing file leaves projectData Nothing before parsing is attempted.
        ''' </summary>
        Protected Overridable Function GetProjectForControllerSpecificDataStore() As Project
            Dim projectData As Byte() = Nothing
            Dim fileService As IFileService = Device.GetService(Of IFileService)()

            If fileService IsNot Nothing AndAlso DeviceIsOnline Then
                Try
                    projectData = fileService.ReadFile(GetProjectDeviceFilePath())
                Catch ex As IO.FileNotFoundException
                End Try
            End If

            Dim deviceProject As Project = Nothing
            ' All parsing errors are swallowed so callers only need to check for Nothing.
            Try
                Using New ProjectResolutionContextInjectionScope(New ProjectResolutionContext(ProjectResolutionMode.ImplictResolution))
                    deviceProject = ReadProjectFromData(projectData)
                End Using
            Catch ex As Exception
            End Try

            Return deviceProject
        End Function

        ''' <summary>
        ''' Gathers the project's controller-specific data and writes it through the project's own
        ''' device platform, not necessarily this instance.
        ''' </summary>
        Public Overridable Sub WriteProjectControllerSpecificDataToDevice(project As Project) Implements ISupportsProjectControllerSpecificData.WriteProjectControllerSpecificDataToDevice
            Dim dataStore As New IPControllerSpecificDataStore(project.Identifier)
            IPControllerSpecificDataHelper.GatherProjectControllerSpecificData(project, dataStore)
            IPControllerSpecificDataHelper.WriteControllerSpecificDataToDevice(dataStore, project.DevicePlatform)
        End Sub

        ''' <summary>
        ''' Registers an ownership relation from remote devices to network values, then adds the
        ''' analysis handlers in a fixed order after the base handlers.
        ''' </summary>
        Protected Overrides Sub RegisterReferenceAnalysisHandlers(ByVal analyzer As ReferenceAnalyzer)
            MyBase.RegisterReferenceAnalysisHandlers(analyzer)

            ManageableRelationHelper.RegisterManageableOwnershipRelation(GetType(BacnetIPRemoteDeviceResource), {GetType(BacnetIPNetworkValueResource)})

            analyzer.RegisterAnalysisHandler(New IPSmartVueReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPAssociationRelationReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPNetworkValueReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPNotificationClassReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPEmailAccountResourceReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPEnvysionDataTreeAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPLiveVariableReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPModbusRS485NetworkResourceReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New IPBinaryValueReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New CommonIResourceReferrerReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New CommonILimitedResourceReferenceAnalysisHandler({GetType(IPSmartVueModuleResource)}))
            analyzer.RegisterAnalysisHandler(New CommonVariableReferenceAnalysisHandler())
        End Sub
#End Region

        ''' <summary>
        ''' Runs the base validation, then extra checks that throw when renumbering hardware outputs
        ''' breaks a floating output's output pair or moves floating outputs between IO modules.
        ''' </summary>
        Public Overrides Sub ValidateResourcesRenumbering(renumberingInfo As Configuration.ResourceRenumberInfoColllection)
            ' An empty renumbering returns at once, before the base validation runs.
            If renumberingInfo.Count = 0 Then
                Exit Sub
            End If

            MyBase.ValidateResourcesRenumbering(renumberingInfo)

            If renumberingInfo.ContainsType(GetType(BacnetIPHardwareOutputResource)) Then
                Dim hardwareOutputs As List(Of ResourceUsageInfo) = renumberingInfo.GetResources(GetType(BacnetIPHardwareOutputResource))

                Dim resManager As ResourceManager = renumberingInfo(0).Resource.ResourceManager

                ' The pair check runs only if at least one renumbered hardware output is of the
                ' floating signal type.
                If hardwareOutputs.Where(Function(res) DirectCast(res, BacnetIPHardwareOutputResource).SignalType.Value = BacnetIPOutputSignalType.Floating).FirstOrDefault() IsNot Nothing Then
                    Dim indexMap As Dictionary(Of Integer, Integer) = renumberingInfo.GetResourceIndexesMapping(GetType(BacnetIPHardwareOutputResource))
                    Dim existingFloatingOutputs As List(Of ResourceUsageInfo) = resManager.GetResources(GetType(BacnetIPFloatingOutputResource), True)
                    For Each floatingOutput As BacnetIPFloatingOutputResource In existingFloatingOutputs
                        If indexMap.ContainsKey(floatingOutput.OpenOutput.Value) OrElse indexMap.ContainsKey(floatingOutput.CloseOutput.Value) Then
                            ' Example: with mapping 3 to 5, a floating output using open 3 and
                            ' close 4 is validated as the pair (5, 4); indexes not in the map keep
                            ' their values.
                            Dim openOutputIndex As Integer = If(indexMap.ContainsKey(floatingOutput.OpenOutput.Value), indexMap(floatingOutput.OpenOutput.Value), floatingOutput.OpenOutput.Value)
                            Dim closeOutputIndex As Integer = If(indexMap.ContainsKey(floatingOutput.CloseOutput.Value), indexMap(floatingOutput.CloseOutput.Value), floatingOutput.CloseOutput.Value)
                            floatingOutput.ValidateOutputIndexPair(openOutputIndex, closeOutputIndex)
                        End If
                    Next
                End If
            End If

            ' Each mapping entry pairs a floating output's current index with its new index; both
            ' floating outputs must belong to the same IO module.
            If renumberingInfo.ContainsType(GetType(BacnetIPFloatingOutputResource)) Then
                Dim indexMap As Dictionary(Of Integer, Integer) = renumberingInfo.GetResourceIndexesMapping(GetType(BacnetIPFloatingOutputResource))
                Dim resManager As ResourceManager = renumberingInfo(0).Resource.ResourceManager
                For Each entry In indexMap
                    Dim floatingOutput1 As ResourceUsageInfo = resManager.GetResourceInfo(GetType(BacnetIPFloatingOutputResource), entry.Key, True)
                    Dim floatingOutput2 As ResourceUsageInfo = resManager.GetResourceInfo(GetType(BacnetIPFloatingOutputResource), entry.Value, True)
                    ' Modules are compared by reference, using the first IO-module relation on
                    ' each floating output.
                    If floatingOutput1.GetRelationsAsTarget(GetType(BacnetIPIOModuleResource)).FirstOrDefault().FromResource IsNot floatingOutput2.GetRelationsAsTarget(GetType(BacnetIPIOModuleResource)).FirstOrDefault().FromResource Then
                        Throw New Exception(String.Format("The floating outputs cannot be swapped if they are not in the same IO module."))
                    End If
                Next
            End If
        End Sub

#Region "Timers"

        ''' <summary>
        ''' Converts the value to each block's own unit and posts it; ValidateTimerBlocksValue
        ''' should run first, because values beyond the UInt32 range would make the conversion fail
        ''' here.
        ''' </summary>
        Public Sub SetTimerBlocksValue(blocks As List(Of Block), value As Double, timeBase As BacnetIPTimerBaseTime?)
            For Each timerBlock As Block In blocks
                Dim blockWithNewValue As UInt32 = CUInt(ConvertToTimerBlockBaseValue(timerBlock, value, timeBase))
                SetTimerBlockValue(timerBlock, blockWithNewValue)
            Next
        End Sub

        ''' <summary>
        ''' Builds the REST path for BACnet timers and internal timers and returns False for any
        ''' other block.
        ''' </summary>
        Private Function TryGetTimerUrl(block As ILimitedResource, ByRef timerUrl As String) As Boolean

            ' Timer paths use one-based numbers; example: an internal timer at index 4 maps to
            ' "engine/resources/timers/internal-timer/5".
            Dim resourceBaseIndex As Integer = block.IndexProperty.Index + 1
            Dim timerBlockType As String

            Select Case True
                Case TypeOf block Is BacnetIPTimer
                    timerBlockType = "timer"
                Case TypeOf block Is InternalTimer
                    timerBlockType = "internal-timer"
                Case Else
                    Return False
            End Select

            timerUrl = String.Format("engine/resources/timers/{0}/{1}", timerBlockType, resourceBaseIndex)
            Return True

        End Function

        ''' <summary>
        ''' Posts the new value to the timer's REST path with API version 1; blocks that are not
        ''' timers are ignored.
        ''' </summary>
        Protected Overridable Sub SetTimerBlockValue(block As ILimitedResource, value As UInt32)

            Dim timerUrl As String = String.Empty

            If Not TryGetTimerUrl(block, timerUrl) Then
                Return
            End If

            Dim restRequest As New GenericXmlBodyPostRequest
            restRequest.ApiVersions = {1}
            restRequest.ResourcePath = timerUrl
            restRequest.BodyXml = String.Format("<Timer><Value>{0}</Value></Timer>", value)

            Device.GetService(Of Network.Data.Rest.Services.IRestCommunicationService).SendRequest(restRequest)

        End Sub

        ''' <summary>
        ''' Returns the time base shared by a collection of blocks, or a single block's time base;
        ''' anything else gives Nothing.
        ''' </summary>
        Public Function GetDefaultTimeBase(obj As Object) As BacnetIPTimerBaseTime?

            ' The collection test comes first, and only the Block items in the collection are
            ' considered.
            If TypeOf obj Is IEnumerable Then

                Return GetTimeBaseFromBlocks(DirectCast(obj, IEnumerable).OfType(Of Block))

            ElseIf TypeOf obj Is Block Then

                Return GetTimeBaseFromBlock(DirectCast(obj, Block))

            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' BACnet timers use their resource's time base, composite blocks with a TimeBase property
        ''' map that value, and every other block, internal timers included, is taken as seconds.
        ''' </summary>
        Private Function GetTimeBaseFromBlock(timerBlock As Block) As BacnetIPTimerBaseTime

            Select Case True
                Case TypeOf timerBlock Is BacnetIPTimer

                    Return DirectCast(DirectCast(timerBlock, BacnetIPTimer).IndexProperty.Resource, BacnetIPTimerResource).TimeBase.Value

                Case TypeOf timerBlock Is CompositeBlock AndAlso timerBlock.Properties.Contains("TimeBase")

                    Dim blockTimeBase As TimeBase = CType(DirectCast(timerBlock.Properties("TimeBase"), Shapes.IntegerProperty).Value, TimeBase)

                    Return MapTimeBaseToBacnetIPTimerBaseTime(blockTimeBase)

                Case Else

                    'Default value. No property to determine it's value
                    Return BacnetIPTimerBaseTime.Seconds

            End Select

        End Function

        ''' <summary>
        ''' Returns the time base when every block agrees, and Nothing for an empty collection or
        ''' any disagreement; example: Minutes and Minutes give Minutes, Minutes and Hours give
        ''' Nothing.
        ''' </summary>
        Private Function GetTimeBaseFromBlocks(blocks As IEnumerable(Of Block)) As BacnetIPTimerBaseTime?

            Dim commonTimeBase As BacnetIPTimerBaseTime? = Nothing

            For Each timerBlock In blocks

                Dim timerTimeBase As BacnetIPTimerBaseTime? = GetTimeBaseFromBlock(timerBlock)

                If Not commonTimeBase.HasValue Then

                    commonTimeBase = timerTimeBase
                    Continue For

                ElseIf commonTimeBase.Value <> timerTimeBase.Value Then

                    Return Nothing

                End If
            Next

            Return commonTimeBase

        End Function

        ''' <summary>
        ''' Only seconds, minutes and hours are mapped; any other shape time base throws.
        ''' </summary>
        Private Function MapTimeBaseToBacnetIPTimerBaseTime(shapeTimeBase As TimeBase) As BacnetIPTimerBaseTime
            Select Case shapeTimeBase
                Case TimeBase.Second
                    Return BacnetIPTimerBaseTime.Seconds
                Case TimeBase.Minute
                    Return BacnetIPTimerBaseTime.Minutes
                Case TimeBase.Hour
                    Return BacnetIPTimerBaseTime.Hours
                Case Else
                    Throw New ArgumentException($"{shapeTimeBase} is not a unknown Blocks.TimeBase enum", "timeBase")
            End Select
        End Function

        ''' <summary>
        ''' Gives the number of seconds per unit; Nothing and Seconds both give 1.
        ''' </summary>
        Public Function GetBaseTimeFactor(timerTimeBase As BacnetIPTimerBaseTime?) As Integer
            If timerTimeBase.HasValue Then
                Select Case timerTimeBase.Value
                    Case BacnetIPTimerBaseTime.Minutes
                        Return 60
                    Case BacnetIPTimerBaseTime.Hours
                        Return 3600
                    Case BacnetIPTimerBaseTime.Days
                        Return 86400
                End Select
            End If

            'Seconds
            Return 1
        End Function

        ''' <summary>
        ''' Converts a value in the given time base into the block's own unit and rounds down;
        ''' blocks other than the two timer kinds are only rounded down.
        ''' </summary>
        Private Function ConvertToTimerBlockBaseValue(timerBlock As Block, value As Double, timeBase As BacnetIPTimerBaseTime?) As Double

            Dim blockValue = value

            Select Case True
                Case TypeOf timerBlock Is InternalTimer
                    ' Internal timers count seconds; example: 2 with Hours becomes 7200.
                    blockValue = value * GetBaseTimeFactor(timeBase)
                Case TypeOf timerBlock Is BacnetIPTimer
                    Dim timerTimeBase = DirectCast(DirectCast(timerBlock, BacnetIPTimer).IndexProperty.Resource, BacnetIPTimerResource).TimeBase.Value
                    ' Example: 2 with Hours for a timer counting minutes gives 2 × 3600 / 60 =
                    ' 120; 1.5 Minutes for a timer counting hours gives 90 / 3600 = 0.025, which
                    ' rounds down to 0.
                    blockValue = value * GetBaseTimeFactor(timeBase) / GetBaseTimeFactor(timerTimeBase)
            End Select

            Return Math.Floor(blockValue)
        End Function

        ''' <summary>
        ''' Rejects negative values, then converts for each block and rejects any result above the
        ''' UInt32 maximum, naming the block's own time base in the message.
        ''' </summary>
        Public Sub ValidateTimerBlocksValue(blocks As List(Of Block), value As Double, timeBase As BacnetIPTimerBaseTime?)
            If value < 0 Then
                Throw New Exception("Value cannot be less than zero")
            End If

            For Each timerBlock As Block In blocks

                Dim blockValue As Double = ConvertToTimerBlockBaseValue(timerBlock, value, timeBase)

                If blockValue > UInt32.MaxValue Then
                    Throw New Exception($"Value cannot exceed {UInt32.MaxValue} {GetTimeBaseFromBlock(timerBlock).ToString().ToLower()}")
                End If

            Next

        End Sub

#End Region

#Region "GetOverriddenResources"

        ' Get the resources that are currently overridden
        Public Overrides Function GetOverriddenResources(resourceManager As ResourceManager) As List(Of ResourceUsageInfo)
            ' Asks the controller's REST interface for the overridden BACnet objects as XML and
            ' maps each entry to an existing resource.
            Dim requestString As String = "protocols/bacnet/local/objects/overrides?encode=xml"

            Dim restService As Network.Data.Rest.Services.IRestCommunicationService = Me.Device.GetService(Of Network.Data.Rest.Services.IRestCommunicationService)
            Dim request As New GenericGetRequest With {.ResourcePath = requestString, .ApiVersions = {1}}
            Dim result As RestSharp.IRestResponse = restService.SendRequest(request)
            Dim overriddenResources As New List(Of ResourceUsageInfo)

            Dim xmldoc As New Xml.XmlDocument
            xmldoc.LoadXml(result.Content)

            ' Every Override element anywhere in the reply is considered; entries that cannot be
            ' parsed are skipped.
            For Each resourceNode As Xml.XmlNode In xmldoc.SelectNodes("//Override")
                Dim identifier As Network.Data.Bacnet.ObjectIdentifier = Nothing
                If Me.TryGetObjectIdentifier(resourceNode, identifier) Then
                    ' With autoCreate False, objects without an existing resource, out of range or
                    ' unsupported are left out of the result.
                    Dim overriddenResource As ResourceUsageInfo = Me.GetResourceFromObjectIdentifier(resourceManager, identifier, False)

                    If overriddenResource IsNot Nothing Then
                        overriddenResources.Add(overriddenResource)
                    End If
                End If

            Next

            Return overriddenResources
        End Function

        ''' <summary>
        ''' Reads the instance number and object type from child elements; returns False when either
        ''' is missing or does not parse, or when building the identifier throws.
        ''' </summary>
        Private Function TryGetObjectIdentifier(xmlNode As Xml.XmlNode, ByRef identifier As Network.Data.Bacnet.ObjectIdentifier) As Boolean
            Dim xmlChildNode As Xml.XmlNode = xmlNode.SelectSingleNode("InstanceNumber")

            Dim instanceNumber As Integer

            If xmlChildNode Is Nothing OrElse Not Integer.TryParse(xmlChildNode.InnerText, instanceNumber) Then
                Return False
            End If

            xmlChildNode = xmlNode.SelectSingleNode("ObjectType")

            Dim parsedObjectType As ObjectType

            ' Object type names are matched case-insensitively against the enum.
            If xmlChildNode Is Nothing OrElse Not [Enum].TryParse(Of ObjectType)(xmlChildNode.InnerText, True, parsedObjectType) Then
                Return False
            End If

            ' Errors from the identifier constructor are turned into a False result instead of
            ' propagating.
            Try
                identifier = New Network.Data.Bacnet.ObjectIdentifier(parsedObjectType, instanceNumber)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

#End Region

    End Class
End Namespace
