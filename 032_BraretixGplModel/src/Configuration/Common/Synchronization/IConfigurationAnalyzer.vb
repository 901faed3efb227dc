Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms

Namespace Configuration.Common.Synchronization
	''' <summary>
	''' Mark analyzer classes
	''' </summary>
	Public Interface IConfigurationAnalyzer
		ReadOnly Property Platform As Platform
		ReadOnly Property Project As Project
	End Interface

	''' <summary>
	''' Read analysis works from the configuration alone. Unlike the write analyzer, it has no
	''' compilation output and no code step.
	''' </summary>
	Public Interface IConfigurationReadAnalyzer
		Inherits IConfigurationAnalyzer

		Sub AnalyzeConfiguration()
		' The config analysis for READ mode should not need the code
	End Interface

	Public Interface IConfigurationWriteAnalyzer
		Inherits IConfigurationAnalyzer

		ReadOnly Property CompilationOutput As CompilationOutput

		''' <summary>
		''' Write analysis covers the program code as well as the configuration.
		''' </summary>
		Sub AnalyzeProgramCode()
		Sub AnalyzeConfiguration()
	End Interface

End Namespace
