Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.NeuronChip.Tasks
	''' <summary>
	''' Build check that every floating output block has a floating output resource assigned.
	''' </summary>
	Public Class FloatingOutputsBuildTask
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
			ValidateFloatingOutputSettings(project, compiler)
			' Always returns True. Problems are reported through the compiler's Errors list, not
			' through this result.
			Return True
		End Function

		''' <summary>
		''' Checks that every floating output block has a configured output.
		''' </summary>
		''' <param name="project"></param>
		''' <param name="compiler"></param>
		Private Sub ValidateFloatingOutputSettings(ByVal project As Project, ByVal compiler As IProjectCompiler)
			Dim floatingOutputs As List(Of Shape) = project.GetShapesOfType(GetType(FloatingOutput))

			For Each block As FloatingOutput In floatingOutputs
				' Nothing casts to Nothing and is reported. A resource of another type makes CType
				' throw InvalidCastException.
				If CType(block.IndexProperty.Resource, NeuronChipFloatingOutput) Is Nothing Then
					Dim err As New CompilationError()
					err.Block = block
					err.Document = block.Document
					err.Message = String.Format(My.Resources.Model_Strings.FloatingOutputsBuildTask_ValidateFloatingOutputSettings_OutputNotConfigured, block.Name)
					err.Severity = ErrorSeverity.Critical
					If TypeOf (compiler) Is NeuronChipProjectCodeCompiler Then
						CType(compiler, NeuronChipProjectCodeCompiler).Errors.Add(err)
					End If
				End If
			Next
		End Sub

	End Class
End Namespace
