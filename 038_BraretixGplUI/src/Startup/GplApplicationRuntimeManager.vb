' Starts the application and sets up its runtime around a single shared instance of this runtime
' manager. The shared constructor creates that instance and registers a direct-connection handler
' for each server type the ODM info lists. The instance constructor loads the user settings and,
' if the user config file is corrupt, backs it up and restarts the process. When the base class
' starts the application, the overrides here rebuild a sandbox XML DRF catalog by running an
' external builder process, then register platforms, project migrations and plugin starters. On
' stop, the user settings are saved.
Imports Braretix.Gpl.Model
Imports Braretix.Plugin
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Runtime.ErrorManager
Imports Braretix.Shared.Runtime.ResourceManager
Imports Braretix.Gpl.UI.Forms
Imports System.Configuration
Imports Braretix.Gpl.UI.Logging
Imports Braretix.Network.Data.Lon.Drf
Imports System.IO
Imports Braretix.Network.Data.Lon
Imports System.Text
Imports NLog

Namespace Startup
    Public Class GplApplicationRuntimeManager
        Inherits ApplicationRuntimeManager

#Region "Member Variables"

        ''' <summary>
        ''' Timeout in milliseconds (30 seconds) for the external catalog builder; past it the
        ''' process is killed and the refresh counts as failed.
        ''' </summary>
        Private Const XmlDrfBuilderExecutionTimeout As Integer = 30000
        ''' <summary>
        ''' Assigned once by the shared constructor, which the runtime runs before any shared member
        ''' is used, so Main always sees it set.
        ''' </summary>
        Private Shared m_Instance As GplApplicationRuntimeManager
#End Region
#Region "Properties"

        Public Shared ReadOnly Property Instance As GplApplicationRuntimeManager
            Get
                ' Returns the instance the shared constructor created; its settings and
                ' config-file handling have already run by then.
                Return m_Instance
            End Get
        End Property

        ''' <summary>
        ''' Set through its backing field in the constructor and used only when saving settings at
        ''' shutdown fails.
        ''' </summary>
        Private Property Logger As Logger

        Protected Overrides ReadOnly Property DisplayMessageDuringStartup As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SupportsDirectConnection As Boolean
            Get
                Try
                    ' The ODM value is text: "True" or "False" in any letter case parses, and
                    ' anything else, including Nothing, throws and gives False.
                    Return Boolean.Parse(Gpl.Info.Odm.OdmInfo.SupportsDirectConnection)

                Catch
                    Return False
                End Try
            End Get
        End Property

        Public Overrides ReadOnly Property ReleaseMode As ReleaseMode
            Get
                Return Braretix.Plugin.ReleaseMode.Gfx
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
                If String.IsNullOrEmpty(Gpl.Info.Odm.OdmInfo.ConnectToServerHelpFileName) Then
                    Return Nothing
                Else
                    ' A relative help file name is resolved against the executable's folder; an
                    ' empty name means no help file is offered.
                    Return Path.Combine(Application.StartupPath, Gpl.Info.Odm.OdmInfo.ConnectToServerHelpFileName)
                End If
            End Get
        End Property
        Public Overrides ReadOnly Property ServerConnectionHelpFileTopicId As Integer
            Get
                Return 16
            End Get
        End Property
        Public Overrides ReadOnly Property AutoConnectAtStartup As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property ShowSplashScreen As Boolean
            Get
                Try
                    ' Same parsing rule as SupportsDirectConnection: any value Boolean.Parse
                    ' rejects turns the splash screen off.
                    Return Boolean.Parse(Gpl.Info.Odm.OdmInfo.ShowSplashScreen)
                Catch
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Gets the sandbox runtime XML catalog directory.
        ''' </summary>
        ''' <value>The sandbox runtime XML catalog directory.</value>
        Public ReadOnly Property SandboxRuntimeXmlCatalogDirectory As String
            Get
                ' Builds <CommonApplicationData>\<CompanyName>\<ApplicationName>\Catalog, so the
                ' folder depends on the names SetOdmInformation assigns. With company "A" and
                ' application "B", it is ...\A\B\Catalog.
                Return Path.Combine(
                    Path.Combine(
                        Path.Combine(
                            Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            ApplicationInformation.CompanyName),
                        ApplicationInformation.ApplicationName),
                    "Catalog")
            End Get
        End Property

