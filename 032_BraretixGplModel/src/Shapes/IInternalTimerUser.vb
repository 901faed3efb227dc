Namespace Shapes

  ''' <summary>
  ''' A block that uses an internal timer resource of the device, chosen by its index.
  ''' </summary>
  Public Interface IInternalTimerUser

    Property InternalTimerIndex As Integer

  End Interface

End Namespace
