''' <summary> Network object container should implement this for collections loading API. </summary>
Public Interface INetworkObjectCollectionLoader

  ''' <summary> Gets or sets whether loading is enabled. </summary>
  Property Enabled() As Boolean

  ''' <summary> Loads the given collection. </summary>
  Sub LoadCollection(Of T As INetworkObject)(ByVal collection As GenericNetworkObjectCollection(Of T))

End Interface
