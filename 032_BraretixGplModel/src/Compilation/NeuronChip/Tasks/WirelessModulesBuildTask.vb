Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.Model.Services
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.NeuronChip.Tasks
	''' <summary>
	''' Build check for wireless module blocks and for wireless and smart sensor combinations.
	''' </summary>
	Public Class WirelessModulesBuildTask
		Inherits BuildTask

		''' <summary>
		''' Creates a new instance of the class.
		''' </summary>
		''' <param name="platform">The platform to which the NValObjectCompiler applies</param>
		''' <remarks></remarks>
		Public Sub New(ByVal platform As Platform)
			MyBase.New(platform)
		End Sub

		''' <summary>
		''' A ModuleID value equal to this constant is treated as not set.
		''' </summary>
		Private Const NullModuleId As String = "00000000"

		''' <summary>
		''' Runs the current compiler.
		''' </summary>
		''' <param name="project">Project that is being compiled.</param>
		''' <param name="compiler">The current compiler.</param>
		''' <param name="masterDocument"></param>
		''' <returns>True if the build task was executed successfully, false otherwise.</returns>
		''' <remarks></remarks>
		Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
			ValidateWirelessSettings(project, compiler)
			' Always returns True. Findings go only into the compiler's Errors list.
			Return True
		End Function

		''' <summary>
		''' Checks if the settings for wireless and smart sensors/actuators are not conflicting.
		''' </summary>
		''' <param name="project"></param>
		''' <param name="compiler"></param>
		Private Sub ValidateWirelessSettings(ByVal project As Project, ByVal compiler As IProjectCompiler)
			Dim wirelessModules As List(Of Shapes.Shape) = project.GetShapesOfType(GetType(WirelessModule))
			Dim smartSensors As List(Of Shapes.Shape) = project.GetShapesOfType(GetType(SmartSensorModule))

			Dim config As NeuronChipWirelessModuleResource
			Dim validatedConfigs As New List(Of NeuronChipWirelessModuleResource)

			For Each block As WirelessModule In wirelessModules
				config = CType(block.IndexProperty.Resource, NeuronChipWirelessModuleResource)
				' A block with no resource assigned is a critical error.
				If config Is Nothing Then
					Dim err As New CompilationError()
					err.Block = block
					err.Document = block.Document
					err.Message = String.Format(My.Resources.Model_Strings.WirelessModulesBuildTask_ValidateWirelessSettings_NoModuleAssigned, block.Name)
					err.Severity = ErrorSeverity.Critical
					If TypeOf (compiler) Is NeuronChipProjectCodeCompiler Then
						CType(compiler, NeuronChipProjectCodeCompiler).Errors.Add(err)
					End If
				ElseIf Not validatedConfigs.Contains(config) _
						AndAlso Object.Equals(CType(config.ModuleID, Network.Data.Lon.ConfigurationProperty).Value, NullModuleId) Then
					' A ModuleID equal to NullModuleId only produces a warning, so the build
					' continues. The comparison uses Object.Equals, so it matches only when Value
					' is a String. Resources that hit this branch are never added to
					' validatedConfigs, so every block sharing such a resource warns.
					Dim err As New CompilationError()
					err.Block = block
					err.Document = block.Document
					err.Message = String.Format(My.Resources.Model_Strings.WirelessModulesBuildTask_ValidateWirelessSettings_InvalidModuleId, NullModuleId)
					err.Severity = ErrorSeverity.Warning
					If TypeOf (compiler) Is NeuronChipProjectCodeCompiler Then
						CType(compiler, NeuronChipProjectCodeCompiler).Errors.Add(err)
					End If
				Else
					validatedConfigs.Add(config)
				End If
			Next

			'Thermostat or Controller
			If CType(Me.Platform, NeuronChipPlatform).IsVav AndAlso wirelessModules.Count >= 1 AndAlso smartSensors.Count >= 1 Then
				Dim validate As New CompilationError()
				' The warning is attached to the first wireless block in list order.
				validate.Block = CType(wirelessModules(0), WirelessModule)
				validate.Document = wirelessModules(0).Document
				validate.Message = My.Resources.Model_Strings.WirelessModulesBuildTask_ValidateWirelessSettings_SmartAndWireless
				validate.Severity = ErrorSeverity.Warning

				If TypeOf (compiler) Is NeuronChipProjectCodeCompiler Then
					CType(compiler, NeuronChipProjectCodeCompiler).Errors.Add(validate)
				End If
			End If
		End Sub

	End Class
End Namespace
