' Exposes a Boolean controller-specific property and its current enabled value.
Namespace Configuration
Public Interface IControllerSpecificConfigurable
    ReadOnly Property ControllerSpecificProperty() As [Shared].Properties.GenericProperty(Of Boolean)
    ReadOnly Property ControllerSpecificEnabled() As Boolean
End Interface
End Namespace
