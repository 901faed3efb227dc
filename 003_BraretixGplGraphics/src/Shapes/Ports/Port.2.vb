' An abstract base for the ports drawn on shapes links an optional model port, paints the
' triangular marker, the value text beside it and a circular no-path marker, and reports the area
' all of these occupy. Subclasses supply the geometry: PortLocation, the display, no-path and
' cover rectangles, and the link anchor. Value text follows a cycle: PaintValue records the widest
' and the latest text boxes, the subclass cover rectangle returns the strip left by wider old text
' and sets NeedReset, and ResetValueSize then shrinks the tracked width. Model property changes
' are filtered and passed on through PropertyChanged or GlobalManager. Link routing points are
' stored in IndexPath by ReDimIndexPath followed by UpdateIndexPath calls.
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Edit.Links

Namespace Shapes.Ports
Public MustInherit Class Port
    Inherits Shape

#Region "Evénements"
    Public Event PropertyChanged(sender As Object, e As Braretix.Gpl.Model.PropertyChangedEventArgs)

#End Region

#Region "Property"
#Region "Protected attributes"
    ''' <summary>
    ''' This field is WithEvents, so a model port assigned through either the constructor or
    ''' PortLink is wired to m_PortLink_PropertyChanged, and setting it to Nothing unhooks it.
    ''' </summary>
    Private WithEvents m_PortLink As IPort
    'Properties
    Public MustOverride ReadOnly Property PortLocation() As PointF

#Region "Private attributes"
    Private m_link As Link
    'Set, get properties
    Private m_Parent As Shape
    ''' <summary>
    ''' The field starts empty so that PaintValue's Length check works before any value is set.
    ''' </summary>
    Private m_Value As String = String.Empty
    ''' <summary>
    ''' Holds the next free slot in m_IndexPath for UpdateIndexPath; ReDimIndexPath resets it to 1.
    ''' </summary>
    Private m_StartIndex As Integer
    Private m_Links As New List(Of Link)
#End Region
#End Region

