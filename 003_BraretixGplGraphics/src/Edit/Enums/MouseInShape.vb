Namespace Edit.Enums
''' <summary>List of different mouse events in shape</summary>
''' <remarks>This list contains the possible actions of mouse on the shape area, port shape and shape parts.</remarks>
<Flags()>
Public Enum MouseInShape
    ''' <summary>Mouse is pointing outside a shape</summary>
    OutSide = 1 << 0
    ''' <summary>Mouse is pointing inside a shape</summary>
    InSide = 1 << 1
    ''' <summary>Mouse has hovered on input port</summary>
    InputPort = 1 << 2
    ''' <summary>Mouse has hovered on output port</summary>
    OutputPort = 1 << 3
    ''' <summary>Mouse has hovered on left handle</summary>
    MoveWest = 1 << 4
    ''' <summary>Mouse has hovered on right handle</summary>
    MoveEast = 1 << 5
    ''' <summary>Mouse has hovered on top handle</summary>
    MoveNorth = 1 << 6
    ''' <summary>Mouse has hovered on bottom handle</summary>
    MoveSouth = 1 << 7
    ''' <summary>Mouse has hovered on left-top handle</summary>
    MoveNorthWest = MoveNorth Or MoveWest
    ''' <summary>Mouse has hovered on left-bottom handle</summary>
    MoveSouthWest = MoveSouth Or MoveWest
    ''' <summary>Mouse has hovered on right-top handle</summary>
    MoveNorthEast = MoveNorth Or MoveEast
    ''' <summary>Mouse has hovered on right-bottom handle</summary>
    MoveSouthEast = MoveSouth Or MoveEast
    ''' <summary>Mouse is on the top of shape (shape header) without handle</summary>
    ShapeHeader = 1 << 8
    ''' <summary>Mouse is on bottom of shape without handle</summary>
    ShapeBottom = 1 << 9
    ''' <summary>Mouse is pointing on input side of link</summary>
    LinkInputSide = 1 << 10
    ''' <summary>Mouse is pointing on output side of link</summary>
    LinkOutputSide = 1 << 11
    ''' <summary>Mouse is pointing on the body (vertical part) of a link</summary>
    ''' <remarks>This method allow the relink line</remarks>
    VerticalLinkBody = 1 << 12
    ''' <summary>Mouse is pointing on the body (horizontal part) of a link</summary>
    ''' <remarks>This method allow the relink line</remarks>
    HorizontalLinkBody = 1 << 13
    ''' <summary>Mouse is pointing on input side and moving a link</summary>
    LinkMovingSideInput = 1 << 14
    ''' <summary>Mouse is pointing on output side and moving a link</summary>
    LinkMovingSideOutput = 1 << 15
    ''' <summary>Mouse is pointing on relink and moving a link</summary>
    RelinkMoving = 1 << 16
    ' The names the callers also use. The masks taken off before a compare hold InSide, so a
    ' hit such as InSide Or InputPort compares equal to InputPort.
    LinkBody = InSide
    ConnectorPart = InSide
    Region = InSide
    CreatingRegionLeftInput = InSide
    Left = MoveWest
    Right = MoveEast
    Altitude = MoveNorth
    Elevation = MoveSouth
    Longitude = MoveWest
    Latitude = MoveEast
    MoveSubRegion = MoveWest Or MoveEast Or MoveNorth Or MoveSouth
    LinkMovingSide = LinkMovingSideInput Or LinkMovingSideOutput
    VerticalHorizontalBody = VerticalLinkBody Or HorizontalLinkBody
    SelectionSubRegion = 1 << 17
    IsBlock = 1 << 18
    IsArc = 1 << 19
    ' Any hit on a shape or a link.
    LinkSubRegion = ((1 << 20) - 1) And Not OutSide
End Enum
End Namespace
