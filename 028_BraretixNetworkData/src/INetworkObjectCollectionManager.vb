''' <summary> Interface for network object containers which implements INetworkObjectCollectionLoader
''' and allows reinitializing of collections. </summary>
Public Interface INetworkObjectCollectionManager
  Inherits INetworkObjectCollectionLoader

  ''' <summary> Reinitializes the given collection. </summary>
  Function ReinitializeCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T)) As Boolean

End Interface
