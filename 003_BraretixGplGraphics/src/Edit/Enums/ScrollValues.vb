Namespace Edit.Enums
''' <summary>Type of scrolling</summary>
Public Enum ScrollValues
    ''' <summary>Scroll from one centre from one client to center of another</summary>
    ValueToValue

    ''' <summary>Scroll from one centre to another</summary>
    CenterToCenter

    ''' <summary>Minimum scroll</summary>
    ToMinumum

    ''' <summary>Maximum scroll</summary>
    ToMaximum
End Enum
End Namespace
