' Draws the value cell for an event property whose value is an expression function. The cell shows
' the function text on one line, an error icon when the function holds an exception, and a mode
' icon at the right edge. AttachProperty must run before OnDraw, since it supplies the grid whose
' font and colours are used and the function that is shown.
Imports VisualHint.SmartPropertyGrid
Imports System.Drawing
Imports Braretix.Shared.Properties

Namespace PropertyGrid
Public Class EventLook

    Inherits PropertyLook

    ''' <summary>
    ''' Gap in pixels at the left of the text and on each side of the mode icon.
    ''' </summary>
    Private Const MarginWidth As Integer = 2

    Private m_Expression As IExpressionFunctionProperty

    Private m_Grid As VisualHint.SmartPropertyGrid.PropertyGrid

    Public Property ExpressionFunction() As IExpressionFunctionProperty
        Get
            Return Me.m_Expression
        End Get
        Set(ByVal Value As IExpressionFunctionProperty)
            Me.m_Expression = Value
        End Set
    End Property

    Public ReadOnly Property Grid() As VisualHint.SmartPropertyGrid.PropertyGrid
        Get
            Return Me.m_Grid
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Overrides Sub OnDraw(ByVal graphics As System.Drawing.Graphics, ByVal valueRect As System.Drawing.Rectangle, ByVal textColor As System.Drawing.Color, ByVal propEnum As VisualHint.SmartPropertyGrid.PropertyEnumerator, ByVal drawAnotherString As String, ByVal multipleTexts As Boolean, ByVal drawValueIn As VisualHint.SmartPropertyGrid.PropertyValue.DrawValueIn)
        Dim img As Bitmap = Nothing
        Dim str As String = Me.DisplayString
        Dim sizeF As SizeF = graphics.MeasureString(str, Me.m_Grid.Font)
        Dim solidBrush As SolidBrush = New SolidBrush(Me.m_Grid.GridBackColor)
        Dim solidBrush2 As SolidBrush = New SolidBrush(textColor)
        graphics.FillRectangle(solidBrush, valueRect)
        ' The text starts two margins in: with valueRect.Left 100 it is drawn at x 104, centred
        ' vertically in the cell.
        Dim valueRect2 As Rectangle = New Rectangle(valueRect.Left + MarginWidth, valueRect.Top, 0, 0)
        'Paint the text
        valueRect2 = New Rectangle(valueRect2.Right + MarginWidth, CInt(CDbl(valueRect.Top) + CDbl(valueRect.Height - sizeF.Height) * 0.5), CInt(CDbl(Math.Min(sizeF.Width, CSng(valueRect.Right - valueRect2.Right)))), CInt(CDbl(sizeF.Height)))
        graphics.DrawString(str, Me.m_Grid.Font, solidBrush2, New Point(valueRect2.Left, valueRect2.Top))

        'build up mode image on right
        If Me.ExpressionFunction?.ExpressionException IsNot Nothing Then
            img = My.Resources.ModeError
            Dim modeImg As Bitmap = My.Resources.HasExpression
            ' The HasExpression bitmap is loaded only for its width, placing the error icon left
            ' of the mode icon. With 16-pixel icons and a right edge of 300, the cleared strip
            ' starts at 261 and is 20 wide.
            valueRect2 = New Rectangle(valueRect.Right - img.Width - modeImg.Width - 7, valueRect.Top, img.Width + MarginWidth * 2, valueRect.Height)
            modeImg.Dispose()
            graphics.FillRectangle(solidBrush, valueRect2)
            valueRect2 = New Rectangle(valueRect2.Left, CInt(CDbl(valueRect.Top) + CDbl(valueRect.Height - CDbl(img.Height)) * 0.5), img.Width, img.Height)
            graphics.DrawImage(img, valueRect2)
            img.Dispose()
        End If

        'Select case between HasValue or HasExpression mode
        If Me.m_Expression Is Nothing OrElse Me.m_Expression.Expression Is Nothing Then
            img = My.Resources.HasValue
        Else
            img = My.Resources.HasExpression
        End If
        ' The mode icon is right-aligned: a 16-pixel icon clears 280 to 300 and is drawn at 280.
        valueRect2 = New Rectangle(valueRect.Right - img.Width - MarginWidth * 2, valueRect.Top, img.Width + MarginWidth * 2, valueRect.Height)
        graphics.FillRectangle(solidBrush, valueRect2)

        valueRect2 = New Rectangle(valueRect2.Left, CInt(CDbl(valueRect.Top) + CDbl(valueRect.Height - CDbl(img.Height)) * 0.5), img.Width, img.Height)
        graphics.DrawImage(img, valueRect2)
        img.Dispose()
        solidBrush.Dispose()
        solidBrush2.Dispose()
    End Sub

    Public Overrides Sub AttachProperty(ByVal propEnum As VisualHint.SmartPropertyGrid.PropertyEnumerator)
        ' Both fields are set before the base call, so OnDraw has its grid and DisplayString its
        ' function. The value is cast directly, so a value of another type throws here.
        Me.m_Grid = propEnum.Property.ParentGrid
        Me.m_Expression = CType(propEnum.Property.Value.GetValue, IExpressionFunctionProperty)
        MyBase.AttachProperty(propEnum)
    End Sub

    Public Overrides ReadOnly Property DisplayString() As String
        Get
            If Me.ExpressionFunction?.Expression?.Text Is Nothing OrElse String.IsNullOrEmpty(Me.ExpressionFunction?.Expression?.Text) Then
                Return String.Empty
            End If
            ' Only CR-LF pairs are removed, joining lines with no space: "a()" and "b()" on two
            ' lines show as "a()b()".
            Return Me.ExpressionFunction.Expression.Text.Replace(vbCrLf, String.Empty)
        End Get
    End Property

    Public Overridable ReadOnly Property DisplayModeImage() As Bitmap
        Get
            ' Always HasExpression, whatever the function holds.
            Return My.Resources.HasExpression
        End Get
    End Property

End Class
End Namespace
