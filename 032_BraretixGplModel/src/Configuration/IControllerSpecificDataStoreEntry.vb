Namespace Configuration
  ''' <summary>
  ''' Marks an entry of a controller specific data store group.
  ''' </summary>
  Public Interface IControllerSpecificDataStoreEntry
  End Interface
End Namespace
