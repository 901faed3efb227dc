''' <summary>
''' The kind of build an application is. Alpha and Beta builds show their name in the main window
''' title and ask the user to accept the disclaimer at startup.
''' </summary>
Public Enum ReleaseMode
    Release
    Alpha
    Beta
    Gfx
End Enum
