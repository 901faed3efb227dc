Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Win
Imports RALNEZO.Gpl.UI.IP.ConfigurationExportWizard.Data.Xml

Namespace Configuration.IP.SmartSense
	''' <summary>
	''' SmartSense-specific ComponentCollectionXmlWrite object.
	''' </summary>
	''' <remarks></remarks>
	Public Class SmartSenseScheduleXmlWriter
		Inherits ComponentXmlWriter

	End Class
End Namespace
