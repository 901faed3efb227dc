' Editor-side text shape that mirrors a model text shape. It reads text, the rich-text flag and
' fore color straight from the model, and copies border, back color, gradient and alignment into
' its own state. The model's PropertyChanged handler keeps these in step and re-raises every
' handled change except UseRtf. AdjustSize splits plain text into lines and PaintText draws them
' one fixed-height line at a time, fitting the shape's height to the line count; rich text goes to
' RichTextBoxDrawer. Fonts are shrunk on high-DPI screens, and only a font created for that is
' disposed here.
Imports System.ComponentModel

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Enums

Imports Braretix.Win.Controls


Namespace Shapes

    Public Class TextShape
        Inherits Shape

#Region " Constant"
        Private Const DefaultBorderWidth As Integer = 24
        ''' <summary>
        ''' Upper bound on height applied by the Size setter.
        ''' </summary>
        Protected Const MaximumHeight As Integer = 2000
#End Region

#Region "Membres"
        ''' <summary>
        ''' Lines of the plain text, one element per line, rebuilt by AdjustSize; it holds at least
        ''' one element once built and is not refreshed while UseRtf is on.
        ''' </summary>
        Private m_Data As String()
        ''' <summary>
        ''' Replaced in the constructor by the format manager's text format; alignment and tab stops
        ''' are written into whichever format is held here, and Dispose disposes it.
        ''' </summary>
        Private m_Format As StringFormat = New StringFormat(StringFormatFlags.LineLimit)
        Private m_ForeColor As Color
        ''' <summary>
        ''' Font used for drawing: either the model's own font or a DPI-reduced copy.
        ''' </summary>
        Private m_Font As Font
        ''' <summary>
        ''' Set only when GetDpiFont created a new font, so only fonts made here are disposed and
        ''' the model's font never is.
        ''' </summary>
        Private m_ScaledFont As Font
#End Region

