' Block shape reduced to one row with no header or bottom strip, which paints its model's
' DisplayText inside the client area. The public four-argument constructor lets subclasses such as
' IncomingTag pass their own shape type. PaintOnBody draws either plain text or FormatManager
' output, and with PrintRoundValue set it shows rounded text, highlighting it when rounding
' changed it.
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes.Blocks
Public Class SingleOutput
    Inherits Block

    Public Sub New(block As Model.Shapes.Blocks.Block,
                          gManager As GlobalManager,
                          rounder As Integer)
        Me.New(block, gManager, Math.Min(2, rounder), Enums.ShapeTypes.SingleOutput)
    End Sub

    Public Sub New(block As Model.Shapes.Blocks.Block,
                   gManager As GlobalManager,
                   rounder As Integer,
                   index As Enums.ShapeTypes)
        MyBase.New(block, gManager, Math.Min(2, rounder), index)
        ' Zeroing header and bottom before resizing leaves only the single-port row height from
        ' the manager; the width stays, and ports are laid out again for the new height.
        HeaderHeight = 0
        BottomHeight = 0
        Location = gManager.PointManager.GetSnapPoint(Location)
        Size = New Drawing.Size(Size.Width, gManager.Size(Enums.Sizes.SinglePortBlock).Height)
        UpdatePortLocation()
        MinimumWidth = 36
        BackColor = gManager.ColorManager.Color(Enums.Colors.ShapeFieldBack)
    End Sub

    Protected Overrides Sub PaintOnBody(g As Drawing.Graphics, paintZoom As Boolean)
        MyBase.PaintOnBody(g, paintZoom)

        If Not paintZoom Then
            ' The cast assumes the model behind this shape implements ISingleOutput.
            Dim block1 As ISingleOutput = CType(Me.LogicObject, ISingleOutput)
            Dim area As Drawing.Rectangle = Me.GetClientArea()

            ' Only models that also implement IFormattedSingleOutput get formatting; others show
            ' DisplayText as is.
            If TypeOf LogicObject Is IFormattedSingleOutput Then
                Dim ft As FormatManager.FormatedText = GlobalManager.FormatManager.GetFormatedValue(block1.DisplayText,
                                                                 Me.GetTextFormat(CType(block1, IFormattedSingleOutput)))
                ' Rounded text is drawn in blue only when it differs from the unrounded formatted
                ' text, and in the normal foreground brush otherwise.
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
    ''' Any format without "{0}", including null or empty, is replaced by "{0}", so a format of "kg"
    ''' would show just the value, while "{0} kg" is kept.
    ''' </summary>
    Private Function GetTextFormat(output As IFormattedSingleOutput) As String

        Dim format As String = output.TextFormat

        If String.IsNullOrEmpty(format) OrElse
           Not format.Contains("{0}") Then

            Return "{0}"

        End If

        Return format


    End Function
End Class
End Namespace
