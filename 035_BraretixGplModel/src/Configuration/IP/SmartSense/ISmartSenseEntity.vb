' Contract for a validatable SmartSense object exposing its name and its common resource.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
  Public Interface ISmartSenseEntity
    Inherits IValidatable

    ReadOnly Property Name As String

    Function GetCommonResource() As SmartSenseCommonResource

  End Interface
End Namespace
