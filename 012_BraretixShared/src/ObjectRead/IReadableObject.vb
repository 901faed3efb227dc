Namespace ObjectRead
  ''' <summary>
  ''' Marks an object that object readers may fill; its readers are found through <see cref="ObjectReaderResolver"/>.
  ''' </summary>
  Public Interface IReadableObject
  End Interface

  ''' <summary>
  ''' A readable object told when a reader starts and ends filling it.
  ''' </summary>
  Public Interface IReadableAware

    Sub NotifyBeginRead(ByVal reader As ObjectReader)
    Sub NotifyEndRead(ByVal reader As ObjectReader)

  End Interface
End Namespace
