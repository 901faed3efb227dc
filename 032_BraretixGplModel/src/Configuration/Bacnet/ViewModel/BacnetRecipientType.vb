' Five recipient kinds numbered 0 to 4 with display texts. Names and numbers match
' Configuration.Bacnet.BacnetRecipientType.
Imports System.ComponentModel

Namespace Configuration.Bacnet.ViewModel
Public Enum BacnetRecipientType

    <Description("Device")> Device
    <Description("Address")> Address
    <Description("Local Broadcast")> LocalBroadcast
    <Description("Global Broadcast")> GlobalBroadcast
    <Description("Remote Broadcast")> RemoteBroadcast


End Enum
End Namespace
