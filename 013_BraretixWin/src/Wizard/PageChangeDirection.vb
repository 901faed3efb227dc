Namespace Wizard
''' <summary>
''' Enumeration of page change direction
''' </summary>
Public Enum PageChangeDirection
    ''' <summary>
    ''' Backward change
    ''' </summary>
    Backward
    ''' <summary>
    ''' Forward change
    ''' </summary>
    Forward
End Enum
End Namespace