#Region "Other"
    ''' <summary>
    ''' Read only value index of the indexes list
    ''' </summary>
    Private m_MaxUsedIndex As Integer = 0
#End Region

#End Region

#Region "Constructors + Init"
    Public Sub New(port As IPort, manager As Braretix.Gpl.Graphics.Edit.GlobalManager, ByVal rect As Rectangle, parent As Shape, typeIndex As Edit.Enums.ShapeTypes)
        MyBase.New(rect, manager, 1, typeIndex)
        m_Parent = parent
        m_PortLink = port
    End Sub
    Public Sub New(ByVal rect As Rectangle, manager As Edit.GlobalManager, parent As Shape, typeIndex As Edit.Enums.ShapeTypes)
        MyBase.New(rect, manager, 1, typeIndex)
        m_Parent = parent
    End Sub
#End Region

#Region "Properties"

#Region "Public"
    Public Property Parent() As Shape
        Get
            Return m_Parent
        End Get
        Set(ByVal value As Shape)
            m_Parent = (value)
        End Set
    End Property

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        m_Format = Nothing
        m_PortLink = Nothing
        m_link = Nothing
        m_Parent = Nothing
        m_IndexPath = Nothing
        If m_Links IsNot Nothing Then
            m_Links.Clear()
            m_Links = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Passing initial as True restarts width tracking. ValueSize keeps the widest box drawn since
    ''' then, and m_OldSize keeps the box drawn last, which GetOccupiedRegion and ResetValueSize
    ''' rely on.
    ''' </summary>
    Public Overridable Sub PaintValue(g As System.Drawing.Graphics, initial As Boolean)
        If initial Then
            ValueSize = New Size(0, 0)
        End If

        ' When there is no value, nothing is drawn and m_OldSize keeps its previous size.
        If Value.Length = 0 Then
            Return
        End If

        Dim txt As Rectangle = GetDisplayRectangle(g)
        If ValueSize.Width < txt.Width Then
            ValueSize = txt.Size
        End If

        m_OldSize = txt.Size
        g.FillRectangle(ColorManager.Brush(Edit.Enums.Colors.GridBack), txt) 'hides previous text by a rect rectangle

        If GlobalManager.PrintRoundValue Then
            ' Blue marks rounded text that differs from the full Value; this can only happen after
            ' NumericValue formats a number, since the Value setter makes both strings equal.
            Dim textBrush As Brush = CType(IIf(DisplayText <> Value, Brushes.Blue, GlobalManager.ColorManager.Brush(Edit.Enums.Colors.ShapeFore)), Brush)

            g.DrawString(DisplayText, GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal), textBrush, txt, Format)
        Else
            g.DrawString(Value, GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal), ColorManager.Brush(Edit.Enums.Colors.ShapeFore), txt, Format)
        End If
    End Sub
    Public Function GetCoverValueRectangle(g As System.Drawing.Graphics) As Rectangle
        Return GetCoverValueRectangle(GetDisplayRectangle(g))
    End Function

    ''' <summary>
    ''' A 1x1 rectangle at loc is tested, so the point must lie inside the no-path rectangle, with
    ''' its right and bottom edges excluded.
    ''' </summary>
    Public Function IsInNoPathHandle(loc As Point) As Boolean
        Return GetNoPathRectangle.IntersectsWith(New Rectangle(loc, New Size(1, 1)))
    End Function


    ''' <summary>
    ''' Appends p(1) onward after the points already stored and skips p(0), so ReDimIndexPath must
    ''' be called first. After ReDimIndexPath(4, s) there are five slots; a 3-point array fills
    ''' slots 1 and 2 and leaves m_StartIndex at 3.
    ''' </summary>
    Friend Sub UpdateIndexPath(p As Point())
        For i As Integer = 1 To p.GetUpperBound(0) Step 1
            IndexPath(m_StartIndex) = p(i)
            m_StartIndex += 1
            ' Leaves the loop once the array is full while points remain, so extra points are
            ' dropped instead of being written past the end.
            If m_StartIndex >= m_IndexPath.Length AndAlso i < p.GetUpperBound(0) Then
                Exit For
            End If
        Next
    End Sub

    Friend Sub ReDimIndexPath(size As Integer, startPoint As Point)
        m_IndexPath = Nothing
        ' ReDim with upper bound size gives size+1 slots, and slot 0 holds startPoint.
        ReDim m_IndexPath(size)
        m_IndexPath(0) = startPoint
        m_StartIndex = 1
    End Sub

#End Region

#End Region

#Region "Functions"

#Region "Public"
    Public ReadOnly Property LogicPort() As IPort
        Get
            Return m_PortLink
        End Get
    End Property

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            If m_PortLink IsNot Nothing Then
                Return m_PortLink.DisplayName
            End If

            Return String.Empty

        End Get
    End Property

    Public MustOverride Function GetDisplayRectangle(g As System.Drawing.Graphics) As Rectangle

    Public MustOverride Function GetCoverValueRectangle(rect As Rectangle) As Rectangle

    Public MustOverride Function LocationForLink() As Point

    Public MustOverride Function GetDisplayLocation(s As Size) As Point

    Public Function IsVisible(rect As Rectangle) As Boolean
        Return Not Rectangle.Intersect(rect, GetBounds).IsEmpty
    End Function

    Public Overrides Function ToString() As String
        Return GlobalManager.Fields.GetIndexPoint(PortLocation).ToString
    End Function

    ''' <summary>
    ''' Model changes are ignored while the port has no parent. Bounds changes are dropped for Block
    ''' parents and for any parent type not listed. For SubRoutine, Compound and exported port parents, the parent
    ''' is resized and the event raised only when the bounds really differ. NewValue must then be a
    ''' Rectangle.
    ''' </summary>
    Private Sub m_PortLink_PropertyChanged(sender As Object, e As Braretix.Gpl.Model.PropertyChangedEventArgs) Handles m_PortLink.PropertyChanged
        If Parent IsNot Nothing Then
            Select Case e.PropertyName
                Case "Bounds"
                    Select Case Parent.TypeIndex
                        Case Edit.Enums.ShapeTypes.Block
                            Return
                        Case Edit.Enums.ShapeTypes.SubRoutine, Edit.Enums.ShapeTypes.Compound, Edit.Enums.ShapeTypes.SingleInputPort, Edit.Enums.ShapeTypes.SingleOutputPort
                            Dim r As Rectangle = Parent.GetBounds
                            Dim newBounds As Rectangle = CType(e.NewValue, Rectangle)
                            If r <> newBounds Then
                                ' The parent is moved and resized before the event is raised, so
                                ' listeners already see the new bounds.
                                Parent.Location = newBounds.Location
                                Parent.Size = newBounds.Size
                                RaiseEvent PropertyChanged(Me, e)
                            End If
                    End Select
                Case "Name" 'need to clear the value event with name equals
                    ' The change is forwarded with the parent shape as sender, and this port's own
                    ' event is not raised.
                    GlobalManager.OnPropertyChanged(Parent, e)
                Case Else
                    RaiseEvent PropertyChanged(Me, e)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Combines the shape bounds, the no-path rectangle widened by one pixel on each side, and the
    ''' last drawn value box. RectangleF.Union takes the outer edges, so even when m_OldSize is
    ''' empty the region still reaches the display location point.
    ''' </summary>
    Public Overrides Function GetOccupiedRegion() As RectangleF
        Dim rBounds As RectangleF = GetBounds()
        Dim rPort As RectangleF = GetNoPathRectangle()
        rPort.X -= 1
        rPort.Width += 2
        Dim result As RectangleF = RectangleF.Union(RectangleF.Union(rBounds, rPort), New RectangleF(GetDisplayLocation(m_OldSize), m_OldSize))
        Return result
    End Function
