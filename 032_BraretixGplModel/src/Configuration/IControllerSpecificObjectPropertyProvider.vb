' Identifies a resource by type name and number and returns its controller-specific properties as
' a list.
Imports Braretix.Shared.Properties

Namespace Configuration
Public Interface IControllerSpecificObjectPropertyProvider
    ReadOnly Property ResourceType() As String
    ReadOnly Property ResourceNumber() As Integer
    Function GetControllerSpecificProperties() As System.Collections.Generic.List(Of ObjectProperty)
End Interface
End Namespace
