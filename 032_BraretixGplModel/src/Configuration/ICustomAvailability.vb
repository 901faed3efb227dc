' One flag that tells whether the implementer is available.
Namespace Configuration
Public Interface ICustomAvailability
    ReadOnly Property Available As Boolean
End Interface
End Namespace
