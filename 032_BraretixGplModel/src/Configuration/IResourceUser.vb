' Anything with a settable name and description.
Namespace Configuration
Public Interface IResourceUser
    Property Name() As String
    Property Description() As String
End Interface
End Namespace
