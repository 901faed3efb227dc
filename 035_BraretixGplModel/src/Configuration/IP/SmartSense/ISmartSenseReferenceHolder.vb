' Exposes a property enabling reference management, an index property, and the referenced object,
' returned untyped.
Namespace Configuration.IP.SmartSense
  Public Interface ISmartSenseReferenceHolder
    ReadOnly Property ReferenceManagementEnabledProperty() As Braretix.Shared.Properties.GenericProperty(Of Boolean)
    ReadOnly Property ReferenceIndexProperty() As Braretix.Shared.Properties.GenericProperty(Of Integer)

    Function GetReference() As Object
  End Interface
End Namespace
