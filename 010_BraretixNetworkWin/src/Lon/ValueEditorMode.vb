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

    End Enum

End Namespace