#End Region
#Region "Entry Point"
        <STAThread>
        Public Shared Sub Main(args As String())
            ' Reading Instance triggers the shared constructor first, and the base class then runs
            ' the whole startup. STAThread is needed for the WinForms UI.
            Instance.StartApplication()
        End Sub
#End Region
#Region "Constructors"
        Shared Sub New()
            ' disable the Message box if there is a an exception
            ErrorManager.UseNLog = True
            ' Creating the instance here runs the settings load and config recovery before Main
            ' does any work.
            m_Instance = New GplApplicationRuntimeManager()

            ' Each server type is checked on its own, so any combination of the four handlers can
            ' be registered. None are registered when direct connection is unsupported.
            If m_Instance.SupportsDirectConnection Then
                If m_Instance.IsServerSupported("bacnet") Then
                    DirectConnectionManager.RegisterConnectionHandlerType(GetType(BacnetAXConnectionHandler))
                End If

                If m_Instance.IsServerSupported("lonax") Then
                    DirectConnectionManager.RegisterConnectionHandlerType(GetType(LonAXConnectionHandler))
                End If

                If m_Instance.IsServerSupported("lns") Then
                    DirectConnectionManager.RegisterConnectionHandlerType(GetType(LnsConnectionHandler))
                End If

                If m_Instance.IsServerSupported("rest") Then
                    DirectConnectionManager.RegisterConnectionHandlerType(GetType(RestConnectionHandler))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates the first instance of the application runtime manager.
        ''' </summary>
        Private Sub New()
            ' The logger is fetched before the settings load, so it exists even when that load
            ' fails.
            _Logger = LogManager.GetLogger(LoggerNameProvider.GplApplication)

            Try
                ' Reading My.Settings loads the user config, and a corrupt file surfaces here as
                ' ConfigurationErrorsException.
                ConfigureSettings()
            Catch ex As ConfigurationErrorsException
                ' Kept for the generic message shown when reopening the config does not fail
                ' again.
                Dim exceptionParam As ConfigurationErrorsException = ex
                Try
                    ' Reopening the per-user config reproduces the error in a form that carries
                    ' the offending file name. If it now succeeds, only the generic message below
                    ' is shown.
                    ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)

                Catch configEx As ConfigurationErrorsException
                    ' A missing or empty file name skips the backup and goes straight to the
                    ' manual-repair message.
                    If File.Exists(configEx.Filename) Then
                        Try
                            ' The restart happens only when the file was moved aside. A False
                            ' result or any exception falls through to the manual-repair message.
                            If BackupCorruptConfigFile(configEx.Filename) Then
                                MessageBox.Show(
                                    $"{configEx.Message}{Environment.NewLine}{Environment.NewLine}The corrupt config file is backed up as '{Path.GetFileName(configEx.Filename) & ".bad"}' and the application will restart now.",
                                    "User.Config")
                                ' The new process starts with the config file moved aside and
                                ' falls back to default settings. Environment.Exit ends this
                                ' process so that only the new one runs.
                                Application.Restart()
                                Environment.Exit(0)
                            End If
                        Catch ex2 As Exception
                        End Try
                    End If

                    ' The file name is appended as ":" plus the name only when it is non-empty and
                    ' not already in the message text.
                    MessageBox.Show(
                        $"{configEx.Message}{If(String.IsNullOrEmpty(configEx.Filename) OrElse configEx.Message.Contains(configEx.Filename), "", ":" + configEx.Filename)}{Environment.NewLine}{Environment.NewLine}The config file may be corrupt. If so, replace or delete the file and re-run the application.",
                        "User.Config")
                    ' Leaves the constructor so the generic message below is not shown as well.
                    Exit Sub
                End Try

                MessageBox.Show($"Failed to run Gfx application and the error is : {exceptionParam.Message}", "User.Config")
            End Try
        End Sub

#End Region
#Region "Private Methods"
        ''' <summary>
        ''' For some reason, entries have been added to the user configuration file with read only file attributes and these files can't be deleted.
        ''' </summary>
        ''' <param name="filename">Complete file name of the file to be backed up.</param>
        ''' <returns>true if the file was successfully backed up.</returns>
        Private Function BackupCorruptConfigFile(filename As String) As Boolean
            ' Any earlier .bad copy is removed first, because File.Move throws when the
            ' destination already exists.
            Try
                If File.Exists(filename & ".bad") Then
                    File.Delete(filename & ".bad")
                End If
            Catch ex As Exception
                ' When the delete fails, for example on a read-only file, its attributes are reset
                ' to Normal and the delete is retried. Failures are ignored here, and the move
                ' below then fails and returns False.
                If File.Exists(filename & ".bad") Then
                    Try
                        Dim attributes As FileAttributes = FileAttributes.Normal
                        File.SetAttributes(filename & ".bad", attributes)
                        File.Delete(filename & ".bad")
                    Catch ae As Exception

                    End Try
                End If
            End Try

            Try
                If File.Exists(filename) Then
                    ' A move failure returns False. If the file has already disappeared, True is
                    ' returned without moving anything.
                    File.Move(filename, filename & ".bad")
                End If
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        Private Sub ConfigureSettings()
            ' Copies persisted user settings into GeneralSettings. This first access to
            ' My.Settings is where a corrupt user config throws.
            GeneralSettings.NumberOfUndoLevels = My.Settings.NumberUndoLevels
            GeneralSettings.RenameNetworkVariable = My.Settings.RenameNetworkVariable
            GeneralSettings.AddPrefixToNetWorkVariable = My.Settings.AddNetWorkVariablePrefix
            GeneralSettings.DrawingSheetPageSize = My.Settings.DrawingSheetPageSize
            GeneralSettings.DrawingSheetPageSizeOption = CType(My.Settings.DrawingSheetPageSizeOption, PageSizeOptions)

            Network.Data.Units.UnitsManager.UnitsSource = Network.Data.Units.UnitsFileSource.CustomPath
            ' Engineering units come from Config\EngineeringUnits.xml under the executable's
            ' folder instead of the library's default source.
            Network.Data.Units.UnitsManager.UnitsFileCustomPath = Path.Combine(Path.Combine(Application.StartupPath, "Config"), "EngineeringUnits.xml")

        End Sub

        Private Sub InitializeDrfCatalogs()
            ' The shipped catalog is Config\Catalog, used as XML only. The sandbox folder must
            ' exist before the builder writes to it. The refresh runs before the folder is added,
            ' so the catalog sees the new files. A failed refresh is only logged, and whatever the
            ' sandbox already holds is still added.
            DrfManager.XmlDrfDirectory = Path.Combine(Path.Combine(Application.StartupPath, "Config"), "Catalog")
            'NO LDRF LOADING
            DrfManager.CatalogSource = DrfCatalogSourceType.XmlOnly

            ' Create the sandbox catalog directory, if it doesn't exist
            If Not Directory.Exists(Me.SandboxRuntimeXmlCatalogDirectory) Then
                ' CreateDirectory also creates any missing parent folders under
                ' CommonApplicationData.
                Directory.CreateDirectory(Me.SandboxRuntimeXmlCatalogDirectory)
            End If

            ' Refresh the sandbox catalog 
            RefreshSandboxRuntimeXmlCatalog()

            ' Add the sandbox runtime XML catalog directory as it may contain newer files
            DrfManager.AddFoldersToCatalog(DrfCatalogSourceType.XmlOnly, Me.SandboxRuntimeXmlCatalogDirectory)

        End Sub

        ''' <summary>
        ''' Refreshes the sandbox runtime XML catalog from of the XML design directory if XML drf catalog is used.
        ''' </summary>
        Private Sub RefreshSandboxRuntimeXmlCatalog()
            Try

                ' Collects the builder's standard output so a non-zero exit can report it.
                Dim output As New StringBuilder()

                Using builderProcess As New Process
                    builderProcess.StartInfo = New ProcessStartInfo()
                    builderProcess.StartInfo.FileName = Path.Combine(Application.StartupPath, "Braretix.Gpl.XmlDrfBuilder.exe")
                    builderProcess.StartInfo.Arguments = BuildXmlDrfBuilderArguments()
                    builderProcess.StartInfo.RedirectStandardOutput = False

                    ' Shell execution must be off for output redirection and a hidden, windowless
                    ' start to take effect.
                    builderProcess.StartInfo.UseShellExecute = False
                    builderProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    builderProcess.StartInfo.CreateNoWindow = True
                    builderProcess.StartInfo.RedirectStandardOutput = True

                    ' Runs on a worker thread for each output line. At end of stream, e.Data is
                    ' Nothing and only a line break is appended.
                    AddHandler builderProcess.OutputDataReceived, Sub(sender, e) output.AppendLine(e.Data)

                    ' Launch the process. This executable is set by the DrfFileManager to be the only instance that operates on an archive file
                    builderProcess.Start()
                    ' Asynchronous reading must start after Start. Without it, the handler never
                    ' fires and the output pipe is never drained.
                    builderProcess.BeginOutputReadLine()

                    ' The timed wait returns True once the process has exited. The second, untimed
                    ' wait returns after the asynchronous output events have been delivered.
                    If builderProcess.WaitForExit(XmlDrfBuilderExecutionTimeout) Then

                        ' Make sure that all the output was received
                        builderProcess.WaitForExit()
                    Else

                        ' When not terminating in a reasonable time, the process gets killed
                        builderProcess.Kill()
                        ' Thrown after the kill and caught below, so startup goes on without a
                        ' refreshed sandbox catalog.
                        Throw New Exception("Execution of Braretix.Gpl.XmlDrfBuilder.exe took too long to terminate by its own. Therefore it has been killed!")
                    End If

                    ' A non-zero exit code counts as failure, and the collected output goes into
                    ' the logged message.
                    If builderProcess.ExitCode <> 0 Then
                        Throw New Exception("Execution of Braretix.Gpl.XmlDrfBuilder.exe failed with the folowing output:" & vbCrLf & vbCrLf & output.ToString())
                    End If
                End Using
            Catch ex As Exception
                ' Every failure, from start-up of the process to a bad exit code, is logged under
                ' the XmlDrfBuilder logger and not rethrown.
                LogManager.GetLogger(LoggerNameProvider.XmlDrfBuilder).Error(ex.Message, ex)
            End Try
        End Sub

        Private Function BuildXmlDrfBuilderArguments() As String
            ' With sandbox S, one LDRF folder F and one type file of scope 3 and program id P, the
            ' result is: generate -CA -FA "-dest:S" "-src:F" -xset:3_P (with a trailing space).
            Dim result As New StringBuilder()

            result.Append("generate ")
            result.Append("-CA ")  ' always remove the catalog file before generating (due to the -FA option)
            result.Append("-FA ")
            ' The whole switch is quoted so a path with spaces stays one argument.
            result.AppendFormat("""-dest:{0}"" ", Me.SandboxRuntimeXmlCatalogDirectory)
            'ldrf as catalog
            If Not String.IsNullOrEmpty(DrfManager.LdrfCatalogFilePath) Then
                ' Source folders are added only when an LDRF catalog path is configured. Otherwise
                ' the builder gets only the destination and -xset switches.
                For Each ldrfCatalogFolder As String In LonWorksUtils.GetDrfFolders(DrfManager.LdrfCatalogFilePath)
                    result.AppendFormat("""-src:{0}"" ", ldrfCatalogFolder)
                Next
            End If

            ' Add the -xset parameters to force the conversion of LDRF files (convert regardless of their modification date)
            For Each drfTypeFile As TypeFile In DrfManager.GetAllFiles(Of TypeFile)(True)
                ' The "D" format writes the scope as a decimal number, and each entry ends with a
                ' space to separate it from the next.
                result.AppendFormat("-xset:{0}_{1} ", drfTypeFile.Scope.ToString("D"), drfTypeFile.ProgramId)
            Next

            Return result.ToString()
        End Function

        Protected Overrides Sub SetOdmInformation()
            ' These names also determine the SandboxRuntimeXmlCatalogDirectory path.
            ApplicationInformation.ApplicationName() = Info.Odm.OdmInfo.ProductName
            ApplicationInformation.CompanyName = Info.Odm.OdmInfo.CompanyName
            ApplicationInformation.ShortCompanyName = Info.Odm.OdmInfo.ShortCompanyName

        End Sub

        ''' <summary>
        ''' The list is split on semicolons, spaces and commas, with empty pieces dropped, and each
        ''' whole piece is compared ignoring case. "BACnet, rest" supports "bacnet" and "rest", but
        ''' "lon" does not match "lonax".
        ''' </summary>
        Protected Function IsServerSupported(serverName As String) As Boolean
            Dim supportedEnumeration As Boolean
            Dim supportServerTypes As String = Info.Odm.OdmInfo.SupportedServerTypes

            Dim parts As String() = supportServerTypes.Split(New String() {";", " ", ","}, StringSplitOptions.RemoveEmptyEntries)
            For Each part As String In parts
                If String.Equals(part, serverName, StringComparison.InvariantCultureIgnoreCase) Then
                    supportedEnumeration = True
                    Exit For
                End If
            Next

            Return supportedEnumeration
        End Function

        Protected Overrides Function CreateDisclaimerForm() As Form
            ' DirectCast requires the base class to return a DisclaimerWindow; any other form type
            ' throws InvalidCastException.
            Dim disclaimerForm As DisclaimerWindow = DirectCast(MyBase.CreateDisclaimerForm(), DisclaimerWindow)
            disclaimerForm.ApplicationName = Info.Odm.OdmInfo.ProductName
            disclaimerForm.CompanyLogo = Info.Odm.OdmInfo.CompanyLogo

            Return disclaimerForm
        End Function

        Protected Overrides Function CreateMainForm() As Form
            Return New Forms.Main()
        End Function

        Protected Overrides Sub OnStartingApplication()

            ' The DRF catalogs are set up before model parts and plugin starters are registered,
            ' so the builder run finishes first.
            InitializeDrfCatalogs()
            RegisterModelParts()
            ' register the LonWorks Starter
            PluginStartupManager.RegisterStarterType(GetType(GplLonPluginStarter))
            ' register the Bacnet starter
            PluginStartupManager.RegisterStarterType(GetType(GplBacnetPluginStarter))
            ' register the REST starter
            PluginStartupManager.RegisterStarterType(GetType(GplRestPluginStarter))
        End Sub

        ''' <summary>
        ''' The IP and IP2 platforms, and the project migrations, come from parts the model does not reference.
        ''' </summary>
        Private Sub RegisterModelParts()
            ' Registers both IP platform types and three project migration handlers with the
            ' model.
            Model.Platforms.PlatformManager.RegisterPlatform(GetType(Model.Platforms.IP.IPPlatform))
            Model.Platforms.PlatformManager.RegisterPlatform(GetType(Model.Platforms.IP2.IP2Platform))
            Project.RegisterProjectMigrationHandler(Me, GetType(ProjectMigration.Configuration.Bacnet.BacnetUnusedResourceCleanUpHandler))
            Project.RegisterProjectMigrationHandler(Me, GetType(ProjectMigration.Configuration.ShortStack.ShortStackUnusedResourceCleanUpHandler))
            Project.RegisterProjectMigrationHandler(Me, GetType(ProjectMigration.SmartVueSceneConfigurationResetHandler))
        End Sub

        Protected Overrides Sub OnStoppingApplication()
            Try
                ' A save failure is logged, not rethrown, so shutdown continues.
                My.Settings.Save()
            Catch ex As Exception

                Logger.Error("Error to save settings in OnStoppingApplication", ex)
            End Try
        End Sub

        Protected Overrides Function CreateSplashScreenForm() As Form
            ' The background image comes from the ODM info, which also decides through
            ' ShowSplashScreen whether this form is shown.
            Dim splashForm As New Win.Forms.SplashScreen()
            splashForm.BackgroundImage = Gpl.Info.Odm.OdmInfo.SplashScreen
            Return splashForm
        End Function
#End Region

    End Class

End Namespace
