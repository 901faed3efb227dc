' Contract for a drawable shape on top of IGraphicBase, covering size limits, appearance, mouse
' state and hit testing against its region.
Imports System.Drawing.Drawing2D

Namespace Shapes

    Public Interface IGraphicShape
        Inherits IGraphicBase
        ReadOnly Property MaxSize As Size
        ReadOnly Property MinSize As Size
        ReadOnly Property MinWidth As Integer
        ReadOnly Property MaxWidth As Integer
        ReadOnly Property MinHeight As Integer
        ReadOnly Property MaxHeight As Integer
        Property Opacity As Integer
        Property Visible As Boolean
        Property MouseCaptured As Boolean
        Property MouseOver As Boolean
        ReadOnly Property Snaped As Boolean
        Property BackColor As Color
        Property BordColor As Color
        ReadOnly Property Region As Region
        ReadOnly Property RegionPath As GraphicsPath
        ''' <summary>
        ''' The two overloads test visibility against either a rectangle or a single point.
        ''' </summary>
        Function IsVisible(ByVal rect As Rectangle) As Boolean
        Function IsVisible(ByVal e As Point) As Boolean
        ''' <summary>
        ''' Reports where the mouse lies relative to the shape as a MouseInShape value, not a plain
        ''' Boolean.
        ''' </summary>
        Function MouseInRegion(ByVal e As MouseEventArgs) As Edit.Enums.MouseInShape
    End Interface

End Namespace
