Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms
Imports NLog

Namespace Compilation.NeuronChip.Tasks
	''' <summary>
	''' Represents a send task that sets measurement unit for the sensors connected via COM inputs
	''' </summary>
	Public Class ComInputMeasurementUnitSendTask
		Inherits PostSendTask

		Private Const DebugMessageCode As Integer = 44

		''' <summary>
		''' Creates a new instance of the class.
		''' </summary>
		''' <param name="platform"></param>
		Public Sub New(platform As Platform)
			MyBase.New(platform)
		End Sub

		''' <summary>
		''' Runs the current task.
		''' </summary>
		''' <param name="output">The current output.</param>
		''' <param name="project">Project that is being compiled.</param>
		Public Overrides Sub Run(output As CompilationOutput, project As Project)
			LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.ComInputMeasurementUnitSendTask_Run_SetUnit)
			ProcessComInputs(project)
		End Sub

		''' <summary>
		''' Calculates list of NRBs to be changed according to current project settings, generates and writes new configuration invocations
		''' </summary>
		Private Sub ProcessComInputs(project As Project)
			' All modules are checked, but the configuration is written at most once, even if
			' several report a change.
			Dim needWriteToDevice As Boolean = False
			Dim configInfo As ResourceUsageInfo

			' Only smart sensor module resource index 0 is considered. Nothing means there is no
			' module, so it cannot trigger a write.
			configInfo = project.ResourceManager.GetResourceInfo(GetType(NeuronChipSmartSensorModuleResource), 0)
			If configInfo IsNot Nothing AndAlso CType(configInfo, NeuronChipSmartSensorModuleResource).MeasurementSystemChanged(project.MeasurementSystem) Then
				needWriteToDevice = True
			End If

			Dim list As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(NeuronChipWirelessModuleResource))
			For Each configInfo In list
				If CType(configInfo, NeuronChipWirelessModuleResource).MeasurementSystemChanged(project.MeasurementSystem) Then
					needWriteToDevice = True
				End If
			Next

			If needWriteToDevice Then
				' Rewrites the whole COM input configuration, not only the modules that changed.
				NeuronChipComInputConfigurator.WriteComInputsConfiguration(project.ResourceManager, project.DevicePlatform)
			End If

		End Sub

	End Class
End Namespace
