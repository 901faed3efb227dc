' Contract for a named SmartSense object that supplies a group definition.
Namespace Configuration.IP.SmartSense
  Public Interface ISmartSenseGroupDefinitionUser
    ReadOnly Property Name As String
    Function GetGroupDefinition() As SmartSenseGroupDefinition
  End Interface
End Namespace
