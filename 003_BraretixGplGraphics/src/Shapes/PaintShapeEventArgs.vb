' Carries the graphics context and clip rectangle of a paint call, plus three read-only flags
' fixed at construction: whether to paint the contour, the shadow and the zoomed view.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Shapes
    Public Class PaintShapeEventArgs
        Inherits PaintEventArgs

        Public ReadOnly Property Contour() As Boolean
        Public ReadOnly Property Shadow() As Boolean
        Public ReadOnly Property Zoom() As Boolean

        Public Sub New(ByVal g As System.Drawing.Graphics, ByVal clipRect As Rectangle, ByVal paintContour As Boolean, ByVal paintShadow As Boolean, ByVal paintZoom As Boolean)
            MyBase.New(g, clipRect)
            Contour = paintContour
            Shadow = paintShadow
            Zoom = paintZoom
        End Sub
    End Class
End Namespace
