' Access services for an external point, numbered 0 to 12 in declaration order. The first nine
' carry Description display texts, and WriteMultiple's text reads Write Property Multiple.
' ReadWithPriority, RecurrentTrigger, WriteOnceOnDefault and NoService have no text.
Imports System.ComponentModel

Namespace Configuration.Bacnet
Public Enum ExternalPointAccessType

    <Description("Read Property")>
    ReadProperty
    <Description("Write Property")>
    WriteProperty
    <Description("Read Property Multiple")>
    ReadPropertyMultiple
    <Description("Write Property Multiple")>
    WriteMultiple
    <Description("Confirmed COV Subscription")>
    ConfirmedCOVSubscription
    <Description("Unconfirmed COV Subscription")>
    UnconfirmedCOVSubscription
    <Description("Send Global Broadcast COV")>
    SendGlobalBroadcastCOV
    <Description("Receive Broadcast COV")>
    ReceiveBroadcastCOV
    <Description("Send Local Broadcast COV")>
    SendLocalBroadcastCOV
    ReadWithPriority
    RecurrentTrigger
    WriteOnceOnDefault
    NoService

End Enum
End Namespace
