' Icon ranges with display descriptions; None has no description and follows the four described
' members, so its implicit value is 4.
Namespace Configuration.Common
Public Enum SmartVueIconRange
    <System.ComponentModel.Description("Standard")> Standard
    <System.ComponentModel.Description("Blink")> Blink
    <System.ComponentModel.Description("Navigation")> Navigation
    <System.ComponentModel.Description("Blink Navigation")> BlinkNavigation
    ' Bacnet configurator names
    None
End Enum
End Namespace
