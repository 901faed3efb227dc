' Configuration sync states with display descriptions. Unconfirmed is zero, so an unset field of
' this type reads as Unconfirmed.
Imports System.ComponentModel

Namespace Model.Configuration.IP.NLight
    Public Enum NLightConfigurationInSyncStatus
        <Description("Unconfirmed")> 
        Unconfirmed = 0
        <Description("In sync")> 
        InSync
        <Description("Partially in sync")> 
        PartiallyInSync
        <Description("Not in sync")> 
        NotInSync
    End Enum
End Namespace
