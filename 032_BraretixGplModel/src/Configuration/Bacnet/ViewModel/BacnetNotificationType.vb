' Confirmed is 0 and Unconfirmed is 1.
Namespace Configuration.Bacnet.ViewModel
Public Enum BacnetNotificationType
    Confirmed
    Unconfirmed
End Enum
End Namespace
