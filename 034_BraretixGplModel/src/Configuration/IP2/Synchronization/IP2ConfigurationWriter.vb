Imports NLog
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Compilation.IP2
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms

Namespace Configuration.IP2.Synchronization

	''' <summary>
	''' Synchronizes the configuration and the program.
	''' </summary>
	Public Class IP2ConfigurationWriter

#Region "Construction"

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="platform">The DMS platform</param>
		''' <param name="project">The project</param>
		''' <remarks></remarks>
		Public Sub New(ByVal platform As IPPlatform, ByVal project As Project)
			' Passes no compilation output to the analyzer.
			Me.New(platform, project, Nothing)
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="platform">The DMS platform</param>
		''' <param name="project">The project</param>
		''' <param name="compilationOutput">The compilation output result</param>
		''' <remarks></remarks>
		Public Sub New(ByVal platform As IPPlatform, ByVal project As Project, ByVal compilationOutput As IP2Output)

			m_Analyzer = New IP2ConfigurationWriteAnalyzer(platform, project, compilationOutput)

		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Platform, Project and CompilationOutput all come from the analyzer, which holds this
		''' writer's state.
		''' </summary>
		Public ReadOnly Property Platform As IPPlatform
			Get
				Return m_Analyzer.Platform
			End Get
		End Property

		Public ReadOnly Property Project As Project
			Get
				Return m_Analyzer.Project
			End Get
		End Property

		''' <summary>
		'''  Compilation output
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		Public ReadOnly Property CompilationOutput As IP2Output
			Get
				Return m_Analyzer.CompilationOutput
			End Get
		End Property

		''' <summary>
		''' Indicates whether the compilation output is retrieved for comparison
		''' </summary>
		Public Property IncludeCompilationOutput As Boolean
			Get
				Return m_Analyzer.IncludeCompilationOutput
			End Get
			Set(ByVal value As Boolean)
				m_Analyzer.IncludeCompilationOutput = value
			End Set
		End Property

		''' <summary>
		''' Indicates whether the main processing block should be updated regardless whether it was modified or not since the last download to the device
		''' </summary>
		Public Property ForceOverwrite As Boolean
			Get
				Return m_Analyzer.ForceOverwrite
			End Get
			Set(ByVal value As Boolean)
				m_Analyzer.ForceOverwrite = value
			End Set
		End Property

#End Region

#Region "Configuration Methods"

		' The configuration analyzer.
		Private m_Analyzer As IP2ConfigurationWriteAnalyzer

		''' <summary>
		''' Analyzes the configuration to see which elements are to be sent for update.
		''' </summary>
		Public Sub AnalyzeConfiguration()

			m_Logger.Trace(String.Format("Starting device synchronization process on device {0}. ForceOverwrite={1}.", Platform.Device.Path, ForceOverwrite))

			m_Analyzer.AnalyzeConfiguration()

		End Sub

		''' <summary>
		''' Updates the device configuration
		''' </summary>
		Public Sub UpdateConfiguration()

			' delete the configurations whose resource does not have the mso have any more
			' do it before the update since no creation request has to be sent for the configurations to create
			DeleteResources()

			' set all configurations 
			UpdateResources()

			' update the IP2 measurement system resource on the device
			' it will handle the following cases :
			' - the device doesn't have any measurement system resource holding the current project lang. setting
			' - the device has a measurement system resource holding the current project lang. setting and no resource renumbering occured
			' - the device has a measurement system resource holding the current project lang. setting but different resources since a resource renumbering did occur for some resource (analog inputs or outputs...)
			' note that analyze and update configuration steps don't handle specifically renumbering since the renumbering info will overwrite the entire json file when updating the resource
			Dim synchronizer = New IP2MeasurementSystemSynchronizer(Platform, Project)
			' Reached only if deletions and updates returned without throwing. SendRequests raises
			' IP2ConfigurationException when any request fails.
			synchronizer.Synchronize(IP2MeasurementSystemSynchronizationDirection.ToDevice)

			' Renumbering info is cleared only after deletions, updates and the measurement system
			' synchronization have completed. If an earlier step throws, this call is skipped and
			' the info is kept.
			OnDeviceConfigurationUpdated()

		End Sub

		Private Sub OnDeviceConfigurationUpdated()

			' reset renumbering info
			Project.ResourceManager.ResourceRenumberMonitor.ResetRenumberingInfos()

		End Sub

		''' <summary>
		''' Sends configuration update requests to the DMS platform.
		''' </summary>
		Private Sub UpdateResources()

			' Do we have any configuration to send?
			If m_Analyzer.ConfigurationWriteRequests.Count = 0 Then
				' Returns before creating a request handler, so nothing is sent or timed when
				' there is nothing to update.
				Return
			End If

			m_Logger.Info(String.Format("Sending configuration updates...", m_Analyzer.ConfigurationWriteRequests.Count))

			Dim startTime = DateTime.Now

			' Send the requests to the DMS.
			Dim syncRequestHandler = New IP2ConfigurationRequestHandler(Platform)
			' If any request failed, this throws once all results are in. The timing below is then
			' not logged, and UpdateConfiguration stops here.
			Dim responses = syncRequestHandler.SendRequests(m_Analyzer.ConfigurationWriteRequests)

			Dim stopTime = DateTime.Now
			m_Logger.Info("Update took {0} sec.", stopTime.Subtract(startTime).TotalSeconds)

		End Sub

		''' <summary>
		''' Sends configuration deletion requests to the DMS platform
		''' </summary>
		Private Sub DeleteResources()

			' Do we have any configuration to send?
			If m_Analyzer.ConfigurationDeleteRequests.Count = 0 Then
				Return
			End If

			m_Logger.Info(String.Format("Deleting {0} unused configurations from the device.", m_Analyzer.ConfigurationDeleteRequests.Count))

			Dim startTime = DateTime.Now

			' Send the requests to the DMS.
			Dim syncRequestHandler = New IP2ConfigurationRequestHandler(Platform)
			' A failed deletion throws here and stops UpdateConfiguration before any update
			' request is sent.
			Dim responses = syncRequestHandler.SendRequests(m_Analyzer.ConfigurationDeleteRequests)

			Dim stopTime = DateTime.Now
			m_Logger.Info("Deletion took {0} sec.", stopTime.Subtract(startTime).TotalSeconds)
		End Sub

		''' <summary>
		''' Forces update of configuration elements of the specified types.
		''' </summary>
		''' <param name="value">The root config type.</param>
		Public Sub ForceResourceTypesOverwrite(ByVal value As Type)

			' Types accumulate in the analyzer. Nothing in this class removes them.
			m_Analyzer.ForceResourceTypesOverwrite.Add(value)

		End Sub

