Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense


Namespace Configuration.IP2.ChangeDetection.SmartSense


	''' <summary>
	''' Analyzer used to analyze configuration changes at graphical level, for an IP2SmartSenseModuleResource.
	''' </summary>
	Public Class IP2SmartSenseModuleGfxConfigurationAnalyzer
		Inherits IP2ResourceGfxConfigurationAnalyzer

		''' <summary>
		''' Also accepts derived types. No diff rules are added beyond those of the base analyzer.
		''' </summary>
		Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
			Return GetType(IP2SmartSenseModuleResource).IsAssignableFrom(resourceType)
		End Function

	End Class

End Namespace
