' Recipient address kinds: MSTP is 0 and IP is 1.
Imports Braretix.Shared.CS

Namespace Configuration.Bacnet.ViewModel
Public Enum BacnetRecipientAddressType
    MSTP
    IP
End Enum
End Namespace
