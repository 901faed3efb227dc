' An enumeration resource that also lists its state text bindings and exposes a resource manager.
Namespace Configuration.Bacnet
Public Interface IStateTextEnumerationProvider
    Inherits Common.IEnumerationResource

    ReadOnly Property StateTextEnumerationBindings As List(Of StateTextEnumerationBindingInfo)
    ReadOnly Property ResourceManager As ResourceManager

End Interface
End Namespace