#Region "Properties "

        'definimos como filtrar los eventos hacia crear el modelo
        Private WithEvents m_ShapeLink As Model.Shapes.TextShape
        'determinamos si el borde es visible
        Private m_BorderVisible As Boolean
        'determinamos el ancho del borde
        Private m_BorderWidth As Integer
        'determinamos el color del borde
        Private m_BorderColor As Color
        'Definimos estilo de punteado de la shape
        Private m_BorderDashStyle As DashStyle
        'definimos el estilo de back color
        Private m_TextBackColorStyle As BackColorStyle


        ''' <summary>
        ''' Only rich-text shapes resize vertically, since plain-text height follows its line count;
        ''' the setter discards the value.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Overrides Property VerticallyResizable As Boolean
            Get
                Return UseRtf
            End Get
            Protected Set(value As Boolean)
            End Set
        End Property

        <Category("Braretix"),
         Description("The text type")>
        Public Property UseRtf As Boolean
            Get
                ' Stored on the model; switching it reaches AdjustSize only through the model's
                ' PropertyChanged handler.
                Return m_ShapeLink.UseRtf
            End Get
            Set(value As Boolean)
                m_ShapeLink.UseRtf = value
            End Set
        End Property

        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Overrides Property BackColorStyle As BackColorStyle
            Get
                Return m_TextBackColorStyle
            End Get
            Set(value As BackColorStyle)
                m_TextBackColorStyle = value
            End Set
        End Property

        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Property BorderDashStyle() As DashStyle
            Get
                Return m_BorderDashStyle
            End Get
            Set(value As DashStyle)
                m_BorderDashStyle = value
            End Set
        End Property

        <Browsable(False),
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Property BorderWidth() As Integer
            Get
                Return m_BorderWidth

            End Get
            Set(value As Integer)
                m_BorderWidth = value
            End Set
        End Property

        <Browsable(False),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Property BorderColor() As Color
            Get
                Return m_BorderColor
            End Get
            Set(value As Color)
                m_BorderColor = value
            End Set
        End Property

        <Browsable(False),
       DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Property BorderVisible() As Boolean
            Get
                Return m_BorderVisible
            End Get
            Set(value As Boolean)
                m_BorderVisible = value
            End Set
        End Property

        <Browsable(False),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Text As String
            Get
                ' The model holds the text; m_Data is re-split only when the model reports a Text
                ' change.
                Return m_ShapeLink.Text
            End Get
            Set(value As String)
                m_ShapeLink.Text = value
            End Set
        End Property


        <Browsable(False),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Font As Font
            Get
                Return m_Font
            End Get
            Set(value As Font)
                ' A Nothing font is stored as is, and PaintText then neither resizes nor draws.
                If value IsNot Nothing Then
                    m_Font = value
                Else
                    m_Font = Nothing
                End If
            End Set
        End Property

        <Browsable(False),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Alignment As HorizontalAlignment
            Get
                ' Alignment lives only inside m_Format, so swapping the format drops it until it
                ' is set again, as the constructor does right after the swap.
                Return ConvertAlignment(m_Format.Alignment)
            End Get
            Set(value As HorizontalAlignment)
                m_Format.Alignment = ConvertAlignment(value)
            End Set
        End Property

        <Category("Braretix"), Description("The foreground color")>
        Public Property ForeColor As Color
            Get
                Return m_ShapeLink.ForeColor
            End Get
            Set(value As Color)
                m_ShapeLink.ForeColor = value
            End Set
        End Property

        'propiedad para obtener la forma de la cadena
        Private ReadOnly Property Format As StringFormat
            Get
                Return m_Format
            End Get
        End Property

        'Definimos le tamaño maximo de un textshape
        Public Overrides Property Size As Size
            Get
                Return MyBase.Size
            End Get
            Set(value As Size)
                ' Example: a requested height of 2500 becomes 2000 and the width passes through
                ' unchanged.
                If value.Height > MaximumHeight Then value.Height = MaximumHeight
                MyBase.Size = value
            End Set
        End Property
#End Region

#Region "Constructors/destructors"
        ''' <summary>
        ''' m_ShapeLink must be assigned first because Text, UseRtf and ForeColor read and write
        ''' through it. The corner value passed to the base is 9 for round corners and 1 otherwise,
        ''' taken from the model's CornerStyle as the CornerStyle handler also does.
        ''' </summary>
        Public Sub New(modelShape As Model.Shapes.TextShape, manager As GlobalManager, rounder As Integer)
            MyBase.New(modelShape, manager, IIf(modelShape.CornerStyle = CornerStyle.Round, 9, 1), ShapeTypes.TextShape, System.Drawing.Color.FromArgb(255, System.Drawing.Color.White))
            m_ShapeLink = modelShape
            Me.Text = modelShape.Text

            MinimumWidth = CInt(manager.Size(Sizes.Port).Width)

            'definimos la fuente de acuerdo a la resolucion
            Me.Font = GetDpiFont(modelShape.Font)
            ' Compares instances, so only a font that GetDpiFont newly created is recorded for
            ' later disposal.
            If Me.Font IsNot modelShape.Font Then m_ScaledFont = Me.Font

            ' Grows the height to fit the text's lines before the first paint.
            AdjustSize()

            'definimos el formato y obtenemos sus valores
            m_Format.Dispose()
            m_Format = manager.FormatManager.GetFormatText
            Me.Alignment = m_ShapeLink.Alignment

            'cargamos la informacion para el borde
            BorderVisible = m_ShapeLink.BorderVisible
            BorderWidth = m_ShapeLink.BorderWidth
            Me.ForeColor = m_ShapeLink.ForeColor
            BorderColor = m_ShapeLink.BorderColor
            BackColor = m_ShapeLink.BackColor
            BorderDashStyle = m_ShapeLink.BorderDashStyle
            BackColorStyle = m_ShapeLink.BackColorStyle
            GradientColor = m_ShapeLink.GradientColor

        End Sub

        'Convierte un Index a un alineamiento
        Private Function ConvertAlignment(index As HorizontalAlignment) As StringAlignment
            ' Unmatched values return Nothing, which is StringAlignment.Near, the enum's zero
            ' value.
            Select Case index
                Case HorizontalAlignment.Center
                    Return StringAlignment.Center
                Case HorizontalAlignment.Left
                    Return StringAlignment.Near
                Case HorizontalAlignment.Right
                    Return StringAlignment.Far
            End Select
            Return Nothing
        End Function

        'Convierte un Index a un alineamiento
        Private Function ConvertAlignment(index As StringAlignment) As HorizontalAlignment

            ' Here Nothing is HorizontalAlignment.Left, that enum's zero value.
            Select Case index
                Case StringAlignment.Center
                    Return HorizontalAlignment.Center
                Case StringAlignment.Far
                    Return HorizontalAlignment.Right
                Case StringAlignment.Near
                    Return HorizontalAlignment.Left
            End Select
            Return Nothing
        End Function

        Public Overrides Sub Dispose()

            'llamamos el destructor base
            MyBase.Dispose()

            'destruimos nuestros objetos
            If m_Font IsNot Nothing Then
                ' m_Font is only released, not disposed, because it may be the model's own font;
                ' the scaled copy and the format are disposed below.
                m_Font = Nothing
            End If
            If m_ScaledFont IsNot Nothing Then
                m_ScaledFont.Dispose()
                m_ScaledFont = Nothing
            End If
            If m_Format IsNot Nothing Then
                m_Format.Dispose()
                m_Format = Nothing
            End If

            m_Data = Nothing

            'Destruimos el nodo modelo
            m_ShapeLink = Nothing


        End Sub
