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
    ''' <summary> No move requested. </summary>
    None
End Enum
End Namespace
