' Draws a property-grid value cell for an expression-backed property: the background, an optional
' preview square, the value text, and status icons at the right edge. OnDraw takes its text from
' DisplayString. When HasPreviewArea is True, it raises DrawPreviewArea so a handler paints the
' square; subclasses override those two members to change the text and turn the square on. The
' drawing uses m_Grid for font and colours, and ExpressionProperty for the value, the expression
' and the error flag.
Imports VisualHint.SmartPropertyGrid
Imports System.Drawing
Imports Braretix.Shared.Properties

Namespace PropertyGrid
Public Class BaseExpressionLook
    Inherits PropertyLook

    Private Const PreviewAreaWidth As Integer = 20

    Private m_propEnum As PropertyEnumerator
    Private m_ExpressionFormulaProperty As IExpressionFormulaProperty

    Private m_Grid As VisualHint.SmartPropertyGrid.PropertyGrid

    ''' <summary>
    ''' Raised by OnDraw with the grid as sender and the bounds of the square to paint into.
    ''' </summary>
    Public Event DrawPreviewArea(ByVal sender As Object, ByVal e As DrawPreviewAreaArgs)

    Public Property ExpressionProperty() As IExpressionFormulaProperty
        Get
            Return Me.m_ExpressionFormulaProperty
        End Get
        Set(ByVal Value As IExpressionFormulaProperty)
            Me.m_ExpressionFormulaProperty = Value
        End Set
    End Property

    ''' <summary>
    ''' False here, so no square is reserved; a subclass returns True to get one and receive the
    ''' DrawPreviewArea event.
    ''' </summary>
    Public Overridable ReadOnly Property HasPreviewArea() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Grid() As VisualHint.SmartPropertyGrid.PropertyGrid
        Get
            Return Me.m_Grid
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Overrides Sub OnDraw(ByVal graphics As System.Drawing.Graphics, ByVal valueRect As System.Drawing.Rectangle, ByVal textColor As System.Drawing.Color, ByVal propEnum As VisualHint.SmartPropertyGrid.PropertyEnumerator, ByVal drawAnotherString As String, ByVal multipleTexts As Boolean, ByVal drawValueIn As VisualHint.SmartPropertyGrid.PropertyValue.DrawValueIn)

        ' The image is assigned below before use.
        Dim img As Bitmap = Nothing
        Dim str As String = Me.DisplayString
        Dim sizeF As SizeF = graphics.MeasureString(str, Me.m_Grid.Font)
        Dim solidBrush As SolidBrush = New SolidBrush(Me.m_Grid.GridBackColor)
        Dim solidBrush2 As SolidBrush = New SolidBrush(textColor)

        graphics.FillRectangle(solidBrush, valueRect)
        ' Zero-size anchor one pixel in from the left, whose Right serves as the x cursor. With
        ' Left 100 the text starts at 102; with a preview, the square is painted at 103 to 123 and
        ' the text starts at 127.
        Dim valueRect2 As Rectangle = New Rectangle(valueRect.Left + 1, valueRect.Top, 0, 0)

        If Me.HasPreviewArea Then
            'fill prev area
            valueRect2 = New Rectangle(valueRect2.Right + 2, valueRect.Top + 2, BaseExpressionLook.PreviewAreaWidth, valueRect.Height - 4)
            RaiseEvent DrawPreviewArea(Me.m_Grid, New DrawPreviewAreaArgs(Me, graphics, valueRect2))
            valueRect2 = New Rectangle(valueRect2.Left + 3, valueRect2.Top, BaseExpressionLook.PreviewAreaWidth, valueRect2.Height)
        End If

        'Paint the text
        valueRect2 = New Rectangle(valueRect2.Right + 1, CInt(CDbl(valueRect.Top) + CDbl(valueRect.Height - sizeF.Height) * 0.5), CInt(CDbl(Math.Min(sizeF.Width, CSng(valueRect.Right - valueRect2.Right)))), CInt(CDbl(sizeF.Height)))
        ' The text is centred vertically: a 14-pixel line in a 20-pixel cell starts 3 pixels below
        ' the top. DrawString receives only the top-left point.
        graphics.DrawString(str, Me.m_Grid.Font, solidBrush2, New Point(valueRect2.Left, valueRect2.Top))

        'build up mode image on right
        If Not Me.ExpressionProperty Is Nothing AndAlso Not Me.ExpressionProperty.Expression Is Nothing AndAlso Me.ExpressionProperty.IsExpressionInError Then
            img = My.Resources.ModeError
            Dim modeImg As Bitmap = My.Resources.HasExpression
            ' The HasExpression bitmap is loaded only for its width, so the error icon sits left
            ' of the mode icon. With 16-pixel icons and a right edge of 300, the cleared strip
            ' starts at 261 and is 20 wide.
            valueRect2 = New Rectangle(valueRect.Right - img.Width - modeImg.Width - 7, valueRect.Top, img.Width + 4, valueRect.Height)
            modeImg.Dispose()
            graphics.FillRectangle(solidBrush, valueRect2)
            valueRect2 = New Rectangle(valueRect2.Left, CInt(CDbl(valueRect.Top) + CDbl(valueRect.Height - CDbl(img.Height)) * 0.5), img.Width, img.Height)
            graphics.DrawImage(img, valueRect2)
            img.Dispose()
        End If


        'Select case between HasValue or HasExpression mode
        If Me.m_ExpressionFormulaProperty Is Nothing OrElse Me.m_ExpressionFormulaProperty.Expression Is Nothing Then
            img = My.Resources.HasValue
        Else
            img = My.Resources.HasExpression
        End If
        ' The mode icon is right-aligned with a 4-pixel margin: a 16-pixel icon clears 280 to 300
        ' and is drawn at 280.
        valueRect2 = New Rectangle(valueRect.Right - img.Width - 4, valueRect.Top, img.Width + 4, valueRect.Height)
        graphics.FillRectangle(solidBrush, valueRect2)

        valueRect2 = New Rectangle(valueRect.Right - img.Width - 4, CInt(CDbl(valueRect.Top) + CDbl(valueRect.Height - CDbl(img.Height)) * 0.5), img.Width, img.Height)
        graphics.DrawImage(img, valueRect2)
        img.Dispose()
        solidBrush.Dispose()
        solidBrush2.Dispose()
    End Sub

    Public Overrides ReadOnly Property DisplayString() As String
        Get
            ' Empty with no property or a Nothing value; otherwise the value's own ToString.
            If Me.ExpressionProperty Is Nothing OrElse Me.ExpressionProperty.Value Is Nothing Then Return ""
            Return Me.ExpressionProperty.Value.ToString
        End Get
    End Property

    ''' <summary>
    ''' Checked in order: ModeNone with no property, then HasExpression, then HasValue; a property
    ''' with neither an expression nor a value throws.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayModeImage() As Bitmap
        Get
            If Me.ExpressionProperty Is Nothing Then
                Return My.Resources.ModeNone
            ElseIf Not Me.ExpressionProperty.Expression Is Nothing Then
                Return My.Resources.HasExpression
            ElseIf Not Me.m_ExpressionFormulaProperty.Value Is Nothing Then
                Return My.Resources.HasValue
            End If
            Throw New Exception("ExpressionProperty is not initialized with an Expression or a Value.")
        End Get
    End Property

End Class
End Namespace
