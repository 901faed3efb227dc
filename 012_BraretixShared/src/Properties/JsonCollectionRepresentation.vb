Namespace Properties
  ''' <summary>
  ''' How a collection property is written in JSON: an array, or an object mapping each item's
  ''' key, index or position to the item.
  ''' </summary>
  Public Enum JsonCollectionRepresentation
    AsArray
    AsKeyMap
    AsIndexMap
    AsPositionMap
    Collapsed
  End Enum
End Namespace