#End Region

#Region "Methods"

        ''' <summary>
        ''' Draws in order background, text, border, then selection contour, so the contour stays on
        ''' top.
        ''' </summary>
        Public Overrides Sub Paint(g As Drawing.Graphics, paintSelectedContour As Boolean, paintShadow As Boolean, paintZoom As Boolean)

            'pintamos el fondo
            If Me.BackColor.A > 0 AndAlso UseRtf = False Then
                ' Background fill happens only for plain text with a non-transparent back color;
                ' the contour path is disposed right after the fill.
                Using path As Drawing2D.GraphicsPath = GetContourPath(-2, False)
                    PaintBackground(g, path, False, False)
                End Using

            End If

            If UseRtf = True Then
                PaintRichText(g, paintSelectedContour, paintShadow, paintZoom)

            Else
                PaintText(g, paintSelectedContour, paintShadow, paintZoom)
            End If


            ' The border follows Polygon with the current width and dash style, drawn over the
            ' text.
            If BorderVisible Then
                Using br As New Pen(BorderColor, BorderWidth)
                    br.DashStyle = BorderDashStyle
                    g.DrawPolygon(br, Polygon)
                End Using
            End If

            'pintamos el contorno
            If paintSelectedContour AndAlso Selected Then Me.PaintSelectedContour(g)

        End Sub


        Protected Sub PaintRichText(g As Drawing.Graphics, paintSelectedContour As Boolean, paintShadow As Boolean, paintZoom As Boolean)
            ' The whole Text is handed over as RTF with the current bounds, system DPI, font and
            ' fore color.
            RichTextBoxDrawer.DrawRtfText(g, Me.Text, GetBounds(), GlobalManager.SystemPDI, Me.Font, Me.ForeColor)
        End Sub

        Protected Sub PaintText(g As Drawing.Graphics, paintSelectedContour As Boolean, paintShadow As Boolean, paintZoom As Boolean)
            'obtenemos la fuente
            Dim textFont As System.Drawing.Font = Me.Font
            ' Nothing is measured, resized or drawn unless the lines, font and format all exist.
            If m_Data IsNot Nothing AndAlso textFont IsNot Nothing AndAlso m_Format IsNot Nothing Then

                ' Port height and 4 are fallbacks, used for sizing only when measuring throws.
                Dim lineHeight As Integer = GlobalManager.Size(Sizes.Port).Height 'posicion vertical de la porcion de cadena
                Dim tabHeight As Integer = 4
                Dim err As Boolean = False
                Try
                    lineHeight = CInt(g.MeasureString("Text", textFont).Height)
                    tabHeight = CInt(g.MeasureString(" ", textFont).Width)
                    ' Tab stops fall every 16 space widths: a space 4 wide gives tabs every 64
                    ' units.
                    m_Format.SetTabStops(0, {tabHeight * 2 * 8})

                Catch ex As Exception
                    err = True
                End Try

                'ajustamos el tamaño a las lineas disponibles
                If (m_Data.Length * lineHeight) <> Me.Size.Height Then
                    ' Height is refit on every paint to line count times measured line height,
                    ' e.g. 3 lines of 15 give 45; this goes through the Size setter, so it is
                    ' capped at MaximumHeight, and it runs even when measuring failed, then using
                    ' the fallback height.
                    Me.Size = New Size(Me.Size.Width, m_Data.Length * lineHeight)
                End If

                'lo pintamos si no hay error
                If err = False Then

                    'como se optizo la cadena no es necesario usar siempre la altura visual debemos usar la altura fija
                    Dim l As New Rectangle(Me.Location, New Size(Me.Size.Width, lineHeight))

                    'pintamos la cadena
                    g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
                    ' Each line gets its own rectangle of the shape's width and one line height,
                    ' stepped down by lineHeight, so lines are placed by index and never overlap.
                    For Each s As String In m_Data
                        g.DrawString(s, textFont, Me.Brush(ForeColor), l, Format)
                        l.Y += lineHeight
                    Next
                    ' Resets the hint to SystemDefault, not to whatever hint the graphics had
                    ' before.
                    g.TextRenderingHint = Drawing.Text.TextRenderingHint.SystemDefault
                End If
            End If
        End Sub

        'Ajusta el tamaño manteniendo el ancho
        Private Sub AdjustSize()
            ' Rich text keeps its own height, and m_Data is left as it was.
            If UseRtf = True Then Exit Sub
            Dim lineHeight As Integer = GlobalManager.Size(Sizes.Port).Height 'posicion vertical de la porcion de cadena
            Dim t As String = Me.Text
            'sacamos el texto
            If String.IsNullOrEmpty(t) Then
                ' Empty or Nothing text becomes a single empty line, so the shape is always at
                ' least one line tall.
                m_Data = New String() {String.Empty}
            Else
                m_Data = t.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
            End If

            'optimizamos el alto para que sea maximo de dos lineas
            Dim p As Size = Me.Size
            ' Only grows the height: 3 lines with a port height of 20 raise a 40-high shape to 60,
            ' while a taller shape is left for PaintText to fit. Writing MyBase.Size skips the
            ' MaximumHeight cap.
            If p.Height < (m_Data.Length * lineHeight) Then
                p.Height = (m_Data.Length * lineHeight)
                MyBase.Size = p
            End If
        End Sub

        Public Overrides Function GetSelectedRegionRectangle() As RectangleF
            Dim rect = MyBase.GetSelectedRegionRectangle()
            ' Grows the selection area by one unit on every side: (10,10,50,20) becomes
            ' (9,9,52,22).
            Return New RectangleF(rect.X - 1, rect.Y - 1, rect.Width + 2, rect.Height + 2)
        End Function

        'esta rutina escucha ante cualquier cambio en la información visible de la shape
        ''' <summary>
        ''' The font one point smaller above 96 DPI and two above 120 DPI, else the font itself.
        ''' </summary>
        Private Shared Function GetDpiFont(ByVal font As Font) As Font
            ' Returns the same instance when no reduction is needed, which callers detect with
            ' IsNot; a reduced copy keeps only the family name and size, so its style is the Font
            ' constructor's default.
            Select Case GlobalManager.SystemPDI.Y
                Case Is > 120
                    Return New Font(font.FontFamily.Name, font.Size - 2)
                Case Is > 96
                    Return New Font(font.FontFamily.Name, font.Size - 1)
                Case Else
                    Return font
            End Select
        End Function

        ''' <summary>
        ''' Each handled change updates this shape from the model and then re-raises the event,
        ''' except UseRtf, which only re-splits; other property names are ignored.
        ''' </summary>
        Private Sub m_ShapeLink_PropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles m_ShapeLink.PropertyChanged
            Select Case e.PropertyName
                Case NameOf(Model.Shapes.TextShape.Bounds)
                    'capturamos el nodo a validar
                    With CType(e.NewValue, Rectangle)
                        'verificamos cambios
                        Dim rect As Rectangle = Me.GetBounds
                        ' Only the parts that differ are applied: a size change resizes, a
                        ' location change moves, and both pass False.
                        If .Equals(rect) = False Then
                            If .Size <> rect.Size Then Me.Resize(.Size, False)
                            If .Location <> rect.Location Then Me.Move(.Location, False)
                        End If
                    End With
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.Text)
                    AdjustSize()
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.Alignment)
                    Me.Alignment = m_ShapeLink.Alignment
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.Font)
                    ' The previous scaled font is set aside and disposed only after Me.Font no
                    ' longer refers to it; a Nothing model font leaves Me.Font Nothing and no
                    ' scaled copy.
                    Dim oldFont As Font = m_ScaledFont
                    m_ScaledFont = Nothing
                    Me.Font = m_ShapeLink.Font
                    If m_Font IsNot Nothing Then
                        Me.Font = GetDpiFont(m_ShapeLink.Font)
                        If Me.Font IsNot m_ShapeLink.Font Then m_ScaledFont = Me.Font
                    End If
                    If oldFont IsNot Nothing Then oldFont.Dispose()
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.ForeColor)
                    Me.ForeColor = m_ShapeLink.ForeColor
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.BorderColor)
                    Me.BorderColor = m_ShapeLink.BorderColor
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.BorderVisible)
                    Me.BorderVisible = m_ShapeLink.BorderVisible
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.BorderWidth)
                    Me.BorderWidth = m_ShapeLink.BorderWidth
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.BorderDashStyle)
                    Me.BorderDashStyle = m_ShapeLink.BorderDashStyle
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.BackColorStyle)
                    Me.BackColorStyle = m_ShapeLink.BackColorStyle
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.BackColor)
                    Me.BackColor = m_ShapeLink.BackColor
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.GradientColor)
                    Me.GradientColor = m_ShapeLink.GradientColor
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.CornerStyle)
                    ' Same corner rule as the constructor: 9 for round corners, 1 otherwise.
                    Me.Rounder = IIf(m_ShapeLink.CornerStyle = CornerStyle.Round, 9, 1)
                    OnPropertyChanged(Me, e)
                Case NameOf(Model.Shapes.TextShape.UseRtf)
                    ' When switching to RTF, AdjustSize returns at once; switching back rebuilds
                    ' the lines and grows the height.
                    AdjustSize()
            End Select

        End Sub

#End Region

    End Class

End Namespace
