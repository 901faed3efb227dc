' Signature of a lookup from a resource property to an integer identifier.
Namespace Configuration.Bacnet
Public Delegate Function FindStateTextEnumerationIdCallback(prop As ResourceProperty) As Integer
End Namespace
