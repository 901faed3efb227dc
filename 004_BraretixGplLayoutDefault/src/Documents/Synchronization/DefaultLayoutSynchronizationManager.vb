Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Properties

Namespace Documents.Synchronization
	Public Class DefaultLayoutSynchronizationManager
		Inherits SynchronizationManager

		Private Const DownloadConfigurationParameterPrefix As String = "DownloadConfiguration"
		Private Const DownloadConfigurationSchemeParameterPrefix As String = "DownloadConfigurationScheme"

		Private m_Document As DefaultLayoutDocument
		Private m_Logger As NLog.Logger = NLog.LogManager.GetLogger($"{Logging.LoggerNameProvider.Synchronization}.DefaultLayout")
		''' <summary>
		''' Filled only in the constructor. Schemes added afterwards get no parameter until a new
		''' manager is created.
		''' </summary>
		Private m_ParameterSchemes As New Dictionary(Of SynchronizationParameter, DefaultLayoutSynchronizationScheme)

		Public ReadOnly Property Document As DefaultLayoutDocument
			Get
				Return m_Document
			End Get
		End Property

		Public Overrides ReadOnly Property ManagesProjectCompilation As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property SupportsUploadOperations As Boolean
			Get
				' Upload operation is not yet supported for default layout platforms
				Return False
			End Get
		End Property

		Public ReadOnly Property Logger As NLog.Logger
			Get
				Return m_Logger
			End Get
		End Property

		Public Sub New(platform As Platform, document As DefaultLayoutDocument)
			MyBase.New(platform, Nothing)
			m_Document = document

			' Add a parameter per scheme
			Dim schemes As ObjectPropertyContainerCollection(Of DefaultLayoutSynchronizationScheme) = Me.Document.SynchronizationSchemeManager.SchemeContainer.Schemes.Value

			' Count converts to Boolean, so any non-zero count takes the per-scheme branch.
			If schemes.Count Then
				' Define a parameter for each synchronization scheme, if there are any
				For Each scheme In schemes
					' Names are the prefix plus the scheme's position, e.g. the third scheme
					' becomes DownloadConfigurationScheme2. Each scheme starts unchecked.
					Dim currentParameter = New SynchronizationParameter($"{DownloadConfigurationSchemeParameterPrefix}{schemes.IndexOf(scheme)}", scheme.Name.Value, False, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject) With {.Direction = SynchronizationDirection.DownloadToDevice}
					AddParameter(currentParameter)
					m_ParameterSchemes.Add(currentParameter, scheme)
				Next
			Else
				' Define a default parameter for the whole configuration
				Dim defaultConfigurationParameter = New SynchronizationParameter(DownloadConfigurationParameterPrefix, "Entire configuration", True, SynchronizationParameterOption.RequiresNetworkAccess Or SynchronizationParameterOption.RequiresSavingProject) With {.Direction = SynchronizationDirection.DownloadToDevice}
				AddParameter(defaultConfigurationParameter)
			End If
		End Sub

		''' <summary>
		''' Exactly one task is added: either the device update or the database save, never both.
		''' </summary>
		Public Overrides Sub InitializeTasks()
			' In case no download parameters are checked, we are still going to save the project to the database
			Dim hasDownloadParam As Boolean = False
			For Each param In DownloadConfigurationParameters
				If CType(param.Value, Boolean) Then
					hasDownloadParam = True
					Exit For
				End If
			Next
			If hasDownloadParam Then
				Tasks.Add(New SynchronizationTaskInfo("Update device configuration", AddressOf UpdateDeviceConfiguration))
			Else
				Tasks.Add(New SynchronizationTaskInfo("Save project to database", AddressOf SaveProject))
			End If
		End Sub

		Public Sub SaveProject(manager As DefaultLayoutSynchronizationManager, syncTask As SynchronizationTaskInfo)
			' When the platforms match, the resource manager's project is saved as is.
			Dim newProject As Project = manager.ResourceManager.Project

			' We check if the Platform is different from the one in the document
			If Not manager.Document.Project.DevicePlatform Is manager.Platform Then
				' We clone the project, so that we don't modify the GUI project
				newProject = manager.ResourceManager.Project.Clone

				' We apply the device platform to the new Project
				newProject.SetDevicePlatform(manager.Platform)

				Dim controllerSpecificDataProject = TryCast(manager.Platform, ISupportsProjectControllerSpecificData)
				' TryCast gives Nothing for platforms without controller-specific data, so this
				' step is skipped for them.
				If Not controllerSpecificDataProject Is Nothing Then
					controllerSpecificDataProject.ApplyControllerSpecificDataToProject(newProject)
				End If
			End If

			' We save the Platform
			manager.Platform.SaveProject(newProject, False)
		End Sub

		Public Sub UpdateDeviceConfiguration(manager As DefaultLayoutSynchronizationManager, syncTask As SynchronizationTaskInfo)
			' Get the schemes for which modifications should be done.
			Dim schemes = New List(Of DefaultLayoutSynchronizationScheme)
			For Each param In DownloadConfigurationParameters
				If CType(param.Value, Boolean) Then
					Dim scheme As DefaultLayoutSynchronizationScheme = Nothing
					' The whole-configuration parameter has no entry in the map. Checking it alone
					' leaves the scheme list empty.
					If m_ParameterSchemes.TryGetValue(param, scheme) Then
						schemes.Add(scheme)
					End If
				End If
			Next
			' Using disposes the handler even when Execute throws.
			Using handler = New DefaultLayoutSynchronizationDownloadHandler(manager, syncTask)
				handler.Schemes = schemes
				handler.Execute()
			End Using
		End Sub

		Public ReadOnly Iterator Property DownloadConfigurationParameters As IEnumerable(Of SynchronizationParameter)
			Get
				For Each param In Parameters
					' The scheme prefix itself starts with DownloadConfiguration, so this matches
					' both scheme parameters and the whole-configuration one. Any new parameter
					' with this prefix would be counted too.
					If param.Name.StartsWith(DownloadConfigurationParameterPrefix) Then
						Yield param
					End If
				Next
			End Get
		End Property

	End Class
End Namespace
