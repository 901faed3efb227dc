' Binding kinds 0 to 3. The display texts differ from the names: DatabaseDevice shows as Database
' and Custom shows as Manual.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum ExternalPointBindingType
    <Description("Unassigned")>     Unassigned
    <Description("Database")>   DatabaseDevice
    <Description("Manual")>             Custom
    <Description("BACnet point value")> BACnetPointValue
End Enum
End Namespace