#End Region

#Region "Value"

    ''' <summary>
    ''' Formats value with the given format and compares it with what is shown: the rounded text
    ''' against DisplayText when PrintRoundValue is on, otherwise the full text against Value.
    ''' </summary>
    Public Function IsValueChanged(value As Single, format As String) As Boolean
        Dim txt As FormatManager.FormatedText = GlobalManager.FormatManager.GetFormatedValue(value, format, True)

        If GlobalManager.PrintRoundValue Then
            Return DisplayText <> txt.FormatedRoundedText
        Else
            Return txt._formatedText <> Me.Value
        End If
    End Function

    Private m_NumericValue As Single
    Public Property NumericValue As Single
        Get
            Return m_NumericValue
        End Get
        Set(value As Single)
            ' The full text goes to m_Value and the rounded text to DisplayText; writing the field
            ' directly keeps the Value setter from copying the full text over DisplayText.
            Dim txt As FormatManager.FormatedText = GlobalManager.FormatManager.GetFormatedValue(value, ValueFormat, True)
            m_Value = txt._formatedText
            Me.DisplayText = txt.FormatedRoundedText
            m_NumericValue = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal value As String)
            m_Value = value
            Me.DisplayText = value
        End Set
    End Property

    Private m_NeedReset As Boolean = False
    ''' <summary>
    ''' GetCoverValueRectangle sets this when older, wider text had to be covered, and
    ''' ResetValueSize clears it.
    ''' </summary>
    Friend Property NeedReset() As Boolean
        Get
            Return m_NeedReset
        End Get
        Set(value As Boolean)
            m_NeedReset = value
        End Set
    End Property

    Private m_ValueSize As Size = Size.Empty
    ''' <summary>
    ''' Holds the widest value box painted since the last PaintValue call with initial set.
    ''' </summary>
    Friend Property ValueSize() As Size
        Get
            Return m_ValueSize
        End Get
        Set(value As Size)
            m_ValueSize = value
        End Set
    End Property

#End Region

#End Region

#Region "Procted Member and getters"

    ''' <summary>
    ''' Holds the size of the value box drawn by the last PaintValue call that had a value.
    ''' </summary>
    Private m_OldSize As Size = Size.Empty

    Protected ReadOnly Property ColorManager As Edit.Colors.ColorManager
        Get
            Return GlobalManager.ColorManager
        End Get
    End Property

    Protected Property PortLink As IPort
        Get
            Return m_PortLink
        End Get
        Set(ByVal value As IPort)
            m_PortLink = value
        End Set
    End Property

    Protected Property Format() As StringFormat
        Get
            Return m_Format
        End Get
        Set(ByVal value As StringFormat)
            m_Format = value
        End Set
    End Property
    Private m_Format As StringFormat
#End Region

