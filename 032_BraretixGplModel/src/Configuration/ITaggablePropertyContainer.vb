' Exposes a property that holds the collection of tag components.
Imports Braretix.Shared.Properties

Namespace Configuration
Public Interface ITaggablePropertyContainer
    ReadOnly Property TagsProperty() As GenericProperty(Of ObjectPropertyContainerCollection(Of TagComponent))
End Interface
End Namespace
