''' =======================================================================
''' <summary>
''' Implemented by objects which receive device platform change
''' notifications
''' </summary>
''' =======================================================================
Public Interface IReceivePlatformChangeNotifications
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Notifies that the device platform has changed
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Sub NotifyDevicePlatformChanged(ByVal e As EventArgs)
End Interface
