' Implemented by anything that can switch to another measurement system.
Imports Braretix.Network.Data

Namespace Configuration
Public Interface IChangeableMeasurementSystem
    Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
End Interface
End Namespace
