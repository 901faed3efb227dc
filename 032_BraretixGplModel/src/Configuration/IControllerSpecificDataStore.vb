' A store holds named groups and reports whether it is empty. Each group reports its entry type,
' its name and its entries.
Namespace Configuration
Public Interface IControllerSpecificDataStore
    ReadOnly Property Groups() As ControllerSpecificDataStoreGroupCollection
    ReadOnly Property IsEmpty() As Boolean
End Interface

Public Interface IControllerSpecificDataStoreGroup
    ReadOnly Property EntryType As Type
    ReadOnly Property Name As String
    ReadOnly Property Entries As IEnumerable(Of IControllerSpecificDataStoreEntry)
End Interface
End Namespace
