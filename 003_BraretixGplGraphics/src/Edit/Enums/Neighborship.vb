Namespace Edit.Enums
''' <summary>Possible neighborships between a shape and a link section</summary>
''' <remarks>This enumeration allow to adjust the bandwith on narrow shape case</remarks>
<Flags()>
Public Enum Neighborship
    ''' <summary>No neighborship, it means that the shape area of intersection is negative</summary>
    ''' <remarks>This value isn't provided by the <c>GridComponent</c></remarks>
    None = 0

    ''' <summary>Point is facing the shape top part</summary>
    Top = 1 << 0

    ''' <summary>Point is facing the shape bottom part</summary>
    Bottom = 1 << 1

    ''' <summary>Point is facing the shape center part</summary>
    Center = 1 << 2
End Enum
End Namespace
