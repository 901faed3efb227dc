' Callbacks that read or write one grid column's value for a given ResourceWrapper.
Namespace UIPlatforms.ResourceViewers
Public Delegate Function GridColumnGetValueCallback(ByVal resourceWrapper As ResourceWrapper) As Object
Public Delegate Sub GridColumnSetValueCallback(ByVal resourceWrapper As ResourceWrapper, ByVal value As Object)
End Namespace
