' Maps a resource property to its memory offset as an integer.
Namespace Configuration
Public Interface IResourcePropertyContainer
    Function GetPropertyMemoryOffset(prop As ResourceProperty) As Integer
End Interface
End Namespace
