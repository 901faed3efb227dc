' Codes for the kinds of graphic object, numbered 1 through 25 without gaps; no member equals 0,
' so a default, unassigned ShapeTypes value matches none of them.
Namespace Edit.Enums
''' <summary>Types of graphic objects</summary>
Public Enum ShapeTypes
    Shape = 1
    Block = 2
    SingleInput = 3
    SingleOutput = 4
    TextShape = 5
    Link = 6
    InputPort = 7
    OutputPort = 8
    SingleInputPort = 9
    SingleOutputPort = 10
    ReferenceInputPort = 11
    ReferenceOutputPort = 12
    CompressedBlock = 13
    Control = 14
    OutGoingTag = 15
    IncomingTag = 16
    SubRoutine = 17
    Compound = 18
    Comment = 19
    RotateText = 20
    graphic = 21
    OtherDrawing = 22
    OperatorLine = 23
    [Operator] = 24
    OperatorWiring = 25
End Enum
End Namespace
