' Names the two display modes of a default layout.
Namespace Views.Template

    '===============================================================================
    Public Enum DefaultLayoutDisplayMode
        ''' <summary>
        ''' Runtime is zero, so it is the default value.
        ''' </summary>
        Runtime
        Design
    End Enum

End Namespace
