Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports NLog

Namespace Compilation.NeuronChip.Tasks
	''' <summary>
	''' Build step that copies the unit conversion for each network variable's format onto its
	''' block.
	''' </summary>
	Public Class UnitConversionBuildTask
		Inherits BuildTask

		''' <summary>
		''' Creates a new instance of the class.
		''' </summary>
		''' <param name="platform"></param>
		''' <remarks></remarks>
		Public Sub New(ByVal platform As Platform)
			MyBase.New(platform)
		End Sub

		''' <summary>
		''' Runs the current compiler.
		''' </summary>
		''' <param name="project">Project that is being compiled.</param>
		''' <param name="compiler">The current compiler.</param>
		''' <param name="masterDocument"></param>
		''' <returns>True if the build task was executed successfully, false otherwise.</returns>
		''' <remarks></remarks>
		Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
			LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.UnitConversionSendTask_Run_ConversionRules)
			ProcessNetworkVariables(project, compiler)
			' Always returns True. This step reports no errors.
			Return True
		End Function

		''' <summary>
		''' Assigns the unit conversion of its format to each network variable block.
		''' </summary>
		''' <param name="project"></param>
		''' <param name="compiler"></param>
		Private Sub ProcessNetworkVariables(ByVal project As Project, ByVal compiler As IProjectCompiler)
			Dim nvs As List(Of Shape) = project.GetShapesOfType(GetType(NetworkVariable))
			Dim conversion As UnitConversionInfo
			Dim resourceInfo As ResourceUsageInfo

			For Each nv As NetworkVariable In nvs
				' Every network variable block needs a resource that implements
				' INetworkVariableChangeableType. Without one, the cast or the Format access
				' throws.
				resourceInfo = nv.IndexProperty.Resource
				' Me.Platform must be a NeuronChipPlatform, or this cast throws.
				conversion = CType(Me.Platform, NeuronChipPlatform).GetFormatUnitConversionInfo(CType(resourceInfo, INetworkVariableChangeableType).Format)
				' For blocks that are neither outputs nor inputs, the conversion is looked up but
				' not stored.
				If TypeOf nv Is NetworkVariableOutput Then
					CType(nv, NetworkVariableOutput).UnitConversion = conversion
				ElseIf TypeOf nv Is NetworkVariableInput Then
					CType(nv, NetworkVariableInput).UnitConversion = conversion
				End If
			Next
		End Sub

	End Class
End Namespace