#Region "Functions"

    Public Sub Clear()
        m_Links.Clear()
    End Sub


    ''' <summary>
    ''' Ignores the selection, shadow and zoom flags and paints with the PortBack brush and the
    ''' ShapeBord pen.
    ''' </summary>
    Public Overrides Sub Paint(g As System.Drawing.Graphics, isPaintSelectedContour As Boolean, paintShadow As Boolean, paintZoom As Boolean)
        Paint(g, Brush(Edit.Enums.Colors.PortBack), Pen(Edit.Enums.Colors.ShapeBord))
    End Sub

    Public Overloads Sub Paint(g As System.Drawing.Graphics, brush As Brush, pen As Pen)
        If EnablePaintPort Then
            Dim ps As PointF() = GetPortShape()
            g.FillPolygon(brush, ps)
            g.DrawPolygon(pen, ps)
        End If
    End Sub

    Protected Overridable Function GetPortShape() As PointF()
        Dim p As PointF = PortLocation
        ' Half of MinDistance, rounded after adding 0.4: MinDistance 8 gives 4 (4.4), 7 gives 4
        ' (3.9) and 9 gives 5 (4.9).
        Dim Distance As Single = CInt(Edit.GlobalManager.MinDistance / 2 + 0.4)
        Dim ps(2) As PointF

        ' Builds a triangle whose vertical base sits at the port X, moved 0.3 outward, with its
        ' apex Distance away: to the left for input ports and to the right otherwise. For an
        ' output port at (50,20) with Distance 4, the points are (54.3,20), (50.3,16) and
        ' (50.3,24).
        p.X += If(TypeIndex = Edit.Enums.ShapeTypes.OutputPort, +0.3, -0.3)
        ps(0).X = p.X + IIf(TypeIndex = Edit.Enums.ShapeTypes.InputPort, -Distance, +Distance)
        ps(0).Y = p.Y
        ps(1).X = p.X : ps(1).Y = p.Y - Distance
        ps(2).X = p.X : ps(2).Y = p.Y + Distance

        Return ps
    End Function

    Protected Overridable Sub PaintShadow(g As System.Drawing.Graphics, ps As PointF())
    End Sub

    Public Sub PaintNoPath(g As System.Drawing.Graphics, brush As Brush, ByVal pen As Pen)
        Dim ps As Rectangle = GetNoPathRectangle()

        g.FillEllipse(brush, ps)
        g.DrawEllipse(pen, ps)
    End Sub

    Protected MustOverride Function GetNoPathRectangle() As Rectangle

    ''' <summary>
    ''' After a cover pass, ValueSize drops back to the last drawn box, so the same old strip is not
    ''' covered again on the next paint.
    ''' </summary>
    Friend Sub ResetValueSize()
        If NeedReset Then
            NeedReset = False
            m_ValueSize = m_OldSize
        End If
    End Sub


#End Region
#Region "Links"
    Friend ReadOnly Property Links() As List(Of Link)
        Get
            Return m_Links
        End Get
    End Property

    Friend Property MaxUsedIndex As Integer
        Set(value As Integer)
        End Set
        Get
            Return m_MaxUsedIndex
        End Get
    End Property

#End Region

#Region "Editor specific"

    'Properties

    Public Property LinkPath() As LinkPath
        Get
            Return m_LinkPath
        End Get
        Set(value As LinkPath)
            m_LinkPath = value
        End Set
    End Property

    Private m_LinkPath As LinkPath
    Public Property IndexPath() As Point()
        Get
            Return m_IndexPath
        End Get
        Set(value As Point())
            m_IndexPath = value
        End Set
    End Property

    Private m_IndexPath As Point()

    Public Property EnablePaintPort As Boolean
        Get
            Return m_EnablePaintPort
        End Get
        Set(value As Boolean)
            m_EnablePaintPort = value
        End Set
    End Property

    Private m_EnablePaintPort As Boolean = True

    Public Property Enabled() As Boolean

    Public Property ValueFormat() As String
        Get
            Return m_ValueFormat
        End Get

        Set(value As String)
            ' A null or empty format, or one without a placeholder, falls back to "{0}": "{0:F2}
            ' V" is kept, while "F2" becomes "{0}".
            m_ValueFormat = CStr(IIf(Not String.IsNullOrEmpty(value) AndAlso value.Contains("{0}"), value, "{0}"))
        End Set
    End Property

    Private m_ValueFormat As String = "{0}"


    Friend Property DisplayText() As String
        Get
            Return m_DisplayText
        End Get
        Set(value As String)
            m_DisplayText = value
        End Set
    End Property
    Private m_DisplayText As String


#End Region

End Class
End Namespace
