Imports System.Configuration
Imports Braretix.Shared.Configuration

Namespace Configuration.IP2.ChangeDetection
	''' <summary>
	''' Represents the Change-Detection configuration
	''' </summary>
	''' <seealso cref="NodeConfigurationSectionFactory"/>
	<ConfigurationSectionName("ChangeDetection")>
	Public Class ChangeDetectionConfigurationSection
		Inherits WritableSection

		''' <summary>
		''' Default is True, so the check runs at project load whenever the attribute is absent from
		''' the configuration file.
		''' </summary>
		Private Shared _AutoCheckAtProjectLoad As ConfigurationProperty = New ConfigurationProperty("autoCheckAtProjectLoad", GetType(Boolean), True)

		''' <summary>
		''' Gets/sets whether the differences between project and device configurations is checked automatically when a project is loaded
		''' </summary>
		<ConfigurationProperty("autoCheckAtProjectLoad", DefaultValue:=True)>
		Public Property AutoCheckAtProjectLoad() As Boolean
			Get
				Return CBool(Me(_AutoCheckAtProjectLoad))
			End Get
			Set(ByVal value As Boolean)
				' Written through the ConfigurationProperty instance so the Get above reads the
				' same stored value back.
				Me(_AutoCheckAtProjectLoad) = value
			End Set
		End Property

	End Class
End Namespace
