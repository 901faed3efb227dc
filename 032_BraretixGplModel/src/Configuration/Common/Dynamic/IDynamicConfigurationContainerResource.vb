Imports Braretix.Gpl.Model.Configuration.Fusion
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Configuration.Common.Dynamic

    ''' <summary>
	''' Indicates that the object contains a Dynamic configuration
	''' </summary>
	Public Interface IDynamicConfigurationContainerResource
		''' <summary>
		''' Exposes both the dynamic configuration holder and the resource it belongs to.
		''' </summary>
		ReadOnly Property ConfigurationHolder As DynamicConfigHolder
		ReadOnly Property Resource As AdvancedConfigurableResource
	End Interface
End Namespace
