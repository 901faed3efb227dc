Namespace Graphics.TrendLog

    ''' <summary>
    ''' Represents a specialized <see cref="Command">Command</see> that 
    ''' is associated with a zoom rectangle modification.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RectangleCommand
        Inherits [Command]

        ''' <summary>
        ''' Creates a new command
        ''' </summary>
        ''' <param name="owner">The owner that notified the command</param>
        ''' <param name="undoRect">The rectangle before modification</param>
        ''' <param name="doRectangle">The rectangle after modification</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As TrendLogManager, ByVal undoRect As RectangleF, ByVal doRectangle As RectangleF)
            MyBase.New(owner)

            Me.UndoRectangle = undoRect
            Me.DoRectangle = doRectangle
        End Sub

        ''' <summary>
        ''' Gets or sets the rectangle before the modification
        ''' </summary>
        ''' <remarks></remarks>
        Public Property UndoRectangle() As RectangleF

        ''' <summary>
        ''' Gets or sets the rectangle after the modification
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DoRectangle() As RectangleF

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to undo the operation stored in the current
        ''' instance. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Undo()
            ' Undo and Do only assign the stored rectangles; no other state is captured.
            Owner.ZoomRectangle = Me.UndoRectangle
        End Sub

        ''' <summary>
        ''' In sub classes, represents the code used
        ''' to redo the operation stored in the current
        ''' instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub [Do]()
            Owner.ZoomRectangle = Me.DoRectangle
        End Sub

        ''' <summary>
        ''' Replaces both stored rectangles with their mapped versions, so calling Convert twice
        ''' maps them twice. PlanMapInfo.SourceToTarget orders the Y corners, so the stored heights
        ''' stay non-negative.
        ''' </summary>
        Public Overrides Sub Convert(ByVal value As Braretix.Win.Graphics.TrendLog.PlanMapInfo)
            Me.DoRectangle = value.SourceToTarget(Me.DoRectangle)
            Me.UndoRectangle = value.SourceToTarget(Me.UndoRectangle)
        End Sub
    End Class
End Namespace
