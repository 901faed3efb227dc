Option Explicit On
Option Strict On

Namespace Controls
    ''' <summary>
    ''' Indicates the indicator to show/hide for objects.
    ''' </summary>
    ''' <Remarks>
    ''' Specifies the appropriate icon to display.
    ''' </Remarks>
    Public Enum ExpansionIndicator

        ''' <summary>
        ''' Specifies that there is no indicator to show.
        ''' </summary>
        NoExpander

        ''' <summary>
        ''' Specifies that an indictor to denote the open state should be displayed.
        ''' </summary>
        ''' <Remarks>
        ''' Image e.g. Minus Sign (-)
        ''' </Remarks>
        Expanded

        ''' <summary>
        ''' Specifies that an indicator to denote the close state should be displayed.
        ''' </summary>
        ''' <Remarks>
        ''' Image e.g. Plus Sign (+)
        ''' </Remarks>
        Collapsed
    End Enum
End Namespace
