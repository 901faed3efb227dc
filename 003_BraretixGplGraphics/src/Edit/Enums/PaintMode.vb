Namespace Edit.Enums
''' <summary>Paint options</summary>
<Flags()>
Public Enum PaintMode
    ''' <summary>No paint</summary>
    None = &H0

    ''' <summary>Start the shadow shape filling</summary>
    Shadow = 1 << 0

    ''' <summary>End the shadow shape filling</summary>
    AntiShadow = 1 << 1
End Enum
End Namespace
