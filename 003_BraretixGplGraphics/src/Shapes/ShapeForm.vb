' Shape outline kinds; Rectangle takes value zero and is the default.
Namespace Shapes

    Public Enum ShapeForm
        Rectangle
        ForwardFlag
        BackwardFlag
        ForwardTag
        BackwardTag
        Ellips
        Triangle
    End Enum

End Namespace
