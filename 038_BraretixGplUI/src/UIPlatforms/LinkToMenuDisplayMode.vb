Namespace UIPlatforms
''' <summary>
''' Chooses which port side shows the link-to menu.
''' </summary>
Public Enum LinkToMenuDisplayMode
    ''' <summary>
    ''' Stored as 0 to 2; AlwaysDisplay covers both sides.
    ''' </summary>
    DisplayOnInput = 0
    DisplayOnOutput = 1
    AlwaysDisplay = 2
    ''' <summary>
    ''' On an input port of the top-level drawing only (not inside a composite block).
    ''' </summary>
    FirstLevelOnly = 3
End Enum

Public Delegate Sub LinkToMenuToolClickedCallback(ByVal sender As Object, ByVal e As LinkToMenuToolClickedEventArgs)
End Namespace
