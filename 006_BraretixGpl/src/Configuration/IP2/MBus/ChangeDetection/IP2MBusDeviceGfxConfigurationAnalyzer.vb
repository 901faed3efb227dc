' Extends the base IP2 resource change analyzer to M-Bus device resources. CanAnalyze accepts the
' device resource type or any subtype. SetupDiffRules keeps the base rules and then adds one
' collection rule before the diff runs.
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Configuration.IP2.MBus.ChangeDetection
	Public Class IP2MBusDeviceGfxConfigurationAnalyzer
		Inherits IP2ResourceGfxConfigurationAnalyzer

#Region " Constructors "

		Public Sub New()
			MyBase.New()
		End Sub

#End Region

#Region " Protected Methods "

		Public Overrides Function CanAnalyze(ByVal resourceType As Type) As Boolean
			Return GetType(Model.Configuration.IP2.MBus.IP2MBusDeviceResource).IsAssignableFrom(resourceType)
		End Function

		Protected Overrides Sub SetupDiffRules(ByVal diffAnalyzer As JsonDiffAnalyzer, ByVal resource As IIP2Resource)
			MyBase.SetupDiffRules(diffAnalyzer, resource)

			Dim specificResource = DirectCast(resource, Model.Configuration.IP2.MBus.IP2MBusDeviceResource)

			' The regex is anchored with $, so it matches a path such as "device.points" but not a
			' nested path like "device.points.0.unit". Only the points list itself gets the
			' keyed-collection rule.
			diffAnalyzer.Rules.Add(New JsonDiffKeyedCollectionRule(New JsonDiffRegExPath("\.points$")))
		End Sub

#End Region

	End Class
End Namespace
