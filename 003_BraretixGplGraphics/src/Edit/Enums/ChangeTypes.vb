Namespace Edit.Enums
''' <summary>Information about changes</summary>
''' <remarks>Represents the different possible combinations of changes with the keyboard arrows</remarks>
Public Enum ChangeTypes
    ''' <summary>No Change</summary>
    NoChange

    ''' <summary>If the left or right arrows had pressed when the vertical point change.</summary>
    VerticalUTurnVertical

    ''' <summary>If the up or down arrows had pressed when the vertical point change.</summary>
    VerticalUTurnHorizontal

    ''' <summary>If the up arrow had pressed when the vertical point change.</summary>
    VerticalZTurnVertical

    ''' <summary>If the down arrow had pressed when the vertical point change.</summary>
    VerticalZTurnHorizontal

    ''' <summary>If the up or down arrows had pressed when the horizontal point change.</summary>
    HorizontalUTurnHorizontal

    ''' <summary>If the up arrow had pressed when the horizontal point change.</summary>
    HorizontalZTurnHorizontal

    ''' <summary>If the left or right arrows had pressed when the horizontal point change.</summary>
    HorizontalUTurnVertical

    ''' <summary>If the left arrow had pressed when the horizontal point change.</summary>
    HorizontalZTurnVertical
End Enum
End Namespace
