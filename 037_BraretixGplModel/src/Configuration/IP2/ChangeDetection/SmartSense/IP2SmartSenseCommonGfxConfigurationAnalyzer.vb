' Claims resources assignable to IP2SmartSenseCommonResource and extends the base diff rules. It
' compares five collections by key and ignores enumeration entries keyed 1 to 99.
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json


Namespace Configuration.IP2.ChangeDetection.SmartSense


	''' <summary>
	''' Analyzer used to analyze configuration changes at graphical level, for an IP2SmartSenseCommonResource.
	''' </summary>
	Public Class IP2SmartSenseCommonGfxConfigurationAnalyzer
		Inherits IP2ResourceGfxConfigurationAnalyzer

		Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
			Return GetType(IP2SmartSenseCommonResource).IsAssignableFrom(resourceType)
		End Function


		Protected Overrides Sub SetupDiffRules(diffAnalyzer As JsonDiffAnalyzer, resource As [IIP2Resource])
			' The base rules are added first, and the SmartSense-specific ones are appended after
			' them.
			MyBase.SetupDiffRules(diffAnalyzer, resource)
			diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.enumerations$")))
			diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.local-values$")))
			diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.global-values$")))
			diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.light-group-definitions$")))
			diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.sunblind-group-definitions$")))
			' The pattern matches keys 1 through 99 directly under enumerations. Key 0
			' (.enumerations.0) and keys with three or more digits, such as 100, are still
			' compared.
			diffAnalyzer.Rules.Add(New JsonDiffIgnoreRule(New JsonDiffRegExPath("\.enumerations\.[1-9][0-9]?$")))
		End Sub

	End Class

End Namespace
