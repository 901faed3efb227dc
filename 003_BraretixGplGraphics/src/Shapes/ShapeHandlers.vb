' Computes the small resize handles around a shape, adds them to a drawing path, and maps a mouse
' point to the resize direction of the handle under it. SetHandlerRegion must run before the other
' two methods, which read the rectangles it stores.
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports System.Drawing.Drawing2D
Imports System.Drawing

Namespace Shapes
    Public Class ShapeHandlers
        Private m_HandlerRegion As New Dictionary(Of Edit.Enums.ShapeHandlers, RectangleF)
        Private m_Owner As Shape

        Public ReadOnly Property HandlerRegion() As Dictionary(Of Edit.Enums.ShapeHandlers, RectangleF)
            Get
                Return m_HandlerRegion
            End Get
        End Property

        Public ReadOnly Property Owner() As Shape
            Get
                Return m_Owner
            End Get
        End Property

        ''' <summary>
        ''' Handles are 6 units square. The left and right handles sit 2 units outside the middle of
        ''' each side. The top, bottom and corner handles are added only when the owner is
        ''' vertically resizable, and the corner handles touch the rectangle with no gap. Example:
        ''' value (10, 20, 100, 40) places Left at (2, 37) and Right at (112, 37).
        ''' </summary>
        Public Sub SetHandlerRegion(ByVal value As RectangleF)
            Dim handlerSize As Single = 6
            Dim delta As Single = handlerSize / 2
            ' Clearing first drops top, bottom and corner handles left from an earlier call once
            ' the owner is no longer vertically resizable.
            HandlerRegion.Clear()
            HandlerRegion.Item(Edit.Enums.ShapeHandlers.Left) = New Rectangle(value.X - handlerSize - 2, value.Y - delta + value.Height / 2, handlerSize, handlerSize)
            HandlerRegion.Item(Edit.Enums.ShapeHandlers.Right) = New Rectangle(value.X + value.Width + 2, value.Y - delta + value.Height / 2, handlerSize, handlerSize)

            If Owner IsNot Nothing AndAlso Owner.VerticallyResizable Then
                HandlerRegion.Item(Edit.Enums.ShapeHandlers.Top) = New Rectangle(value.X - delta + value.Width / 2, value.Y - handlerSize - 2, handlerSize, handlerSize)
                HandlerRegion.Item(Edit.Enums.ShapeHandlers.Bottom) = New Rectangle(value.X - delta + value.Width / 2, value.Y + value.Height + 2, handlerSize, handlerSize)
                HandlerRegion.Item(Edit.Enums.ShapeHandlers.LeftTop) = New Rectangle(value.X - handlerSize - 0, value.Y - handlerSize - 0, handlerSize, handlerSize)
                HandlerRegion.Item(Edit.Enums.ShapeHandlers.RightTop) = New Rectangle(value.X + value.Width + 0, value.Y - handlerSize - 0, handlerSize, handlerSize)
                HandlerRegion.Item(Edit.Enums.ShapeHandlers.LeftBottom) = New Rectangle(value.X - handlerSize - 0, value.Y + value.Height + 0, handlerSize, handlerSize)
                HandlerRegion.Item(Edit.Enums.ShapeHandlers.RightBottom) = New Rectangle(value.X + value.Width + 0, value.Y + value.Height + 0, handlerSize, handlerSize)
            End If
        End Sub

        Public Sub AddHandlerRegionToPath(ByVal path As GraphicsPath)
            ' Each handle adds an outer circle and a half-size circle offset by 0.5 from its
            ' top-left corner.
            For Each r As RectangleF In HandlerRegion.Values
                path.AddEllipse(r)
                path.AddEllipse(New RectangleF(r.X + 0.5, r.Y + 0.5, r.Width / 2, r.Height / 2))
            Next
        End Sub

        ''' <summary>
        ''' Returns the direction of the first handle, in dictionary order, that contains the point,
        ''' combined with InSide. If no handle contains it, the result is OutSide.
        ''' </summary>
        Public Function IsMoveHandleTouched(ByVal e As Point) As MouseInShape
            For Each key As Edit.Enums.ShapeHandlers In HandlerRegion.Keys
                If HandlerRegion.Item(key).Contains(e) Then
                    Return GetMouseInShapeItem(key) Or MouseInShape.InSide
                End If
            Next
            Return MouseInShape.OutSide
        End Function

        Private Function GetMouseInShapeItem(ByVal key As Edit.Enums.ShapeHandlers) As MouseInShape
            Select Case key
                Case Edit.Enums.ShapeHandlers.Bottom : Return MouseInShape.MoveSouth
                Case Edit.Enums.ShapeHandlers.Left : Return MouseInShape.MoveWest
                Case Edit.Enums.ShapeHandlers.LeftBottom : Return MouseInShape.MoveSouthWest
                Case Edit.Enums.ShapeHandlers.LeftTop : Return MouseInShape.MoveNorthWest
                Case Edit.Enums.ShapeHandlers.Right : Return MouseInShape.MoveEast
                Case Edit.Enums.ShapeHandlers.RightBottom : Return MouseInShape.MoveSouthEast
                Case Edit.Enums.ShapeHandlers.RightTop : Return MouseInShape.MoveNorthEast
                ' Among the handles SetHandlerRegion places, only Top reaches this branch.
                Case Else : Return MouseInShape.MoveNorth
            End Select
        End Function

        Public Sub New(ByVal owner As Shape)
            m_Owner = owner
        End Sub
    End Class
End Namespace
