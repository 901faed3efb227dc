Namespace Edit.Enums
''' <summary>Different types of point use in the paint viewer</summary>
Public Enum Points
    ''' <summary>Initial dynamic mouse down </summary>
    DynamicMouseDown = 0

    ''' <summary>Initial up snapsize point</summary>
    SnapUp = 1

    ''' <summary>Initial start window point</summary>
    Start = 2

    ''' <summary>Location point</summary>
    Location = 3

    ''' <summary>Initial mouse down point </summary>
    MouseDown = 4

    ''' <summary>Current moving point</summary>
    MoveImage = 5
End Enum
End Namespace
