Namespace ObjectWrite
  ''' <summary>
  ''' Marks an object that object writers may write; its writers are found through <see cref="ObjectWriterResolver"/>.
  ''' </summary>
  Public Interface IWritableObject
  End Interface

  ''' <summary>
  ''' A writable object told when a writer starts and ends writing it.
  ''' </summary>
  Public Interface IWritableAware

    Sub NotifyBeginWrite(ByVal writer As ObjectWriter)
    Sub NotifyEndWrite(ByVal writer As ObjectWriter)

  End Interface
End Namespace
