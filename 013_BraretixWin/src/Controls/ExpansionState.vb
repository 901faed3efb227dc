Option Explicit On
Option Strict On


Namespace Controls
    ''' <summary>
    ''' Specifies whether the object is expanded or collapsed
    ''' </summary>
    Public Enum ExpansionState
        ''' <summary>
        ''' Specifies that the object is collapsed
        ''' </summary>
        Collapsed

        ''' <summary>
        ''' Specifies that the object is expanded
        ''' </summary>
        Expanded
    End Enum
End Namespace
