' A graphic output port sits on the right edge of its parent shape, and its link anchor, value
' text and no-path marker are all placed relative to the midpoint of that edge. Each instance
' creates its own OutputLinkManager and registers it in the global link manager under a key
' obtained at construction, exposed as OccupiedValue. When the port is built from a model port,
' the same model object is also handed to the base class through PortLink, so its property changes
' reach Port's handler.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Edit.Formats

Namespace Shapes.Ports
Public Class OutputPort
    Inherits Port

#Region "Attributes"
    Private WithEvents m_ModelPort As IOutputPort
    Private m_Manger As Edit.Links.OutputLinkManager
    Private m_OccupiedValue As Integer
#End Region

#Region "Constructors"

    Public Sub New(port As IOutputPort, rect As Rectangle, parent As Shape, manager As Edit.GlobalManager)
        MyClass.New(rect, parent, manager)
        m_ModelPort = port
        PortLink = port
    End Sub

    Public Sub New(rect As Rectangle, parent As Shape, manager As Edit.GlobalManager)
        MyBase.New(rect, manager, parent, Edit.Enums.ShapeTypes.OutputPort)

        Format = manager.FormatManager(Edit.Enums.Formats.InputPort)

        Me.Manager = New Edit.Links.OutputLinkManager(manager.Fields, Me)
        ' The key must be stored in m_OccupiedValue before the next line, because that line
        ' registers the manager under OccupiedValue.
        m_OccupiedValue = manager.LinkManager.GetOutputPortOccupiedValue
        manager.LinkManager.OutputManagers.Add(OccupiedValue, Me.Manager)
    End Sub
#End Region

#Region "Proprietes"
#Region "Public"
    ''' <summary>
    ''' The base teardown runs first, then the link manager created by the constructor is disposed
    ''' and released.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If m_Manger IsNot Nothing Then
            m_Manger.Dispose()
            m_Manger = Nothing
        End If
        m_ModelPort = Nothing
    End Sub
    Public ReadOnly Property OccupiedValue As Integer
        Get
            Return m_OccupiedValue
        End Get
    End Property

    Public Property Manager As Edit.Links.OutputLinkManager
        Set(value As Edit.Links.OutputLinkManager)
            m_Manger = value
        End Set
        Get
            Return m_Manger
        End Get
    End Property

    ''' <summary>
    ''' Returns the midpoint of the right edge, halving with integer division: Location (10,20) and
    ''' Size (8,7) give (18,23).
    ''' </summary>
    Friend ReadOnly Property MyLocation() As Point
        Get
            Dim r As Rectangle = New Rectangle(Location, Size)
            Return New Point(r.X + r.Width, r.Y + r.Height \ 2)
        End Get
    End Property


    Public Overrides ReadOnly Property PortLocation As PointF
        Get
            Return CType(MyLocation, PointF)
        End Get
    End Property

    Public Overrides Function LocationForLink() As Point
        Return MyLocation
    End Function

    ''' <summary>
    ''' Get the best text rectangle to display Value
    ''' </summary>
    ''' <param name="g">Graphics</param>
    ''' <returns>Rectangle</returns>
    Public Overrides Function GetDisplayRectangle(ByVal g As System.Drawing.Graphics) As Rectangle
        Dim text As String = CType(IIf(GlobalManager.PrintRoundValue, DisplayText, Value), String)

        ' A closing parenthesis is added before measuring, so the box comes out one character
        ' wider than the text itself.
        Dim s As Size = New Size(Size.Round(g.MeasureString(text & ")", GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal))))
        Return New Rectangle(GetDisplayLocation(s), s)
    End Function

    Public Overrides Function GetDisplayLocation(s As Size) As Point
        Dim plocation As Point = Point.Round(PortLocation)
        Dim MinDistance As Single = Edit.GlobalManager.MinDistance
        ' The text starts one and a half MinDistance to the right of the port and is centred
        ' vertically on it: MinDistance 8 and text height 14 give an offset of (12,-7).
        Return plocation + (New Point(MinDistance * 1.5, -s.Height / 2))
    End Function

    ''' <summary>
    ''' Returns the strip that still holds older, wider text when the new box is narrower than
    ''' ValueSize, and Rectangle.Empty otherwise. Rect X 100, width 40 and ValueSize width 60 give X
    ''' 134 and width 32, covering 134 to 166, which passes the old text end at 160 by 6 pixels.
    ''' NeedReset lets ResetValueSize shrink ValueSize afterwards.
    ''' </summary>
    Public Overrides Function GetCoverValueRectangle(rect As Rectangle) As Rectangle
        If ValueSize.Width > rect.Width Then
            rect.Location = New Point(rect.Right - 6, rect.Top)
            rect.Size = New Size(ValueSize.Width - rect.Width + 12, rect.Height)
            NeedReset = True
            Return rect
        End If
        Return Rectangle.Empty
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("{0} : Output Key {1}", New String() {MyBase.ToString, CStr(OccupiedValue)})
    End Function

    Protected Overrides Sub PaintShadow(g As System.Drawing.Graphics, ps() As PointF)
        If GlobalManager.IsPaintShapeShadow Then
            ' The translation is undone after filling, so later drawing on the same Graphics is
            ' not shifted by (1,3).
            g.TranslateTransform(+1, +3)
            Using shadowBrush As Brush = New SolidBrush(System.Drawing.Color.FromArgb(255, 140, 140, 140))
                g.FillPolygon(shadowBrush, ps)
            End Using
            g.TranslateTransform(-1, -3)
        End If
    End Sub

    Protected Overrides Function GetNoPathRectangle() As Rectangle
        Dim p As PointF = PortLocation
        Dim len As Integer = Edit.GlobalManager.MinDistance
        Dim lenRec As Integer = len
        ' Moves the square right by len minus half of len: for len 8, the 8x8 square spans X+4 to
        ' X+12 and Y-4 to Y+4 around the port location.
        p.X += (lenRec - len \ 2)
        Return New Rectangle(CInt(p.X), CInt(p.Y - lenRec \ 2), lenRec, lenRec)
    End Function
#End Region
#End Region

End Class

End Namespace
