' Reports a resource's base, SI and US units and the measurement system it uses by default.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Configuration
Public Interface IResourceWithUnits

    ReadOnly Property BaseUnits() As Unit
    ReadOnly Property SIUnits() As Unit
    ReadOnly Property USUnits() As Unit
    ReadOnly Property DefaultMeasurementSystem() As MeasurementSystem

End Interface
End Namespace
