' Five recipient kinds numbered 0 to 4, each with a Description display text. Names and numbers
' match the ViewModel BacnetRecipientType.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum BacnetRecipientType

    <Description("Device")> Device
    <Description("Address")> Address
    <Description("Local Broadcast")> LocalBroadcast
    <Description("Global Broadcast")> GlobalBroadcast
    <Description("Remote Broadcast")> RemoteBroadcast

End Enum
End Namespace
