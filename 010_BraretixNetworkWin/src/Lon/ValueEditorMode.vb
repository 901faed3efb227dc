Namespace Lon

    ''' <summary>
    ''' Defines the way values are shown by a value editor.
    ''' </summary>
    Public Enum ValueEditorMode As Integer

        ''' <summary>
        ''' Show the member name.
        ''' </summary>
        MemberName = 0

        ''' <summary>
        ''' Show the display name.
        ''' </summary>
        DisplayName = 1

        ''' <summary>
        ''' Show the numeric value.
        ''' </summary>
        NumericValue = 2

        ''' <summary>
        ''' The same as NumericValue.
        ''' </summary>
        Numeric = NumericValue

        ''' <summary>
        ''' Item modes set by the designers; each shows the display name (or the enum member's
        ''' localized name).
        ''' </summary>
        Custom = 3
        [Enum] = 4
        EnumDisplayName = 5
        Standard = 6
        Text = 7
        ValueAndDescription = 8
        AllModes = 9

    End Enum

End Namespace
