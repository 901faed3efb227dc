Namespace Edit.Enums
''' <summary>Information about the cursor</summary>
Public Enum Locations
    ''' <summary>Cursor position of the page</summary>
    Page = 0

    ''' <summary>Cursor position of the current window</summary>
    Window
End Enum
End Namespace
