' Two enumerations of trend-log colours. StandardColorSet gives each of sixteen colours a fixed,
' non-consecutive code. LiveColorSet lists preset colours, each tagged with a matching KnownColor
' and a display label, and ends with a Customize entry.
Namespace Graphics.TrendLog
''' <summary>
''' Members hold fixed numbers, not positions, so reordering them leaves every value unchanged.
''' </summary>
Public Enum StandardColorSet
    ''' <summary>
    ''' The codes are neither consecutive nor sorted, so adding one to a value does not reach the
    ''' next colour. All sixteen values are distinct, so a number converts back to at most one
    ''' member.
    ''' </summary>
    Red = &H8D
    Maroon = &H6C
    Yellow = &HA6
    Olive = &H7D
    Lime = &H68
    Green = &H4F
    Aqua = &H1E
    Teal = &H9E
    Blue = 37
    Navy = &H7B
    Fuchsia = &H49
    Purple = &H8C
    Black = &H23
    Gray = &H4E
    Silver = &H96
    White = &HA4
End Enum

''' <summary>
''' Values 0 to 21 run consecutively in declaration order, so each preset's value equals its
''' position among the first 22 members.
''' </summary>
Public Enum LiveColorSet

    ''' <summary>
    ''' Each attribute pairs a member with the KnownColor of the same name and a spaced label, e.g.
    ''' OrangeRed gets "Orange Red".
    ''' </summary>
    <EnumItemAttribute(KnownColor.Orange, "Orange")>
    Orange = 0

    <EnumItemAttribute(KnownColor.OrangeRed, "Orange Red")>
    OrangeRed = 1

    <EnumItemAttribute(KnownColor.Coral, "Coral")>
    Coral = 2

    <EnumItemAttribute(KnownColor.Chocolate, "Chocolate")>
    Chocolate = 3

    <EnumItemAttribute(KnownColor.Red, "Red")>
    Red = 4

    <EnumItemAttribute(KnownColor.DarkRed, "Dark Red")>
    DarkRed = 5

    <EnumItemAttribute(KnownColor.SpringGreen, "Spring Green")>
    SpringGreen = 6

    <EnumItemAttribute(KnownColor.LimeGreen, "Lime Green")>
    LimeGreen = 7

    <EnumItemAttribute(KnownColor.MediumSeaGreen, "Medium Sea Green")>
    MediumSeaGreen = 8

    <EnumItemAttribute(KnownColor.SeaGreen, "Sea Green")>
    SeaGreen = 9

    <EnumItemAttribute(KnownColor.Green, "Green")>
    Green = 10

    <EnumItemAttribute(KnownColor.DarkGreen, "Dark Green")>
    DarkGreen = 11

    <EnumItemAttribute(KnownColor.SkyBlue, "Sky Blue")>
    SkyBlue = 12

    <EnumItemAttribute(KnownColor.DeepSkyBlue, "Deep Sky Blue")>
    DeepSkyBlue = 13

    <EnumItemAttribute(KnownColor.CornflowerBlue, "Cornflower Blue")>
    CornflowerBlue = 14

    <EnumItemAttribute(KnownColor.SteelBlue, "Steel Blue")>
    SteelBlue = 15

    <EnumItemAttribute(KnownColor.Blue, "Blue")>
    Blue = 16

    <EnumItemAttribute(KnownColor.DarkBlue, "Dark Blue")>
    DarkBlue = 17

    ''' <summary>
    ''' White through Black close the presets in light-to-dark order.
    ''' </summary>
    <EnumItemAttribute(KnownColor.White, "White")>
    White = 18

    <EnumItemAttribute(KnownColor.Silver, "Silver")>
    Silver = 19

    <EnumItemAttribute(KnownColor.Gray, "Gray")>
    Gray = 20

    <EnumItemAttribute(KnownColor.Black, "Black")>
    Black = 21

    ''' <summary>
    ''' Customize is 255, apart from the consecutive 0-21 colours. Its attribute carries the member
    ''' itself rather than a KnownColor.
    ''' </summary>
    <EnumItemAttribute(LiveColorSet.Customize, "Customize...")>
    Customize = 255

End Enum

End Namespace
