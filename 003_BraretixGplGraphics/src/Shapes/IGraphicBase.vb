Namespace Shapes

    ''' <summary>
    ''' The placement of a graphic item: its bounds, edges, location and size.
    ''' </summary>
    Public Interface IGraphicBase
        Property Bounds As Rectangle
        Property Location As Point
        Property Size As Size
        Property Left As Integer
        Property Top As Integer
        Property Right As Integer
        Property Bottom As Integer
        Property Width As Integer
        Property Height As Integer
    End Interface

End Namespace