#End Region

#Region "Application Program Code Methods"

		''' <summary>
		''' Analyzes the program code to see which elements are to be sent for update.
		''' </summary>
		Public Sub AnalyzeProgramCode()

			m_Logger.Trace(String.Format("Starting device synchronization process on device {0}. ForceOverwrite={1}, IncludeCompilationOutput={2}.", Platform.Device.Path, ForceOverwrite, IncludeCompilationOutput))

			m_Analyzer.AnalyzeProgramCode()

		End Sub

		''' <summary>
		''' Updates the program code on the device
		''' </summary>
		Public Sub UpdateProgramCode()

			m_Logger.Trace(String.Format("Sending program...", m_Analyzer.ProgramWriteRequests.Count))

			' Send the requests to the DMS.
			Dim syncRequestHandler = New IP2ConfigurationRequestHandler(Platform)
			' Unlike the configuration steps, there is no empty check, so the handler is called
			' even when there are no program requests.
			Dim responses = syncRequestHandler.SendRequests(m_Analyzer.ProgramWriteRequests)

		End Sub

		''' <summary>
		''' Stops the program
		''' </summary>
		''' <remarks></remarks>
		Public Sub StopProgram()

			m_Logger.Info("Stopping the program...")

			' StopProgram and RestartProgram each build a new IP2Program with identical arguments.
			Try
				' stop the program
				Dim program = New IP2Program(1, Platform, Project, Nothing)
				program.Stop()

				m_Logger.Trace("Program successfully stopped")

			Catch ex As Exception
				' Logged at Trace level only. The bare Throw rethrows the original exception with
				' its stack trace, so the caller still sees the failed stop.
				m_Logger.Log(LogLevel.Trace, "An error occurred while stopping the program.", ex)
				Throw
			End Try

		End Sub

		''' <summary>
		''' Restarts the program
		''' </summary>
		''' <remarks></remarks>
		Public Sub RestartProgram()

			m_Logger.Info("Resuming program execution...")

			Try

				' restart the program
				Dim program = New IP2Program(1, Platform, Project, Nothing)
				program.Run()

				m_Logger.Trace("Program successfully restarted...")

			Catch ex As Exception
				' Logged at Trace level only, then rethrown unchanged so the caller sees the
				' failed restart.
				m_Logger.Log(LogLevel.Trace, "An error occurred while restarting the program.", ex)
				Throw
			End Try

		End Sub

#End Region

#Region "Private Fields"

		''' <summary>
		''' Same logger name as IP2ConfigurationRequestHandler.
		''' </summary>
		Private m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP2")

#End Region

	End Class

End Namespace
