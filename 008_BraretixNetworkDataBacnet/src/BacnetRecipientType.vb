''' <summary>
''' How a notification recipient is addressed. Device and Address are the two choices of a
''' BACnetRecipient (clause 21); the broadcasts are sent as an Address with no MAC address and the
''' network number 0 (local), 65535 (global) or the remote network.
''' </summary>
Public Enum BacnetRecipientType
    Device = 0
    Address = 1
    LocalBroadcast = 2
    GlobalBroadcast = 3
    RemoteBroadcast = 4
End Enum
