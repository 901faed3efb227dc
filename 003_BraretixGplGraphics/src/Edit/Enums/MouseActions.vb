Namespace Edit.Enums
''' <summary>Possible actions design with the mouse</summary>
<Flags()>
Public Enum MouseActions
    ''' <summary>No action</summary>
    No = &H0
    ''' <summary>Add a link to input port</summary>
    LinkInputPort = 1 << 0
    ''' <summary>Add a link in output port</summary>
    LinkOutputPort = 1 << 1
    ''' <summary>Resize the west part of shape</summary>
    ResizeItemWestSide = 1 << 2
    ''' <summary>Resize the east part of shape</summary>
    ResizeItemEastSide = 1 << 3
    ''' <summary>Resize the north part of shape</summary>
    ResizeItemNorthSide = 1 << 4
    ''' <summary>Resize the south part of shape</summary>
    ResizeItemSouthSide = 1 << 5
    ''' <summary>Resize the north-west part of shape</summary>
    ResizeItemNorthWestSide = ResizeItemNorthSide Or ResizeItemWestSide
    ''' <summary>Resize the north-east part of shape</summary>
    ResizeItemNorthEastSide = ResizeItemNorthSide Or ResizeItemEastSide
    ''' <summary>Resize the south-west part of shape</summary>
    ResizeItemSouthWestSide = ResizeItemSouthSide Or ResizeItemWestSide
    ''' <summary>Resize the south-east part of shape</summary>
    ResizeItemSouthEastSide = ResizeItemSouthSide Or ResizeItemEastSide
    ''' <summary>Move one or several items</summary>
    MoveItems = 1 << 6
    ''' <summary>Select one or several items</summary>
    SelectItems = 1 << 7
    ''' <summary>Displace (change input port)</summary>
    RelinkInputPort = 1 << 8
    ''' <summary>Displace (change output port)</summary>
    RelinkOutputPort = 1 << 9
    LeftBorderSelected = ResizeItemWestSide
    RightBorderSelected = ResizeItemEastSide
    TopBorderSelected = ResizeItemNorthSide
    BottomBorderSelected = ResizeItemSouthSide
    ResizeLeftSide = ResizeItemWestSide
    ResizeRightSide = ResizeItemEastSide
    ResizeBottomSide = ResizeItemSouthSide
    ResizeTopLeftRightAndBottonSide = ResizeItemWestSide Or ResizeItemEastSide Or ResizeItemNorthSide Or ResizeItemSouthSide
    LinkItems = LinkInputPort Or LinkOutputPort Or RelinkInputPort Or RelinkOutputPort
End Enum
End Namespace
