' Names the size entries a manager looks up, as Size(Sizes.Page) does in the thumbnail; values run
' 0 through 16 without gaps.
Namespace Edit.Enums
''' <summary>Sizes used by the graphic editor</summary>
Public Enum Sizes
    Grid = 0
    WorkSpace = 1
    BackGround = 2
    Page = 3
    Client = 4
    Window = 5
    PictureBox = 6
    Port = 7
    SinglePortBlock = 8
    Image = 9
    Intersection = 10
    TurnWeight = 11
    LinkPath = 12
    MinShapeSize = 13
    MaxShapeSize = 14
    MinBlockSize = 15
    MaxBlockSize = 16
End Enum
End Namespace
