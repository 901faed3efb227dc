''' <summary> Database containers can operate on Database Files. Implement this interface to provide
''' simple API for working with files from within the object. </summary>
Public Interface IDatabaseFileContainer

  ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)

  ''' <summary> Creates a new DatabaseFile with the given name. </summary>
  Function AddDatabaseFile(ByVal filename As String) As DatabaseFile

  ''' <summary> Removes the file with the given name. </summary>
  Sub RemoveDatabaseFile(ByVal filename As String)

  ''' <summary> Removes the given file. </summary>
  Sub RemoveDatabaseFile(ByVal file As DatabaseFile)

  ''' <summary> Stores data under given base name. </summary>
  Sub WriteDatabaseFile(ByVal baseName As String, ByVal data As Byte())

  ''' <summary> Reads data stored under given base name. </summary>
  Function ReadDatabaseFile(ByVal baseName As String) As Byte()

End Interface
