Namespace Panes
''' <summary>
''' Determine the pane display mode
''' </summary>
Public Enum ProjectExplorerDisplayMode
    ''' <summary>
    ''' Equals 3. It may be declared before its operands because enum members may refer to each
    ''' other.
    ''' </summary>
    ShowAll = ShowCustomBlockOnly Or ShowPagesOnly

    ''' <summary>
    ''' Show only the pages and wrapped block composing the project
    ''' </summary>
    ShowPagesOnly = 1

    ''' <summary>
    ''' Show only the custom blocks and wrapped block composing the project
    ''' </summary>
    ShowCustomBlockOnly = 2

End Enum
End Namespace
