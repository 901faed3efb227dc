Namespace Configuration.ShortStack
  ''' <summary>
  ''' Setup must run only after the parent is assigned.
  ''' </summary>
  Public Interface ISynchronizationManagerResource

    ''' <summary>
    ''' Setup the resource once its parent is set
    ''' </summary>
    Sub SetupSynchronizationManagerResource()

  End Interface
End Namespace
