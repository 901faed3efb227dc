' Block shape reduced to one row with no header or bottom strip, which paints its model's
' DisplayText inside the client area. The constructors set this geometry, and the protected one
' lets subclasses such as OutGoingTag pass their own shape type. PaintOnBody chooses between plain
' text, formatted text, and formatted text with rounding highlighted, and GetTextFormat makes sure
' any format handed to FormatManager contains a "{0}" placeholder.
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Utils
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes.Blocks
Public Class SingleInput
    Inherits Block

    Public Sub New(block As Model.Shapes.Blocks.Block,
                          manager As GlobalManager,
                          rounder As Integer)
        Me.New(block, manager, Math.Min(2, rounder), Enums.ShapeTypes.SingleInput)
    End Sub

    Protected Sub New(block As Model.Shapes.Blocks.Block,
                      manager As GlobalManager,
                      rounder As Integer,
                      shapeType As Enums.ShapeTypes)
        MyBase.New(block, manager, Math.Min(2, rounder), shapeType)
        ' Header and bottom are zeroed before sizing, so the whole height is the single-port row
        ' taken from the manager; the width is kept, and port positions are recomputed for the new
        ' height.
        HeaderHeight = 0
        BottomHeight = 0
        Location = manager.PointManager.GetSnapPoint(Location)
        Size = New Drawing.Size(Size.Width, manager.Size(Enums.Sizes.SinglePortBlock).Height)
        UpdatePortLocation()
        MinimumWidth = 36
        BackColor = manager.ColorManager.Color(Enums.Colors.ShapeFieldBack)
    End Sub

    Protected Overrides Function GetPolygon(rect As Drawing.RectangleF) As Drawing.PointF()
        Return MyBase.GetPolygon(rect)
    End Function

    Protected Overrides Sub PaintOnBody(g As Drawing.Graphics, paintZoom As Boolean)
        MyBase.PaintOnBody(g, paintZoom)

        If Not paintZoom Then
            ' The cast requires every model drawn by this shape to implement ISingleInput.
            Dim block1 As ISingleInput = CType(Me.LogicObject, ISingleInput)
            Dim area As Drawing.Rectangle = Me.GetClientArea()

            ' Formatted models go through FormatManager with a format checked by GetTextFormat;
            ' other models draw DisplayText unchanged.
            If TypeOf LogicObject Is IFormattedSingleInput Then
                Dim ft As FormatManager.FormatedText = GlobalManager.FormatManager.GetFormatedValue(block1.DisplayText,
                                                                 Me.GetTextFormat(CType(block1, IFormattedSingleInput)))

                ' With PrintRoundValue on, the rounded text is shown, and it is drawn in blue
                ' whenever rounding changed it from the plain formatted text.
                If GlobalManager.PrintRoundValue = True Then
                    Dim drawingColor As Drawing.Brush = CType(IIf(ft.FormatedRoundedText <> ft._formatedText, Drawing.Brushes.Blue, GlobalManager.ColorManager.Brush(Enums.Colors.ShapeFore)), Drawing.Brush)
                    g.DrawString(ft.FormatedRoundedText,
                                 GlobalManager.FormatManager.Font(Enums.Fonts.Normal),
                                  drawingColor,
                                  area,
                                  GlobalManager.FormatManager(Enums.Formats.SingleField))
                Else
                    g.DrawString(ft._formatedText,
                                 GlobalManager.FormatManager.Font(Enums.Fonts.Normal),
                                 GlobalManager.ColorManager.Brush(Enums.Colors.ShapeFore),
                                 area,
                                 GlobalManager.FormatManager(Enums.Formats.SingleField))
                End If
            Else
                g.DrawString(block1.DisplayText,
                             GlobalManager.FormatManager.Font(Enums.Fonts.Normal),
                             GlobalManager.ColorManager.Brush(Enums.Colors.ShapeFore),
                             area,
                             GlobalManager.FormatManager(Enums.Formats.SingleField))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Falls back to "{0}" when the model's format is null, empty or lacks the placeholder: "{0} V"
    ''' is kept, while "V" becomes "{0}", which shows the bare value.
    ''' </summary>
    Private Function GetTextFormat(input As IFormattedSingleInput) As String
        Dim format As String = input.TextFormat

        If String.IsNullOrEmpty(format) OrElse
           Not format.Contains("{0}") Then

            Return "{0}"
        Else
            Return format
        End If
    End Function
End Class
End Namespace
