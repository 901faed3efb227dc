' Network variable input modes with display texts through DCDescription: StandardNvi 0,
' StandardNci 1 and ApplicationSpecificNci 2.
Imports Braretix.Shared.Tools

Namespace Configuration.ShortStack

  Public Enum ShortStackNetworkVariableInputMode As Integer
    <DCDescription("Standard Network Variable")> StandardNvi = 0
    <DCDescription("Non-controller-specific Configuration")> [StandardNci] = 1
    <DCDescription("Controller-specific Configuration")> [ApplicationSpecificNci] = 2
  End Enum
End Namespace
