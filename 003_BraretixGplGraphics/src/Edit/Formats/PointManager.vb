' Maps points and rectangles between the editor window, the zoomed and scrolled workspace and the
' logical page, snaps them to the grid, and drives the editor's two scrollbars. Sizes and
' locations live in two arrays indexed by the Sizes and Locations enums, while the zoom factor is
' read live from GlobalManager.Percent. A window point becomes a workspace point by adding the
' scrollbar values, is then divided by the zoom, and finally has the page location subtracted.
' When the wheel, the arrow keys or a held scroll arrow push past an edge, the workspace grows by
' whole grid steps, the page shifts if the growth is at the start, and the scrollbars are rebuilt.
' Shared helpers build rounded-rectangle polygons, normalise rectangles and order index ranges.
Imports Braretix.Common
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Graphics.Edit.Events
Imports NLog
Imports MouseEventArgs = System.Windows.Forms.MouseEventArgs

Namespace Edit.Formats
    ''' <summary>
    ''' Holds the coordinate state for one editor. Dispose releases the controls taken from
    ''' GlobalManager but only disposes the timer it created itself.
    ''' </summary>
    Public Class PointManager
        Implements IDisposable
        Public Event PropertyChanging(ByVal sender As Object, ByVal e As PropertyChangingEventArgs)
        ''' <summary>
        ''' Raised by the Location and Size indexers, by IsSnapOn, and with the name "WorkSpace"
        ''' whenever the workspace grows.
        ''' </summary>
        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ''' <summary>
        ''' NLog logger; WindowResize writes swallowed exceptions to it at Debug level, and
        ''' MoveScrollbarTo logs at Debug level when it forces a redraw.
        ''' </summary>
        Protected Property Logger As Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Edit)
        Public Const FieldSize As Integer = 12
        ''' <summary>
        ''' Public height shared by the default Port, SinglePortBlock, MinBlockSize and MinShapeSize
        ''' sizes.
        ''' </summary>
        Public Const PortHeightSize As Integer = 12
        Private Const PortWidthSize As Integer = 24
        Private Const SinglePortBlockWidthSize As Integer = 48
        ''' <summary>
        ''' Default grid step in unzoomed units. Snapping, scrollbar SmallChange and the amount the
        ''' workspace grows are all multiples of the current Grid size.
        ''' </summary>
        Private Const GridWidthSize As Integer = 12
        Private Const GridHeightSize As Integer = 12
        ''' <summary>
        ''' The default workspace is 1200 wide and 1300 high. It is also the default MaxBlockSize
        ''' and MaxShapeSize.
        ''' </summary>
        Private Const WorkSpaceHightSize As Single = 1300
        Private Const WorkSpaceWidthSize As Single = 1200
        Private Const ImageSize As Integer = 16
        Private Const IntersectionSize As Integer = 6
        Private Const LinkPathSize As Integer = 12
        Private Const TurnWeightSize As Integer = 1
        ''' <summary>
        ''' Multiplier for scrollbar LargeChange: AdjustScrollbar sets LargeChange to five zoomed
        ''' grid steps.
        ''' </summary>
        Private Const ScrollbarSpeedSize As Single = 5.0F
        ''' <summary>
        ''' Half of LineSize. Axis-aligned line bounds get a LineSize band centred on the line by
        ''' shifting LineDemiSize back.
        ''' </summary>
        Private Const LineDemiSize As Integer = 3
        Private Const LineSize As Integer = 6
        ''' <summary>
        ''' Indexed by the Sizes enum value. It is filled with DefaultSize values in the constructor
        ''' and set to Nothing by Dispose, so the Size indexer fails after disposal.
        ''' </summary>
        Private m_Sizes() As Size
        ''' <summary>
        ''' When False, GetSnapValue returns its input unchanged and GetRemainderValue returns 0.
        ''' </summary>
        Private m_IsSnapOn As Boolean = True
        ''' <summary>
        ''' Copied onto the editor control's location by AdjustBackgroundLocation.
        ''' </summary>
        Private m_BackgroundLocation As Point
        Private WithEvents m_GlobalManager As GlobalManager
        ''' <summary>
        ''' Declared WithEvents, so the Scroll and ValueChanged handlers follow whichever bar is
        ''' assigned, including one set through HScrollbar1 or VScrollbar1.
        ''' </summary>
        Private WithEvents m_HScrollbar As HScrollBar
        Private WithEvents m_VScrollbar As VScrollBar
        Private WithEvents m_Corner As PictureBox
        Private WithEvents m_GraphicEditor As Editor
        Private WithEvents m_Thumbnail As PictureBox
        Private m_ScrollBarLargeChangeRatio As Single = 0.3F
        Private m_ScrollBarSmallChangeRatio As Single = 0.4F
        Private m_VScrollbarValue As Integer = 0
        Private m_HScrollbarValue As Integer = 0
        Private m_HScrollbarMoveCount As Integer = 0
        Private m_VScrollbarMoveCount As Integer = 0
        Private m_KeyDownEvent As KeyEventArgs = Nothing
        Private m_ScrollbarSpeed As Single = 5.0F
        Private m_IsDisposed As Boolean = False
        Private m_MouseWheelMoveFirstlyOnVertical As Boolean = True
        ''' <summary>
        ''' Indexed by the Locations enum value. The Page entry is the page's top-left in unzoomed
        ''' workspace units and is subtracted in every window-to-page conversion.
        ''' </summary>
        Private m_Locations() As Point
        Private m_IsScrollForced As Integer = 0
        Private m_IsVerticalScrollForced As Integer = 0
        Private m_IsHorizontalScrollForced As Integer = 0
        ''' <summary>
        ''' Last edge-scroll request saved by TimerScrollbarValueOn. Only its NewValue and
        ''' ScrollOrientation are read, by the timer tick.
        ''' </summary>
        Private m_ScrollbarEvent As ScrollEventArgs
        Private m_ScrollbarScrollCount As Integer = 0
        Private m_ScrollbarScrollTimerCount As Integer = 0
        ''' <summary>
        ''' Page-logical point that sat at the client centre when UpdateCenterPoint last ran.
        ''' AdjustScrollbar's CenterToCenter mode scrolls so this point is centred again.
        ''' </summary>
        Private m_WindowCenterLogicPoint As Point
        ''' <summary>
        ''' Created lazily by TimerScrollbarValueOn with a 60 ms interval. Its Tick is handled
        ''' through WithEvents.
        ''' </summary>
        Private WithEvents m_Timer As Timer
        ''' <summary>
        ''' While True, ScrollBar_ValueChanged skips its refresh. Code that moves both bars sets it
        ''' so the caller can redraw once at the end instead of once per bar.
        ''' </summary>
        Private m_Manual As Boolean = False
        Friend ReadOnly Property DefaultScrollbarSpeed As Single
            Get
                Return ScrollbarSpeedSize
            End Get
        End Property
        ''' <summary>
        ''' The setter snaps the value to the grid before comparing. Two values that snap to the
        ''' same grid point therefore raise no event. With grid 12 and snapping on, setting (17, 5)
        ''' stores (12, 0). The event name is the enum name plus "Location", for example
        ''' "PageLocation".
        ''' </summary>
        Default Public Property Location(ByVal index As Locations) As Point
            Get
                Return m_Locations(index)
            End Get
            Set(ByVal value As Point)
                Dim value1 = GetSnapPoint(value)
                If m_Locations(index) = value1 Then Return
                m_Locations(index) = value1
                RaiseEvent PropertyChanged(Me, New Model.PropertyChangedEventArgs(Me, index.ToString + "Location"))
            End Set
        End Property
        ''' <summary>
        ''' Page location plus Page size. The setter only writes the parts that differ, so each part
        ''' raises its own event, and the location is snapped.
        ''' </summary>
        Public Property Page As Rectangle
            Get
                Return New Rectangle(Location(Locations.Page), Size(Sizes.Page))
            End Get
            Set(ByVal value As Rectangle)
                If Me.Location(Locations.Page) <> value.Location Then Me.Location(Locations.Page) = value.Location
                If Me.Size(Sizes.Page) <> value.Size Then Me.Size(Sizes.Page) = value.Size
            End Set
        End Property
        ''' <summary>
        ''' Pairs the Window location with the Client size, not with the Window size.
        ''' </summary>
        Public Property Window As Rectangle
            Get
                Return New Rectangle(Location(Locations.Window), Size(Sizes.Client))
            End Get
            Set(ByVal value As Rectangle)
                If Me.Location(Locations.Window) <> value.Location Then Me.Location(Locations.Window) = value.Location
                If Me.Size(Sizes.Client) <> value.Size Then Me.Size(Sizes.Client) = value.Size
            End Set
        End Property

        Public Property MouseWheelMoveFirstlyOnVertical() As Boolean
            Get
                Return m_MouseWheelMoveFirstlyOnVertical
            End Get
            Set(ByVal value As Boolean)
                m_MouseWheelMoveFirstlyOnVertical = value
            End Set
        End Property
        Public Property ScrollBarLargeChangeRatio As Single
            Get
                Return m_ScrollBarLargeChangeRatio
            End Get
            Set(ByVal value As Single)
                If value <> m_ScrollBarLargeChangeRatio Then
                    m_ScrollBarLargeChangeRatio = value
                    AdjustScrollbarsRatio()
                End If
            End Set
        End Property
        Public Property ScrollBarSmallChangeRatio As Single
            Get
                Return m_ScrollBarSmallChangeRatio
            End Get
            Set(ByVal value As Single)
                If m_ScrollBarSmallChangeRatio <> value Then
                    m_ScrollBarSmallChangeRatio = value
                    AdjustScrollbarsRatio()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Zoom factor read from GlobalManager on every call. Multiplying unzoomed units by it
        ''' gives screen pixels, so 1 means no zoom.
        ''' </summary>
        Public ReadOnly Property Percent As Single
            Get
                Return m_GlobalManager.Percent
            End Get
        End Property

        Public ReadOnly Property GlobalManager As GlobalManager
            Get
                Return m_GlobalManager
            End Get
        End Property

        ''' <summary>
        ''' Unlike Location, the setter stores the size as given, without snapping. The event
        ''' carries the old and new value under the enum member's name.
        ''' </summary>
        Public Property Size(ByVal index As Sizes) As Size
            Get
                Return m_Sizes(index)
            End Get
            Set(ByVal value As Size)
                If m_Sizes(index) = value Then Exit Property
                Dim oldValue As Size = m_Sizes(index)
                m_Sizes(index) = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, index.ToString(), oldValue, value))
            End Set
        End Property
        ''' <summary>
        ''' The event is raised before the field changes, so a handler that reads IsSnapOn during
        ''' the event still sees the old value.
        ''' </summary>
        Public Property IsSnapOn As Boolean
            Get
                Return m_IsSnapOn
            End Get
            Set(ByVal value As Boolean)
                If m_IsSnapOn <> value Then
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "IsSnapOn", m_IsSnapOn, value))
                    m_IsSnapOn = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Assigning here also moves the Scroll and ValueChanged handlers to the new bar, because
        ''' the backing field is WithEvents.
        ''' </summary>
        Public Property HScrollbar1 As HScrollBar
            Get
                Return m_HScrollbar
            End Get
            Set(ByVal value As HScrollBar)
                m_HScrollbar = value
            End Set
        End Property
        Public Property VScrollbar1 As VScrollBar
            Get
                Return m_VScrollbar
            End Get
            Set(ByVal value As VScrollBar)
                m_VScrollbar = value
            End Set
        End Property
        Public Property GraphicEditor As Editor
            Get
                Return m_GraphicEditor
            End Get
            Set(ByVal value As Editor)
                m_GraphicEditor = value
            End Set
        End Property

        Public Property ScrollbarSpeed As Single
            Get
                Return m_ScrollbarSpeed
            End Get
            Set(ByVal value As Single)
                m_ScrollbarSpeed = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults used by the constructor. MinBlockSize is two single-port blocks wide (96 by
        ''' 12), and the two Max sizes equal the workspace. Members not listed here, such as Client
        ''' and Window, get the port size of 24 by 12.
        ''' </summary>
        Public ReadOnly Property DefaultSize(ByVal index As Sizes) As Size
            Get
                Dim currentSize As Size
                Select Case index
                    Case Sizes.Page
                        currentSize = New Size(1000, 1200)
                    Case Sizes.Grid
                        currentSize = New Size(GridWidthSize, GridHeightSize)
                    Case Sizes.WorkSpace
                        currentSize = New Size(WorkSpaceWidthSize, WorkSpaceHightSize)
                    Case Sizes.Port
                        currentSize = New Size(PortWidthSize, PortHeightSize)
                    Case Sizes.SinglePortBlock
                        currentSize = New Size(SinglePortBlockWidthSize, PortHeightSize)
                    Case Sizes.Image
                        currentSize = New Size(ImageSize, ImageSize)
                    Case Sizes.Intersection
                        currentSize = New Size(IntersectionSize, IntersectionSize)
                    Case Sizes.TurnWeight
                        currentSize = New Size(TurnWeightSize, TurnWeightSize)
                    Case Sizes.LinkPath
                        currentSize = New Size(LinkPathSize, LinkPathSize)
                    Case Sizes.MinBlockSize
                        currentSize = New Size(SinglePortBlockWidthSize * 2, PortHeightSize)
                    Case Sizes.MinShapeSize
                        currentSize = New Size(PortWidthSize, PortHeightSize)
                    Case Sizes.MaxBlockSize, Sizes.MaxShapeSize
                        currentSize = New Size(WorkSpaceWidthSize, WorkSpaceHightSize)
                    Case Else
                        currentSize = New Size(PortWidthSize, PortHeightSize)
                End Select
                Return currentSize
            End Get
        End Property
        ''' <summary>
        ''' The editor, corner and scrollbars are taken from GlobalManager, so they must exist
        ''' before this runs. The arrays are sized from the enum member count and indexed by enum
        ''' value, which assumes the values run from 0 without gaps. Sizes are filled before
        ''' UpdatePageLocation, because it reads the WorkSpace and Page entries. Every other
        ''' location starts at (0, 0).
        ''' </summary>
        Public Sub New(ByVal value As GlobalManager)
            m_GlobalManager = value
            m_GraphicEditor = value.GraphicEditor
            m_Corner = value.Corner
            m_HScrollbar = value.HScrollbar1
            m_VScrollbar = value.VScrollbar1
            ReDim m_Locations(System.Enum.GetNames(GetType(Locations)).Length - 1)
            ReDim m_Sizes(System.Enum.GetNames(GetType(Sizes)).Length - 1)
            For Each s As Sizes In System.Enum.GetValues(GetType(Sizes))
                m_Sizes(s) = DefaultSize(s)
            Next
            UpdatePageLocation()
        End Sub
        ''' <summary>
        ''' Rounds to the given number of decimals and converts the result to text. "..." is
        ''' appended when rounding lost anything. For example, 2.345 at precision 1 gives "2.3...",
        ''' while 2.5 gives "2.5".
        ''' </summary>
        Public Overloads Shared Function GetRoundValue(ByVal numericValue As Single, ByVal presicion As Integer) As String
            Dim returnedValue As String = CSng(Math.Round(numericValue, presicion))
            If Math.Abs(numericValue - CSng(returnedValue)) > 0 Then returnedValue += "..."
            Return returnedValue
        End Function
        ''' <summary>
        ''' Setting the WithEvents fields to Nothing also detaches the scroll and timer handlers.
        ''' The controls came from GlobalManager and are only released here; the timer is disposed
        ''' because this class created it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            m_HScrollbar = Nothing
            m_VScrollbar = Nothing
            m_Corner = Nothing
            m_GraphicEditor = Nothing
            m_Thumbnail = Nothing
            m_Sizes = Nothing
            m_GlobalManager = Nothing
            m_IsDisposed = True
            If Not m_Timer Is Nothing Then
                m_Timer.Dispose()
                m_Timer = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Call before a zoom or resize that uses CenterToCenter. For example, with client 800x600,
        ''' scroll (200,100), zoom 2 and page (96,48), the centre (400,300) becomes (600,400)/2 -
        ''' (96,48) = (204,152).
        ''' </summary>
        Public Sub UpdateCenterPoint()
            m_WindowCenterLogicPoint = WindowToPage(New Point(Size(Sizes.Client).Width \ 2, Size(Sizes.Client).Height \ 2))
        End Sub

        ''' <summary>
        ''' Wheel input with Ctrl held is ignored here, and so is any wheel input in read-only mode.
        ''' Shift turns the wheel horizontal. A negative Delta (wheel toward the user) scrolls down
        ''' or right.
        ''' </summary>
        Public Sub MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
            If My.Computer.Keyboard.CtrlKeyDown Then Return
            If m_GlobalManager.IsReadOnly Then Return
            If My.Computer.Keyboard.ShiftKeyDown Then
                MouseWheelOnHScrollbar(e.Delta)
            Else
                MouseWheelOnVScrollbar(e.Delta)
            End If
        End Sub

        ''' <summary>
        ''' Saves the scroll request and starts the timer. The tick handler acts only on every
        ''' second tick, so the workspace grows about 120 ms later; a repeated call before then just
        ''' replaces the saved request.
        ''' </summary>
        Private Sub TimerScrollbarValueOn(ByVal e As ScrollEventArgs)
            m_ScrollbarEvent = New ScrollEventArgs(ScrollEventType.SmallIncrement, e.NewValue, e.ScrollOrientation)
            If m_Timer Is Nothing Then
                m_Timer = New Timer : m_Timer.Interval = 60
            End If
            m_Timer.Enabled = True
        End Sub

        ''' <summary>
        ''' Moves by LargeChange, limited to the distance left. ChangeScrollbarValue then clamps the
        ''' result to the reachable range. For example, with Maximum 600, LargeChange 60 and Value
        ''' 500, the step is 60 and the target 560 is clamped to 541. Once the bar is already at its
        ''' end, the workspace grows instead. Always returns True.
        ''' </summary>
        Private Function MouseWheelOnVScrollbar(ByVal delta As Integer) As Boolean
            With m_VScrollbar
                If delta < 0 Then
                    If .Value < .Maximum - .LargeChange Then
                        Dim wheelValue = .Maximum - .Value
                        wheelValue = CInt(IIf(.LargeChange < wheelValue, .LargeChange, wheelValue))
                        ChangeScrollbarValue(m_VScrollbar, .Value + wheelValue)
                    Else
                        ' Passing the last reachable value makes ScrollBarPosition report Maximum,
                        ' so the workspace grows at its far end.
                        ScrollBarValueScroll(ScrollOrientation.VerticalScroll, .Maximum - .LargeChange + 1)
                        GlobalManager.Refresh(GlobalManager.GetLogicPrintingRegion, Nothing)
                    End If
                    Return True
                Else
                    If .Value > .Minimum Then
                        Dim wheelValue = .Value - .Minimum
                        wheelValue = CInt(IIf(.LargeChange < wheelValue, .LargeChange, wheelValue))
                        ChangeScrollbarValue(m_VScrollbar, .Value - wheelValue)
                    Else
                        ' Passing Minimum makes ScrollBarValueScroll grow the workspace at the
                        ' start and shift the page by the added amount.
                        ScrollBarValueScroll(ScrollOrientation.VerticalScroll, .Minimum)
                        GlobalManager.Refresh(GlobalManager.GetLogicPrintingRegion, Nothing)
                    End If
                    Return True
                End If
            End With
        End Function

        ''' <summary>
        ''' Horizontal counterpart of MouseWheelOnVScrollbar, with the same step and clamping rules.
        ''' </summary>
        Private Function MouseWheelOnHScrollbar(ByVal delta As Integer) As Boolean
            With m_HScrollbar
                If delta < 0 Then
                    If .Value < .Maximum - .LargeChange Then
                        Dim wheelValue = .Maximum - .Value
                        wheelValue = CInt(IIf(.LargeChange < wheelValue, .LargeChange, wheelValue))
                        ChangeScrollbarValue(m_HScrollbar, .Value + wheelValue)
                    Else
                        m_IsHorizontalScrollForced = 0
                        ScrollBarValueScroll(ScrollOrientation.HorizontalScroll, .Maximum - .LargeChange + 1)
                    End If
                    Return True
                Else
                    If .Value > .Minimum Then
                        Dim wheelValue = .Value - .Minimum
                        wheelValue = CInt(IIf(.LargeChange < wheelValue, .LargeChange, wheelValue))
                        ChangeScrollbarValue(m_HScrollbar, .Value - wheelValue)
                    Else
                        ScrollBarValueScroll(ScrollOrientation.HorizontalScroll, .Minimum)
                        GlobalManager.Refresh(GlobalManager.GetLogicPrintingRegion, Nothing)
                    End If
                    Return True
                End If
            End With
        End Function

        ''' <summary>
        ''' Manhattan distance, the sum of the axis differences: (0,0) to (3,4) gives 7, not 5.
        ''' </summary>
        Friend Shared Function DistancePoint(ByVal p1 As Point, ByVal p2 As Point) As Integer
            Return Math.Abs(p1.X - p2.X) + Math.Abs(p1.Y - p2.Y)
        End Function
        ''' <summary>
        ''' Same sum on Single coordinates, converted to Integer on return.
        ''' </summary>
        Friend Shared Function DistancePoint(ByVal p1 As PointF, ByVal p2 As PointF) As Integer
            Return Math.Abs(p1.X - p2.X) + Math.Abs(p1.Y - p2.Y)
        End Function

        ''' <summary>
        ''' Rounds to the nearest multiple of bound, and an exact half stays on the lower multiple.
        ''' With bound 12, 18 gives 12, 19 gives 24 and -7 gives -12, because the delta is measured
        ''' from the truncated multiple in both directions. halfBound uses integer division. A bound
        ''' of 0 or less returns 0, and with snapping off the value passes through.
        ''' </summary>
        Private Function GetSnapValue(ByVal value As Single, ByVal bound As Single) As Single
            If m_IsSnapOn Then
                If bound > 0 Then
                    Dim snapValue As Integer = CInt(Math.Truncate(value / bound) * bound)
                    Dim halfBound As Integer = CInt(bound \ 2)
                    Dim delta As Single = value - snapValue
                    If delta > halfBound Then
                        Return snapValue + bound
                    ElseIf delta >= -halfBound AndAlso delta <= halfBound Then
                        Return snapValue
                    Else
                        Return snapValue - bound
                    End If
                Else
                    Return Nothing
                End If
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' Offset past the last whole bound, for example 30 Mod 18 = 12. Returns 0 when snapping is
        ''' off or either argument is not positive.
        ''' </summary>
        Private Function GetRemainderValue(ByVal value As Single, ByVal bound As Single) As Single
            If m_IsSnapOn AndAlso value > 0 AndAlso bound > 0 Then
                Return value Mod bound
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' How far the scroll offset sits past the last zoomed grid line on each axis. For example,
        ''' scroll (30,50) with grid 12 at zoom 1.5 (a step of 18) gives (12,14).
        ''' </summary>
        Public Function GetScrollRemaiderPoint() As PointF
            Dim result = CType(GetScrollPoint(), PointF)
            result.X = GetRemainderValue(result.X, Size(Sizes.Grid).Width * m_GlobalManager.Percent)
            result.Y = GetRemainderValue(result.Y, Size(Sizes.Grid).Height * m_GlobalManager.Percent)
            Return result
        End Function
        ''' <summary>
        ''' Snaps a size in unzoomed units: width by the grid width and height by the grid height.
        ''' </summary>
        Public Function GetSnapSize(ByVal value As Size) As Size
            Return New Size(GetSnapValue(value.Width, Size(Sizes.Grid).Width), GetSnapValue(value.Height, Size(Sizes.Grid).Height))
        End Function

        ''' <summary>
        ''' Uses the grid width whatever axis the value belongs to.
        ''' </summary>
        Public Function GetSnapValue(ByVal value As Integer) As Integer
            Return GetSnapValue(value, Size(Sizes.Grid).Width)
        End Function

        ''' <summary>
        ''' Snaps a screen-pixel value to the zoomed grid step, for example to multiples of 18 at
        ''' zoom 1.5.
        ''' </summary>
        Public Function GetZoomSnapValue(ByVal value As Integer) As Integer
            Return GetSnapValue(value, Size(Sizes.Grid).Width * m_GlobalManager.Percent)
        End Function

        ''' <summary>
        ''' Used by the Location setter, so every stored location passes through here.
        ''' </summary>
        Public Function GetSnapPoint(ByVal p As Point) As Point
            Return New Point(GetSnapValue(p.X, Size(Sizes.Grid).Width), GetSnapValue(p.Y, Size(Sizes.Grid).Height))
        End Function
        Public Function GetSnapedPoint(ByVal pointDelta As PointF, ByVal e As MouseEventArgs) As PointF
            Return GetSnapedPoint(pointDelta, New PointF(e.X, e.Y))
        End Function
        ''' <summary>
        ''' Truncates toward zero, ignoring IsSnapOn. With grid 12, x=25 gives 24 and x=-5 gives 0,
        ''' because truncation is not a floor for negatives.
        ''' </summary>
        Public Function GetTruncateSnapPoint(ByVal e As Point) As Point
            Dim snapSize = Size(Sizes.Grid)
            Return New Point(Math.Truncate(e.X / snapSize.Width) * snapSize.Width, Math.Truncate(e.Y / snapSize.Height) * snapSize.Height)
        End Function
        ''' <summary>
        ''' Rounds up to the next grid line: with grid 12, x=25 gives 36 and x=24 stays 24.
        ''' </summary>
        Public Function GetCeilSnapPoint(ByVal e As Point) As Point
            Dim snapSize = Size(Sizes.Grid)
            Return New Point(Math.Ceiling(e.X / snapSize.Width) * snapSize.Width, Math.Ceiling(e.Y / snapSize.Height) * snapSize.Height)
        End Function

        ''' <summary>
        ''' Zoomed variant: at zoom 1.5 the step is 18, so x=40 gives 36. The product is rounded to
        ''' Integer when the Point is built.
        ''' </summary>
        Public Function GetTruncateSnapPoint(ByVal e As Point, ByVal percent As Single) As Point
            Dim snapSize = New SizeF(Size(Sizes.Grid).Width * percent, Size(Sizes.Grid).Height * percent)
            Return New Point(Math.Truncate(e.X / snapSize.Width) * snapSize.Width, Math.Truncate(e.Y / snapSize.Height) * snapSize.Height)
        End Function
        ''' <summary>
        ''' Zoomed ceiling: at zoom 1.5, x=40 gives 54.
        ''' </summary>
        Public Function GetCeilSnapPoint(ByVal e As Point, ByVal percent As Single) As Point
            Dim snapSize = New SizeF(Size(Sizes.Grid).Width * percent, Size(Sizes.Grid).Height * percent)
            Return New Point(Math.Ceiling(e.X / snapSize.Width) * snapSize.Width, Math.Ceiling(e.Y / snapSize.Height) * snapSize.Height)
        End Function

        ''' <summary>
        ''' Adds pointDelta, converts to unzoomed units, snaps, scales back and removes pointDelta,
        ''' so the grid is anchored where e + pointDelta = 0. For example, zoom 2, grid 12, e=(60,0)
        ''' and delta (10,0) give 70/2=35, which snaps to 36; 36*2 - 10 = 62.
        ''' </summary>
        Public Function GetSnapedPoint(ByVal pointDelta As PointF, ByVal e As PointF) As PointF
            Dim position = New PointF((e.X + pointDelta.X) / m_GlobalManager.Percent, (e.Y + pointDelta.Y) / m_GlobalManager.Percent)
            position.X = GetSnapValue(position.X, Size(Sizes.Grid).Width) * m_GlobalManager.Percent - pointDelta.X
            position.Y = GetSnapValue(position.Y, Size(Sizes.Grid).Height) * m_GlobalManager.Percent - pointDelta.Y
            Return position
        End Function
        ''' <summary>
        ''' Returns 4 * rounder points outlining rect with cut corners, and rounder 1 gives just the
        ''' four corners. Rounder 2 to 5 use fixed offsets (isStrong only widens the rounder 2 cut).
        ''' From 6 up, a quarter circle of radius 10 is used, or half the height when the height is
        ''' 20 or less. A rounder of 0 yields an empty array.
        ''' </summary>
        Public Shared Function GetRoundRectangle(ByVal rect As RectangleF, ByVal rounder As Integer, Optional ByVal isStrong As Boolean = False) As PointF()
            Dim points(4 * rounder - 1) As PointF
            Dim ps(rounder - 1) As PointF
            Dim innerRoundPercent As Single = CSng(IIf(rect.Height > 20, 10, rect.Height / 2))
            Select Case rounder
                Case 1
                    ps(0) = Point.Empty
                Case 2
                    If isStrong Then
                        ps(0) = New Point(0, 2)
                        ps(1) = New Point(2, 0)
                    Else
                        ps(0) = New Point(0, 1)
                        ps(1) = New Point(1, 0)
                    End If
                Case 3
                    ps(0) = New Point(0, 3)
                    ps(1) = New Point(1, 1)
                    ps(2) = New Point(3, 0)
                Case 4
                    ps(0) = New Point(0, 5)
                    ps(1) = New Point(1, 3)
                    ps(2) = New Point(3, 1)
                    ps(3) = New Point(5, 0)
                Case 5
                    ps(0) = New Point(0, 6)
                    ps(1) = New Point(1, 4)
                    ps(2) = New Point(2, 2)
                    ps(3) = New Point(4, 1)
                    ps(4) = New Point(6, 0)
                Case Else
                    Dim angle As Single = 0
                    Dim radian As Double = 0
                    ' Splits 90 degrees into rounder - 1 steps, so the first point lies at angle
                    ' 0, giving (0, R), and the last at 90 degrees, giving (R, 0). With rounder 6
                    ' and height 30, R is 10 and each step is 18 degrees.
                    angle = CSng(Math.PI / (2 * (rounder - 1)))
                    Dim i As Integer
                    For i = 0 To rounder - 1
                        ps(i).Y = innerRoundPercent - CSng(Math.Sin(radian) * innerRoundPercent)
                        ps(i).X = innerRoundPercent - CSng(Math.Cos(radian) * innerRoundPercent)
                        radian += angle
                    Next
            End Select
            InitializePolygon(points, rect, rounder, ps)
            Return points
        End Function

        ''' <summary>
        ''' Reuses the one corner table for all four corners by swapping X and Y and mirroring
        ''' against the right and bottom edges. points must hold 4 * pointsPerCorner entries and ps
        ''' pointsPerCorner.
        ''' </summary>
        Private Shared Sub InitializePolygon(ByVal points() As PointF, ByVal rect As RectangleF, ByVal pointsPerCorner As Integer, ByVal ps() As PointF)
            ' Each corner runs from (0, y) to (x, 0), so the outline goes top-left from the left
            ' edge to the top edge, then top-right, bottom-right and bottom-left, clockwise on
            ' screen.
            For i As Integer = 0 To pointsPerCorner - 1
                points(i).X = rect.X + ps(i).X
                points(i).Y = rect.Y + ps(i).Y
                points(i + pointsPerCorner).X = rect.X + rect.Width - ps(i).Y
                points(i + pointsPerCorner).Y = rect.Y + ps(i).X
                points(i + 2 * pointsPerCorner).X = rect.X + rect.Width - ps(i).X
                points(i + 2 * pointsPerCorner).Y = rect.Y + rect.Height - ps(i).Y
                points(i + 3 * pointsPerCorner).X = rect.X + ps(i).Y
                points(i + 3 * pointsPerCorner).Y = rect.Y + rect.Height - ps(i).X
            Next
        End Sub

        ''' <summary>
        ''' Either rebuilds the rounded outline at the zoomed size, so the corner detail suits the
        ''' zoom, or scales every point. At zoom 1 or more, only table-based outlines (rounder under
        ''' 6) are rebuilt and arcs are scaled. Below zoom 1, outlines are always rebuilt when
        ''' isZoomRounder is set. IsNoZoom only affects the rebuilt path; the branch choice and
        ''' GetZoomedPoints still use the current zoom.
        ''' </summary>
        Public Function GetZoomRegion(ByVal points() As PointF, ByVal startPoint As PointF, ByVal rounder As Integer, Optional ByVal isZoomRounder As Boolean = True, Optional ByVal IsNoZoom As Boolean = False) As PointF()
            Dim ResultPoints() As PointF
            Dim percent As Single = CSng(IIf(IsNoZoom, 1, GlobalManager.Percent))
            If GlobalManager.Percent >= 1 Then
                If isZoomRounder Then
                    If rounder < 6 Then
                        ResultPoints = GetResetPoints(points, rounder, startPoint, percent)
                    Else
                        ResultPoints = GetZoomedPoints(points, startPoint)
                    End If
                Else
                    ResultPoints = GetZoomedPoints(points, startPoint)
                End If
            Else
                If isZoomRounder Then
                    ResultPoints = GetResetPoints(points, rounder, startPoint, percent)
                Else
                    ResultPoints = GetZoomedPoints(points, startPoint)
                End If
            End If
            Return ResultPoints
        End Function

        ''' <summary>
        ''' Lowers the corner detail as zoom drops: 1 or more keeps rounder, [0.75,1) caps it at 5,
        ''' [0.5,0.75) at 3, [0.25,0.5) at 2, and anything smaller gives plain corners. For example,
        ''' zoom 0.6 with rounder 6 rebuilds with 3. Above zoom 1.5 the strong variant is requested.
        ''' </summary>
        Private Function GetResetPoints(ByVal points() As PointF, ByVal rounder As Integer, ByVal startPoint As PointF, ByVal percent As Single) As PointF()
            Dim rect As Rectangle = Bounds(points, rounder, startPoint, percent)
            Dim rounderResult As Integer = 1
            Select Case percent
                Case Is >= 1.0F
                    rounderResult = rounder
                Case 0.75F To 1.0F
                    rounderResult = CInt(IIf(rounder >= 5, 5, rounder))
                Case 0.5F To 0.75F
                    rounderResult = CInt(IIf(rounder >= 3, 3, rounder))
                Case 0.25F To 0.5F
                    rounderResult = CInt(IIf(rounder >= 2, 2, rounder))
            End Select
            Return GetRoundRectangle(rect, rounderResult, percent > 1.5)
        End Function
        ''' <summary>
        ''' Scales all points but the last with GetZoomPoint and the last with GetZoomPointEnd.
        ''' Below zoom 0.3 these push X one pixel left and one pixel right respectively. Needs at
        ''' least one point.
        ''' </summary>
        Private Function GetZoomedPoints(ByVal ps() As PointF, ByVal startPoint As PointF) As PointF()
            Dim points(ps.GetUpperBound(0)) As PointF
            Dim high = ps.GetUpperBound(0)
            For i As Integer = 0 To high - 1
                points(i) = GetZoomPoint(ps(i), startPoint)
            Next
            points(high) = GetZoomPointEnd(ps(high), startPoint)
            Return points
        End Function

        ''' <summary>
        ''' (count + 0.1) \ 4 gives the points per corner for an outline from GetRoundRectangle, for
        ''' example 24 points give 6. Left is the smaller X of the first and last points, both on
        ''' the left edge. Top is the Y of the first top-right point.
        ''' </summary>
        Private Function GetLocation(ByVal ps() As PointF) As Point
            Dim roundValue As Integer = CInt((ps.GetUpperBound(0) + 1.1) \ 4)
            Return New Point(Math.Min(ps(0).X, ps(ps.Length - 1).X), ps(roundValue).Y)
        End Function

        ''' <summary>
        ''' Right is the larger X of the first two bottom-right points, and the height runs from the
        ''' first top-right point to the first bottom-left point. With four plain corners this
        ''' reduces to points(2).X - left and points(3).Y - points(1).Y.
        ''' </summary>
        Private Function GetSize(ByVal ps() As PointF) As Size
            Dim roundValue As Integer = CInt((ps.GetUpperBound(0) + 1.1) \ 4)
            Return New Size(Math.Max(ps(2 * roundValue).X, ps(2 * roundValue + 1).X) - Math.Min(ps(0).X, ps(ps.Length - 1).X), ps(3 * roundValue).Y - ps(roundValue).Y)
        End Function
        ''' <summary>
        ''' ToZoom multiplies by the zoom and FromZoom divides, with the result rounded to Integer.
        ''' Any other mode returns an empty size.
        ''' </summary>
        Public Function GetSize(ByVal size As Size, ByVal index As PointConvertMode) As Size
            Select Case index
                Case PointConvertMode.ToZoom
                    Return New Size(size.Width * Percent, size.Height * Percent)
                Case PointConvertMode.FromZoom
                    Return New Size(size.Width / Percent, size.Height / Percent)
            End Select
        End Function
        ''' <summary>
        ''' Measures the outline unzoomed, moves it so startPoint is the origin, then scales both
        ''' location and size by percent.
        ''' </summary>
        Private Function Bounds(ByVal ps() As PointF, ByVal rounder As Integer, ByVal startPoint As PointF, ByVal percent As Single) As Rectangle
            Dim actualSize As Rectangle = New Rectangle(GetLocation(ps), GetSize(ps))
            actualSize.Location = New Point((actualSize.X - startPoint.X) * percent, (actualSize.Y - startPoint.Y) * percent)
            actualSize.Size = New Size(actualSize.Width * percent, actualSize.Height * percent)
            Return actualSize
        End Function

        ''' <summary>
        ''' Translates each point by -startPoint without scaling, unlike GetZoomPoint.
        ''' </summary>
        Public Function GetNormalPoints(ByVal points() As PointF, ByVal startPoint As PointF) As PointF()
            Dim pointsNormalized(points.GetUpperBound(0)) As PointF
            For i As Integer = 0 To points.GetUpperBound(0)
                pointsNormalized(i) = GetNormalPoint(points(i), startPoint)
            Next
            Return pointsNormalized
        End Function

        Public Function GetNormalPoint(ByVal pointOrigine As PointF, ByVal startPoint As PointF) As PointF
            Dim point As PointF
            point.X = pointOrigine.X - startPoint.X
            point.Y = pointOrigine.Y - startPoint.Y
            Return point
        End Function

        Public Function GetStartGridPoint(ByVal location As Point) As Point
            Return GetStartGridPoint(location.X, location.Y)
        End Function

        ''' <summary>
        ''' Offset in screen pixels from the window's top-left to the first zoomed grid line at or
        ''' after it. Rounding the quotient and adding 1 when it rounded down acts as a ceiling. For
        ''' example, grid 12 at zoom 1.5 is 18, and a scroll of 40 gives 40/18=2.22, raised to 3, so
        ''' 54-40=14. A grid that rounds to 0 pixels gives (0,0).
        ''' </summary>
        Public Function GetStartGridPoint(ByVal hScollValue As Integer, ByVal vScollValue As Integer) As Point
            Dim currentPoint As Point
            Dim gridSize As Point = New Point(CInt(Size(Sizes.Grid).Width * Percent), CInt(Size(Sizes.Grid).Height * Percent))
            If gridSize.X > 0 And gridSize.Y > 0 Then
                Dim currentPointF As PointF = New PointF(hScollValue / gridSize.X, vScollValue / gridSize.Y)
                currentPoint = New Point(currentPointF.X, currentPointF.Y)
                currentPoint.X += CInt(IIf(currentPoint.X < currentPointF.X, 1, 0))
                currentPoint.Y += CInt(IIf(currentPoint.Y < currentPointF.Y, 1, 0))
                currentPoint = New Point(currentPoint.X * gridSize.X - hScollValue, currentPoint.Y * gridSize.Y - vScollValue)
            Else
                currentPoint = Point.Empty
            End If
            Return currentPoint
        End Function


        ''' <summary>
        ''' Translates by -startPoint, then scales. Below zoom 0.3, X is truncated and moved one
        ''' pixel left.
        ''' </summary>
        Public Function GetZoomPoint(ByVal pointOrigine As PointF, ByVal startPoint As PointF) As PointF
            Dim point As PointF
            If Percent < 0.3 Then
                point.X = Math.Truncate((pointOrigine.X - startPoint.X) * Percent - 1)
            Else
                point.X = (pointOrigine.X - startPoint.X) * Percent
            End If
            point.Y = (pointOrigine.Y - startPoint.Y) * Percent
            Return point
        End Function

        ''' <summary>
        ''' Same as GetZoomPoint except that below zoom 0.3, X is truncated and moved one pixel
        ''' right instead of left.
        ''' </summary>
        Public Function GetZoomPointEnd(ByVal pointOrigine As PointF, ByVal startPoint As PointF) As PointF
            Dim point As PointF
            If Percent < 0.3 Then
                point.X = Math.Truncate((pointOrigine.X - startPoint.X) * Percent + 1)
                point.Y = (pointOrigine.Y - startPoint.Y) * Percent
            Else
                point.X = (pointOrigine.X - startPoint.X) * Percent
                point.Y = (pointOrigine.Y - startPoint.Y) * Percent
            End If
            Return point
        End Function
        Public Function GetZoomSize(ByVal originalSize As Size) As Size
            Return New Size(originalSize.Width * Percent, originalSize.Height * Percent)
        End Function
        ''' <summary>
        ''' CInt rounds the zoom to a whole number before halving: zoom 1 gives 1, 2.6 gives 2 and 4
        ''' gives 3.
        ''' </summary>
        Public Function GetBordSize() As Integer
            Return CInt(Percent) \ 2 + 1
        End Function
        Public Function GetPoint(ByVal p As PointF, ByVal index As PointConvertMode) As Point
            Return GetPoint(p.X, p.Y, index)
        End Function
        Public Function GetPointF(ByVal p As PointF, ByVal index As PointConvertMode) As PointF
            Return GetPointF(p.X, p.Y, index)
        End Function

        ''' <summary>
        ''' ToZoom multiplies by the zoom and FromZoom divides, rounding to Integer; any other mode
        ''' returns an empty point.
        ''' </summary>
        Public Function GetPoint(ByVal x As Single, ByVal y As Single, ByVal index As PointConvertMode) As Point
            Select Case index
                Case PointConvertMode.ToZoom
                    Return New Point(x * Percent, y * Percent)
                Case PointConvertMode.FromZoom
                    Return New Point(x / Percent, y / Percent)
            End Select
        End Function
        ''' <summary>
        ''' Uses the percent passed in rather than the current zoom; the rectangle is moved relative
        ''' to logicLocation and then scaled.
        ''' </summary>
        Public Function GetWindowRectangleFromLogic(ByRef logicLocation As PointF, ByRef logicRectangle As RectangleF, ByRef percent As Single) As Rectangle
            Return New Rectangle((logicRectangle.X - logicLocation.X) * percent, (logicRectangle.Y - logicLocation.Y) * percent, logicRectangle.Width * percent, logicRectangle.Height * percent)
        End Function
        Public Function GetPointF(ByVal x As Single, ByVal y As Single, ByVal index As PointConvertMode) As PointF
            Select Case index
                Case PointConvertMode.ToZoom
                    Return New PointF(x * Percent, y * Percent)
                Case PointConvertMode.FromZoom
                    Return New PointF(x / Percent, y / Percent)
            End Select
        End Function

        ''' <summary>
        ''' The location goes through GetZoomPoint, including its low-zoom X shift, and Point.Round;
        ''' the size is scaled separately.
        ''' </summary>
        Public Function GetZoomRectangle(ByVal rect As Rectangle, ByVal startPoint As Point) As Rectangle
            Return New Rectangle(Point.Round(GetZoomPoint(rect.Location, startPoint)), GetZoomSize(rect.Size))
        End Function

        ''' <summary>
        ''' Location and size are converted separately, each rounded to Integer, so the right edge
        ''' can differ by a pixel from converting the corner point.
        ''' </summary>
        Public Function GetRectangle(ByVal rect As Rectangle, ByVal index As PointConvertMode) As Rectangle
            Dim location As PointF = CType(GetPoint(CType(rect.Location, PointF), index), PointF)
            Dim size As PointF = CType(GetPoint(CSng(rect.Width), CSng(rect.Height), index), PointF)
            Return New Rectangle(location.X, location.Y, size.X, size.Y)
        End Function
        ''' <summary>
        ''' Same conversion without rounding.
        ''' </summary>
        Public Function GetRectangleF(ByVal rect As RectangleF, ByVal index As PointConvertMode) As RectangleF
            Dim location As PointF = GetPointF(rect.Location, index)
            Dim size As PointF = GetPointF(rect.Width, rect.Height, index)
            Return New RectangleF(location.X, location.Y, size.X, size.Y)
        End Function

        ''' <summary>
        ''' Window pixel to zoomed workspace pixel: mouse (10,20) with scroll (300,150) gives
        ''' (310,170).
        ''' </summary>
        Public Function GetScrollPoint(ByVal e As MouseEventArgs) As Point
            Return New Point(m_HScrollbar.Value + e.X, m_VScrollbar.Value + e.Y)
        End Function
        Public Function GetScrollPoint(ByVal e As PointF) As Point
            Return New Point(CInt(m_HScrollbar.Value + e.X), CInt(m_VScrollbar.Value + e.Y))
        End Function
        ''' <summary>
        ''' Adds an extra pixel offset after applying the scroll position.
        ''' </summary>
        Public Function GetScrollPoint(ByVal e As PointF, ByVal correction As Point) As Point
            Return New Point(CInt(m_HScrollbar.Value + e.X), CInt(m_VScrollbar.Value + e.Y)) + CType(correction, Size)
        End Function

        Public Function GetScrollPointf(ByVal e As PointF) As PointF
            Return New PointF(m_HScrollbar.Value + e.X, m_VScrollbar.Value + e.Y)
        End Function

        ''' <summary>
        ''' Returns (0,0) when either bar is missing, as after Dispose.
        ''' </summary>
        Public Function GetScrollPoint() As Point
            If m_HScrollbar Is Nothing OrElse m_VScrollbar Is Nothing Then Return Point.Empty
            Return New Point(m_HScrollbar.Value, m_VScrollbar.Value)
        End Function
        ''' <summary>
        ''' Pulls window back inside region's far edge, but never before region's start. With region
        ''' (50,50,200,200) and window (220,220,100,100), the overlap is 30x30, so the location
        ''' moves back by 70 to (150,150). With no overlap the result is region's location.
        ''' </summary>
        Public Shared Function GetNearestPlaceInRegion(ByVal window As Rectangle, ByVal region As Rectangle) As Point
            Dim corrected = Rectangle.Intersect(window, region)
            If Not corrected.IsEmpty Then
                corrected.Location = corrected.Location - New Size(New Point(window.Width - corrected.Width, window.Height - corrected.Height))
                Return New Point(CInt(IIf(corrected.X < region.X, region.X, corrected.X)),
                CInt(IIf(corrected.Y < region.Y, region.Y, corrected.Y)))
            End If
            Return region.Location
        End Function
        ''' <summary>
        ''' Visible area in zoomed workspace pixels: the scroll position plus the editor control's
        ''' size.
        ''' </summary>
        Public Function GetWorkRectangle() As Rectangle
            Dim location = GetScrollPoint()
            Return New Rectangle(location, GetWorkRectangleSize())
        End Function
        Public Function GetWorkRectangleSize() As Size
            Return m_GraphicEditor.Size
        End Function

        ''' <summary>
        ''' Snaps to the zoomed grid anchored at the page's top-left instead of the workspace
        ''' origin. At zoom 1 with grid 12, page (96,48) and scroll (100,0), the correction is
        ''' (4,-48). Then e=(20,20) becomes (24,-28), truncates toward zero to (24,-24), and comes
        ''' back as (20,24).
        ''' </summary>
        Public Function GetSnapedPointWithPage(ByVal e As Point) As Point
            Dim snapSize = GetPointF(New PointF(Size(Sizes.Grid).Width, Size(Sizes.Grid).Height), Edit.Enums.PointConvertMode.ToZoom)
            Dim pageCorrection = GetScrollPoint() - CType(GetPoint(Me(Locations.Page), PointConvertMode.ToZoom), Size)
            Dim correctedPoint = e + CType(pageCorrection, Size)
            Dim snappedPoint = New Point(Math.Truncate(correctedPoint.X / snapSize.X) * snapSize.X, Math.Truncate(correctedPoint.Y / snapSize.Y) * snapSize.Y)
            Return snappedPoint - CType(pageCorrection, Size)
        End Function
        ''' <summary>
        ''' Visible area in page units: the scroll position and editor size are divided by the zoom,
        ''' then the page location is subtracted.
        ''' </summary>
        Public Function GetLogicWindowRectangle() As RectangleF
            Dim location = GetScrollPoint()
            Dim workRectangle = GetWorkRectangleSize()
            Dim result = GetRectangleF(New RectangleF(CType(location, PointF), CType(workRectangle, SizeF)), PointConvertMode.FromZoom)
            result.Location -= CType(Me(Locations.Page), Size)
            Return result
        End Function
        ''' <summary>
        ''' Turns a negative width or height into a positive one by moving the origin: (10,10,-4,6)
        ''' becomes (6,10,4,6).
        ''' </summary>
        Public Shared Function ConvertRectangle(ByVal rect As Rectangle) As Rectangle
            Return New Rectangle(rect.X + IIf(rect.Width < 0, rect.Width, 0), rect.Y + CInt(IIf(rect.Height < 0, rect.Height, 0)), Math.Abs(rect.Width), Math.Abs(rect.Height))
        End Function

        Public Shared Function ConvertRectangleF(ByVal rect As RectangleF) As RectangleF
            Return New RectangleF(rect.X + IIf(rect.Width < 0, rect.Width, 0), rect.Y + IIf(rect.Height < 0, rect.Height, 0), Math.Abs(rect.Width), Math.Abs(rect.Height))
        End Function
        ''' <summary>
        ''' Bounding box of a segment. When the rounded X or Y difference is 0, that side becomes a
        ''' 6-pixel band centred on the line. From (10,5) to (10,40) this gives (7,5,6,35).
        ''' </summary>
        Public Shared Function ConvertRectangleFromLine(ByVal pointFrom As PointF, ByVal pointTo As PointF) As Rectangle
            Dim deltaX As Integer = CInt(pointTo.X - pointFrom.X)
            Dim deltaY As Integer = CInt(pointTo.Y - pointFrom.Y)
            Dim result = ConvertRectangle(New Rectangle(pointFrom.X, pointFrom.Y, deltaX, deltaY))
            If Math.Abs(deltaX) < 1 Then
                result.X -= LineDemiSize
                result.Width = LineSize
            ElseIf Math.Abs(deltaY) < 1 Then
                result.Y -= LineDemiSize
                result.Height = LineSize
            End If
            Return result
        End Function

        ''' <summary>
        ''' Same as the two-point overload, then grown by one pixel on every side, so (7,5,6,35)
        ''' becomes (6,4,8,37).
        ''' </summary>
        Public Shared Function ConvertRectangleFromLine(ByVal pointFrom As PointF, ByVal pointTo As PointF, ByVal addition As Integer) As Rectangle
            Dim deltaX As Integer = CInt(pointTo.X - pointFrom.X)
            Dim deltaY As Integer = CInt(pointTo.Y - pointFrom.Y)
            Dim result = ConvertRectangle(New Rectangle(pointFrom.X, pointFrom.Y, deltaX, deltaY))
            If Math.Abs(deltaX) < 1 Then
                result.X -= LineDemiSize
                result.Width = LineSize
            ElseIf Math.Abs(deltaY) < 1 Then
                result.Y -= LineDemiSize
                result.Height = LineSize
            End If
            Return New Rectangle(result.Location - New Point(1, 1), result.Size + New Size(2, 2))
        End Function

        ''' <summary>
        ''' Bounding box of two points in either order, anchored at p2 rounded.
        ''' </summary>
        Public Shared Function ConvertRectangle(ByVal p1 As PointF, ByVal p2 As PointF) As Rectangle
            Dim delta = New Size(p1.X - p2.X, p1.Y - p2.Y)
            Return ConvertRectangle(New Rectangle(Point.Round(p2), delta))
        End Function
        ''' <summary>
        ''' Single-precision version of the banded segment bounds, using the same 6-pixel band for
        ''' axis-aligned lines.
        ''' </summary>
        Public Shared Function ConvertRectangleFFromLine(ByVal pointFrom As PointF, ByVal pointTo As PointF) As RectangleF
            Dim deltaX As Integer = CInt(pointTo.X - pointFrom.X)
            Dim deltaY As Integer = CInt(pointTo.Y - pointFrom.Y)
            Dim result = ConvertRectangleF(New RectangleF(pointFrom.X, pointFrom.Y, deltaX, deltaY))
            If Math.Abs(deltaX) < 1 Then
                result.X -= CInt(LineDemiSize)
                result.Width = LineSize
            ElseIf Math.Abs(deltaY) < 1 Then
                result.Y -= CInt(LineDemiSize)
                result.Height = LineSize
            End If
            Return result
        End Function
        ''' <summary>
        ''' Grows the segment's box by value on every side with no band, so a horizontal line ends
        ''' up 2 * value high.
        ''' </summary>
        Public Shared Function ConvertRectangleFFromLine(ByVal pointFrom As PointF, ByVal pointTo As PointF, ByVal value As Single) As RectangleF
            Dim result = ConvertRectangleF(New RectangleF(pointFrom.X, pointFrom.Y, pointTo.X - pointFrom.X, pointTo.Y - pointFrom.Y))
            Return New RectangleF(result.Left - value, result.Top - value, result.Width + 2 * value, result.Height + 2 * value)
        End Function
        ''' <summary>
        ''' Unions the regions of shapes that intersect boundRegion, only the selected ones when
        ''' isCheckSelected is True. masterShape is set to the last such shape marked SelectedMaster
        ''' and keeps its previous value if none is.
        ''' </summary>
        Public Function GetRegionSelected(ByRef g As System.Drawing.Graphics, ByVal shapes As ShapeSelectCollection, ByRef masterShape As Shape, ByVal isCheckSelected As Boolean, ByVal boundRegion As Rectangle) As Region
            Dim region As Region = New Region()
            Dim visiblerect As Rectangle = boundRegion
            region.MakeEmpty()
            For Each shape As Shape In shapes
                If Not isCheckSelected OrElse shape.Selected Then
                    If shape.IntersectWith(visiblerect) Then
                        If shape.SelectedMaster Then masterShape = shape
                        shape.Union(region)
                    End If
                End If
            Next
            Return region
        End Function

        ''' <summary>
        ''' Docks the vertical bar to the right edge and the horizontal bar to the bottom edge. The
        ''' corner box fills the square where they meet.
        ''' </summary>
        Public Sub AdjustScrollbarLocation(ByVal clientSize As Size)
            VScrollbar1.Left = clientSize.Width - VScrollbar1.Width
            HScrollbar1.Top = clientSize.Height - HScrollbar1.Height
            m_Corner.Location = New Point(m_VScrollbar.Left, m_HScrollbar.Top)
            m_Corner.Size = New Size(m_VScrollbar.Width, m_HScrollbar.Height)
        End Sub
        Private Sub AdjustBackgroundLocation()
            GraphicEditor.Location = m_BackgroundLocation
        End Sub

        ''' <summary>
        ''' Rebuilds both bars for the zoomed workspace. isUseOldValue keeps each current value
        ''' (clamped); otherwise the view is recentred on m_WindowCenterLogicPoint.
        ''' </summary>
        Private Sub AdjustScrollBars(ByVal isUseOldValue As Boolean)
            Dim workSpace As Size
            workSpace = New Size(Size(Sizes.WorkSpace).Width * Percent, Size(Sizes.WorkSpace).Height * Percent)
            AdjustScrollbar(HScrollbar1, workSpace.Width, Size(Sizes.Client).Width, CInt(IIf(isUseOldValue, ScrollValues.ValueToValue, ScrollValues.CenterToCenter)))
            AdjustScrollbar(VScrollbar1, workSpace.Height, Size(Sizes.Client).Height, CInt(IIf(isUseOldValue, ScrollValues.ValueToValue, ScrollValues.CenterToCenter)))
        End Sub

        ''' <summary>
        ''' Keeps the scrollable range and the value's share of Maximum while setting LargeChange to
        ''' five zoomed grid steps. With Maximum 600, LargeChange 60, Value 300 and a 24-pixel step,
        ''' the result is Maximum 660, LargeChange 120 and Value 330.
        ''' </summary>
        Private Sub AdjustScrollbarRatio(ByVal scroll As ScrollBar)
            With scroll
                Dim scrollableRange As Single = .Maximum - .LargeChange
                Dim smallChange = CSng(m_GlobalManager.Size(Sizes.Grid).Width * m_GlobalManager.Percent)
                Dim fullChange As Single = ScrollbarSpeedSize * smallChange
                Dim oldValueRatio = CSng(.Value / .Maximum)

                .Maximum = CInt(scrollableRange + fullChange)
                .LargeChange = fullChange
                .SmallChange = smallChange
                .Value = CInt(.Maximum * oldValueRatio)
            End With
        End Sub

        ''' <summary>
        ''' Returns ScrollbarSpeed divided by the zoom, or 0 when largeChange is not positive.
        ''' </summary>
        Private Function ZoomRatio(ByVal largeChange As Integer, ByVal maxValue As Integer) As Single
            If largeChange <= 0 Then
                Return Nothing
            Else
                Return ScrollbarSpeed / m_GlobalManager.Percent
            End If
        End Function

        Private Sub AdjustScrollbarsRatio()
        End Sub

        ''' <summary>
        ''' Returns (min + (max - min) * (2 + zoom/12) / 3) / max. For min 0, max 300 and zoom 1,
        ''' this is 208.33/300, about 0.694.
        ''' </summary>
        Private Function GetAdjusteredValue(ByVal minValue As Integer, ByVal maxValue As Integer) As Single
            Dim difference = CSng((maxValue - minValue) * (2 + Percent / 12) / 3)
            Return (minValue + difference) / maxValue
        End Function
        ''' <summary>
        ''' Snaps the size as if it were a point, so width and height become grid multiples just
        ''' like the location.
        ''' </summary>
        Public Function GetSnapRectangle(ByVal rect As Rectangle) As Rectangle
            Dim snapedSize = GetSnapPoint(New Point(rect.Width, rect.Height))
            Return New Rectangle(GetSnapPoint(rect.Location), New Size(snapedSize.X, snapedSize.Y))
        End Function
        ''' <summary>
        ''' Maximum is set to the content overflow plus LargeChange, so the last reachable value,
        ''' Maximum - LargeChange + 1, equals the overflow + 1. For example, a workspace of 1200 at
        ''' zoom 1 with client 800 and grid 12 gives Maximum 460, LargeChange 60 and a last value of
        ''' 401. oldValue is read first because changing Maximum can move Value.
        ''' </summary>
        Private Sub AdjustScrollbar(ByVal scroll As ScrollBar, ByVal lengthVirtual As Integer, ByVal lengthReal As Integer, ByVal intialIndex As ScrollValues)
            Dim oldValue As Single = scroll.Value
            Dim actualScrollbarValue = lengthVirtual - lengthReal
            Dim smallChange As Double = m_GlobalManager.Size(Sizes.Grid).Width * m_GlobalManager.Percent
            Dim fullChange As Double = ScrollbarSpeedSize * smallChange
            scroll.Maximum = CInt(actualScrollbarValue + fullChange)
            scroll.Minimum = 0
            scroll.LargeChange = CInt(fullChange)
            scroll.SmallChange = CInt(smallChange)
            Select Case intialIndex
                Case ScrollValues.ValueToValue
                    ChangeScrollbarValue(scroll, CInt(oldValue))
                Case ScrollValues.CenterToCenter
                    ' Zooms the saved centre point plus the page offset. For example, (204,152) +
                    ' (96,48) at zoom 2 gives (600,400), and a client width of 800 then gives a
                    ' horizontal value of 200.
                    Dim centerPoint = GetPoint(CType(m_WindowCenterLogicPoint + CType(Me(Locations.Page), Size), PointF), PointConvertMode.ToZoom)
                    If TypeOf (scroll) Is HScrollBar Then
                        ChangeScrollbarValue(scroll, centerPoint.X - Size(Sizes.Client).Width \ 2)
                    Else
                        ChangeScrollbarValue(scroll, centerPoint.Y - Size(Sizes.Client).Height \ 2)
                    End If
                Case ScrollValues.ToMinumum
                    scroll.Value = scroll.Minimum
                Case ScrollValues.ToMaximum
                    scroll.Value = scroll.Maximum - scroll.LargeChange + 1
            End Select
        End Sub

        ''' <summary>
        ''' When both bars are visible, each is shortened by the other's thickness so neither covers
        ''' the corner.
        ''' </summary>
        Public Sub AdjustScrollbarsSize(ByVal clientSize As Size)
            If VScrollbar1.Visible Then
                VScrollbar1.Height = CInt(IIf(HScrollbar1.Visible, clientSize.Height - HScrollbar1.Height, clientSize.Height))

            End If
            If HScrollbar1.Visible Then
                HScrollbar1.Width = CInt(IIf(VScrollbar1.Visible, clientSize.Width - VScrollbar1.Width, clientSize.Width))
            End If
        End Sub

        ''' <summary>
        ''' m_Manual stays set for the whole resize, so the bar changes cause no intermediate
        ''' refreshes. The layout work is skipped for an empty client area, such as a minimised
        ''' window. Exceptions are logged and swallowed, and the Finally block always redraws once
        ''' and clears the flag.
        ''' </summary>
        Public Sub WindowResize(ByVal clientSize As Size, ByVal windowSize As Size, ByVal isUseOldValue As Boolean)
            Try
                m_Manual = True
                Me.Size(Sizes.Client) = clientSize
                Me.Size(Sizes.Window) = windowSize
                If clientSize.Height > 0 And clientSize.Width > 0 Then
                    m_GlobalManager.PageResize(False)
                    AdjustScrollBars(isUseOldValue)
                    AdjustWorkSpace()
                End If
            Catch ex As Exception
                Logger.Debug("While window resizing.", ex)
            Finally
                m_Manual = False
                GlobalManager.RedrawGraphEditorImage()
            End Try
        End Sub

        ''' <summary>
        ''' Clamps into [Minimum, Maximum - LargeChange + 1], the range a user can reach. Values
        ''' above go to the top of that range and values below go to Minimum.
        ''' </summary>
        Private Sub ChangeScrollbarValue(ByVal scrollBar As ScrollBar, ByVal value As Integer)
            Select Case value
                Case scrollBar.Minimum To scrollBar.Maximum - scrollBar.LargeChange + 1
                    scrollBar.Value = value
                Case Is >= scrollBar.Maximum - scrollBar.LargeChange + 1
                    scrollBar.Value = scrollBar.Maximum - scrollBar.LargeChange + 1
                Case Else
                    scrollBar.Value = scrollBar.Minimum
            End Select
        End Sub

        ''' <summary>
        ''' Visible area in unzoomed workspace units. Unlike GetLogicWindowRectangle, the page
        ''' location is not subtracted.
        ''' </summary>
        Public Function GetNormalWorkSpace() As Rectangle
            Dim location = GetPoint(GetScrollPoint(), PointConvertMode.FromZoom)
            Return New Rectangle(location.X, location.Y, m_GraphicEditor.Width / Percent, m_GraphicEditor.Height / Percent)
        End Function
        Public Function GetLogicPointFromMouseEvent(ByVal e As MouseEventArgs) As Point
            Return WindowToPage(New Point(e.X, e.Y))
        End Function
        Public Function WindowToPage(ByVal e As MouseEventArgs) As Point
            Return WindowToPage(New Point(e.X, e.Y))
        End Function

        ''' <summary>
        ''' Adds the scroll position, divides by the zoom with rounding, then subtracts the page
        ''' location. With scroll (200,100), zoom 2 and page (96,48), the window point (400,300)
        ''' maps to (204,152).
        ''' </summary>
        Public Function WindowToPage(ByVal e As Point) As Point
            Return GetPoint(GetScrollPoint(CType(e, PointF)), PointConvertMode.FromZoom) - CType(Me(Locations.Page), Size)
        End Function
        ''' <summary>
        ''' Same as WindowToPage but keeps fractions, for example 300.5 / 2 = 150.25 before the page
        ''' is subtracted.
        ''' </summary>
        Public Function WindowToPageF(ByVal e As Point) As PointF
            Return GetPointF(GetScrollPointf(e), PointConvertMode.FromZoom) - CType(Me(Locations.Page), Size)
        End Function

        ''' <summary>
        ''' Page coordinates of the window's top-left corner.
        ''' </summary>
        Public Function WindowToPage() As Point
            Return WindowToPage(Point.Empty)
        End Function

        ''' <summary>
        ''' Returns False and changes nothing for a region with zero width or height, or an empty
        ''' client area. AdjustWorkSpace runs first so the region fits and Page may shift. On an
        ''' axis not selected in index, the current zoom remains the bound, so a single-axis fit can
        ''' zoom out but never in. With usable 800x600, region 400x600 and both axes selected, the
        ''' zoom becomes min(1, 2) = 1.
        ''' </summary>
        Public Function FitWindowToLogicRegion(ByVal logicRegion As Rectangle, ByVal index As ZoomFits) As Boolean

            If logicRegion.Width = 0 OrElse logicRegion.Height = 0 Then Return False
            If Size(Sizes.Client).IsEmpty Then Return False
            AdjustWorkSpace(logicRegion)
            Dim windowVirtualSize = Size(Sizes.Client)
            If HScrollbar1.Visible Then windowVirtualSize.Height -= HScrollbar1.Height
            If VScrollbar1.Visible Then windowVirtualSize.Width -= VScrollbar1.Width
            Dim leftBound As Double = GlobalManager.Percent
            Dim rightBound As Double = GlobalManager.Percent
            If (index And ZoomFits.Height) = ZoomFits.Height Then
                leftBound = windowVirtualSize.Height / logicRegion.Height
            End If
            If (index And ZoomFits.Width) = ZoomFits.Width Then
                rightBound = windowVirtualSize.Width / logicRegion.Width
            End If
            GlobalManager.Percent = CSng(Math.Min(leftBound, rightBound))
            If (index And ZoomFits.CenterScreen) = ZoomFits.CenterScreen Then

                ' Converts the usable area to logical units. When it is wider than the region, the
                ' region start moves back by half the slack: at zoom 1, 800 against 400 moves X by
                ' -200, which centres the region.
                windowVirtualSize = New Size(Math.Ceiling(windowVirtualSize.Width / GlobalManager.Percent), Math.Ceiling(windowVirtualSize.Height / GlobalManager.Percent))
                Dim correctedPoint As Point = New Point((windowVirtualSize.Width - logicRegion.Width) / -2, (windowVirtualSize.Height - logicRegion.Height) / -2)
                correctedPoint.X = CInt(IIf(correctedPoint.X < 0, correctedPoint.X, 0))
                correctedPoint.Y = CInt(IIf(correctedPoint.Y < 0, correctedPoint.Y, 0))
                logicRegion.Offset(correctedPoint)
            End If
            ' MoveScrollbarTo takes workspace units, so the page location is added back to the
            ' page-relative region.
            MoveScrollbarTo(logicRegion.Location + CType(Me(Locations.Page), Size))
            Return True
        End Function

        ''' <summary>
        ''' Adds the scroll position to the location, divides the whole rectangle by the zoom, then
        ''' subtracts the page location.
        ''' </summary>
        Public Function GetLogicRectangleFromMouseEvent(ByVal rect As Rectangle) As Rectangle
            GetLogicRectangleFromMouseEvent = New Rectangle(GetScrollPoint(rect.Location), rect.Size)
            GetLogicRectangleFromMouseEvent = GetRectangle(GetLogicRectangleFromMouseEvent, PointConvertMode.FromZoom)
            GetLogicRectangleFromMouseEvent.Location -= CType(Me(Locations.Page), Size)
        End Function
        ''' <summary>
        ''' The location passes through GetScrollPoint(PointF) and is rounded to whole pixels before
        ''' scaling; the size keeps its fractions.
        ''' </summary>
        Public Function GetLogicRectanglefFromMouseEvent(ByVal rect As RectangleF) As RectangleF
            GetLogicRectanglefFromMouseEvent = New RectangleF(GetScrollPoint(rect.Location), rect.Size)
            GetLogicRectanglefFromMouseEvent = GetRectangleF(GetLogicRectanglefFromMouseEvent, PointConvertMode.FromZoom)
            GetLogicRectanglefFromMouseEvent.Location -= CType(Me(Locations.Page), Size)
        End Function

        ''' <summary>
        ''' e is in unzoomed workspace units. It is scaled by the zoom, offset by the pixel
        ''' adjustments and clamped to each bar's range. For example, e=(96,48) at zoom 1 with
        ''' adjustments -9 gives (87,39). m_Manual suppresses the per-bar refresh, and one redraw
        ''' follows only if a bar moved. Returns how far each bar moved.
        ''' </summary>
        Public Function MoveScrollbarTo(ByVal e As Point, ByVal adjustX As Integer, ByVal adjustY As Integer) As Point
            Dim value As Point = New Point(CInt(e.X * Percent), CInt(e.Y * Percent))
            Dim adjustPoint As Point = Nothing
            Dim invalidate As Boolean
            Dim hScrollbarValue = GetNearestHScrollbarValue(value.X + adjustX)
            Dim vScrollbarValue = GetNearestVScrollbarValue(value.Y + adjustY)
            hScrollbarValue = Math.Max(hScrollbarValue, HScrollbar1.Minimum)
            vScrollbarValue = Math.Max(vScrollbarValue, VScrollbar1.Minimum)
            adjustPoint.X = hScrollbarValue - HScrollbar1.Value
            adjustPoint.Y = vScrollbarValue - VScrollbar1.Value
            m_Manual = True
            If HScrollbar1.Value <> hScrollbarValue Then HScrollbar1.Value = hScrollbarValue : invalidate = True
            If VScrollbar1.Value <> vScrollbarValue Then VScrollbar1.Value = vScrollbarValue : invalidate = True
            m_Manual = False
            If invalidate Then
                If Logger.IsDebugEnabled Then Logger.Debug("Moving Scrollbar To {0} invokes graphic editor invalidate", e.ToString)
                GlobalManager.RedrawGraphEditorImage()
            End If
            Return adjustPoint
        End Function

        Public Function MoveScrollbarTo(ByVal e As Point) As Point
            Return MoveScrollbarTo(e, 0, 0)
        End Function

        Private Function GetNearestHScrollbarValue(ByVal x As Integer) As Integer
            Return GetNearestScrollBarValue(m_HScrollbar, x)
        End Function

        Private Function GetNearestVScrollbarValue(ByVal y As Integer) As Integer
            Return GetNearestScrollBarValue(m_VScrollbar, y)
        End Function

        ''' <summary>
        ''' The Maximum band starts one below the last reachable value, so a bar sitting one step
        ''' short of its end already counts as at the end.
        ''' </summary>
        Private Function ScrollBarPosition(ByVal scrollBar As ScrollBar, ByVal value As Integer) As Positions

            Select Case value
                Case Is <= scrollBar.Minimum
                    Return Positions.Minimum
                Case Is >= scrollBar.Maximum - scrollBar.LargeChange
                    Return Positions.Maximum
                Case Else
                    Return Positions.Middle
            End Select
        End Function

        ''' <summary>
        ''' A hidden bar always yields Minimum. Values at or past Maximum - LargeChange jump to the
        ''' last reachable value, Maximum - LargeChange + 1.
        ''' </summary>
        Private Function GetNearestScrollBarValue(ByVal scrollBar As ScrollBar, ByVal value As Integer) As Integer

            If scrollBar.Visible Then
                Select Case value
                    Case Is <= scrollBar.Minimum
                        Return scrollBar.Minimum
                    Case Is >= scrollBar.Maximum - scrollBar.LargeChange
                        Return scrollBar.Maximum - scrollBar.LargeChange + 1
                    Case Else
                        Return value
                End Select
            Else
                Return scrollBar.Minimum
            End If
        End Function

        ''' <summary>
        ''' Ctrl is masked off for matching. Arrows move by SmallChange, and at an edge they grow
        ''' the workspace instead unless the editor is read-only. Ctrl turns Home/End into
        ''' page-corner moves and PageUp/PageDown into horizontal moves. Direct Value assignments
        ''' leave m_Manual False, so ScrollBar_ValueChanged refreshes the view. Unhandled keys
        ''' return before an in-progress mouse action is cancelled.
        ''' </summary>
        Public Sub MoveScrollbarTo(ByVal index As Keys)
            Select Case index And (Not Keys.Control)
                Case Keys.Up
                    If m_VScrollbar.Value = m_VScrollbar.Minimum Then
                        If Not m_GlobalManager.IsReadOnly Then
                            ScrollBarValueScroll(ScrollOrientation.VerticalScroll, m_VScrollbar.Minimum)
                            GlobalManager.RedrawGraphEditorImage()
                        End If
                    Else
                        m_VScrollbar.Value = GetNearestVScrollbarValue(m_VScrollbar.Value - m_VScrollbar.SmallChange)
                    End If
                Case Keys.Down
                    If m_VScrollbar.Value >= m_VScrollbar.Maximum - m_VScrollbar.LargeChange Then
                        If Not m_GlobalManager.IsReadOnly Then
                            ScrollBarValueScroll(ScrollOrientation.VerticalScroll, m_VScrollbar.Maximum - m_VScrollbar.LargeChange + 1)
                            GlobalManager.RedrawGraphEditorImage()
                        End If
                    Else
                        m_VScrollbar.Value = GetNearestVScrollbarValue(m_VScrollbar.Value + m_VScrollbar.SmallChange)
                    End If
                Case Keys.Left
                    If m_HScrollbar.Value = m_HScrollbar.Minimum Then
                        If Not m_GlobalManager.IsReadOnly Then
                            ScrollBarValueScroll(ScrollOrientation.HorizontalScroll, m_HScrollbar.Minimum)
                            GlobalManager.RedrawGraphEditorImage()
                        End If
                    Else
                        m_HScrollbar.Value = GetNearestHScrollbarValue(m_HScrollbar.Value - m_HScrollbar.SmallChange)
                    End If
                Case Keys.Right
                    If m_HScrollbar.Value >= m_HScrollbar.Maximum - m_VScrollbar.LargeChange Then
                        If Not m_GlobalManager.IsReadOnly Then
                            ScrollBarValueScroll(ScrollOrientation.HorizontalScroll, m_HScrollbar.Maximum - m_HScrollbar.LargeChange + 1)
                            GlobalManager.RedrawGraphEditorImage()
                        End If
                    Else
                        m_HScrollbar.Value = GetNearestHScrollbarValue(m_HScrollbar.Value + m_HScrollbar.SmallChange)
                    End If
                Case Keys.Home
                    MoveHome((index And Keys.Control) > 0)
                Case Keys.End
                    MoveEnd((index And Keys.Control) > 0)
                Case Keys.PageUp
                    If (index And Keys.Control) > 0 Then
                        m_HScrollbar.Value = GetNearestHScrollbarValue(m_HScrollbar.Value - m_HScrollbar.LargeChange)
                    Else
                        m_VScrollbar.Value = GetNearestVScrollbarValue(m_VScrollbar.Value - m_VScrollbar.LargeChange)
                    End If
                Case Keys.PageDown
                    If (index And Keys.Control) > 0 Then
                        m_HScrollbar.Value = GetNearestHScrollbarValue(m_HScrollbar.Value + m_HScrollbar.LargeChange)
                    Else
                        m_VScrollbar.Value = GetNearestVScrollbarValue(m_VScrollbar.Value + m_VScrollbar.LargeChange)
                    End If
                Case Else
                    Return
            End Select
            If GlobalManager.IsMouseDown Then GlobalManager.CancelMouseMoveAction()
        End Sub

        ''' <summary>
        ''' With Ctrl, if either bottom corner of the page is off screen, scrolls so the page's
        ''' bottom-right lands at the window's bottom-right, 32 pixels further. Without Ctrl, only
        ''' the horizontal position changes: the current vertical value is converted back to
        ''' unzoomed units so MoveScrollbarTo reproduces it.
        ''' </summary>
        Private Sub MoveEnd(ByVal controled As Boolean)
            If controled Then
                Dim oldEnd = New Point(Page.Location.X + Page.Size.Width, Page.Location.Y + Page.Size.Height)
                Dim oldBegin = New Point(oldEnd.X - Page.Size.Width, oldEnd.Y)
                If Not IsPointVisible(oldEnd) OrElse Not IsPointVisible(oldBegin) Then
                    Dim newBegin = New Point(oldEnd.X - Size(Sizes.Client).Width / Percent, oldEnd.Y - Size(Sizes.Client).Height / Percent)
                    Dim newEnd = New Point(newBegin)
                    MoveScrollbarTo(newBegin, 32, 32)
                End If
            Else
                Dim oldEnd = New Point(Page.Location.X + Page.Size.Width, VScrollbar1.Value / Percent)
                Dim oldBegin = New Point(oldEnd.X - Page.Size.Width, oldEnd.Y)
                If Not IsPointVisible(oldEnd) OrElse Not IsPointVisible(oldBegin) Then
                    Dim newBegin = New Point(oldEnd.X - Size(Sizes.Client).Width / Percent, oldEnd.Y)
                    MoveScrollbarTo(newBegin, 32, 0)
                End If
            End If
        End Sub

        ''' <summary>
        ''' With Ctrl, if either top corner of the page is off screen, scrolls to the page's
        ''' top-left with a 9-pixel margin. Without Ctrl, only the horizontal position moves to the
        ''' page's left edge.
        ''' </summary>
        Private Sub MoveHome(ByVal controled As Boolean)
            If controled Then
                Dim oldEnd = New Point(Page.Location.X + Page.Size.Width, Page.Location.Y)
                If Not IsPointVisible(Page.Location) OrElse Not IsPointVisible(oldEnd) Then
                    MoveScrollbarTo(Page.Location, -9, -9)
                End If
            Else
                Dim oldBegin = New Point(Page.Location.X, VScrollbar1.Value / Percent)
                Dim oldEnd = New Point(oldBegin.X + Page.Size.Width, oldBegin.Y)
                If Not IsPointVisible(oldBegin) OrElse Not IsPointVisible(oldEnd) Then
                    MoveScrollbarTo(oldBegin, -9, 0)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Scales the workspace point by the zoom and tests it against the scrolled client area,
        ''' with edges counting as visible. The full Client size is used, including the area under
        ''' the scrollbars.
        ''' </summary>
        Public Function IsPointVisible(ByVal value As Point) As Boolean
            Dim p As Point = New Point(value.X * Percent, value.Y * Percent)
            If p.X >= HScrollbar1.Value AndAlso p.X <= HScrollbar1.Value + Size(Sizes.Client).Width Then
                If p.Y >= VScrollbar1.Value AndAlso p.Y <= VScrollbar1.Value + Size(Sizes.Client).Height Then
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Tests whether the span between p1 and p2 (in either order) overlaps [q1, q2], with
        ''' touching ends counting. Expects q1 &lt;= q2. For example, (5,10) against (8,20) is True
        ''' and (1,3) against (8,20) is False.
        ''' </summary>
        Public Shared Function Intersect(ByVal p1 As Integer, ByVal p2 As Integer, ByVal q1 As Integer, ByVal q2 As Integer) As Boolean
            Dim p = Math.Min(p1, p2)
            If p < q1 Then
                Return Math.Max(p1, p2) >= q1
            ElseIf p >= q1 AndAlso p <= q2 Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Clicking an arrow while the bar already sits at that end schedules workspace growth
        ''' through the timer rather than doing it at once.
        ''' </summary>
        Private Sub Scrollbar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles m_HScrollbar.Scroll, m_VScrollbar.Scroll
            Dim scrollBar As ScrollBar = DirectCast(sender, ScrollBar)
            Select Case e.Type
                Case ScrollEventType.SmallDecrement
                    If scrollBar.Value <= scrollBar.Minimum Then TimerScrollbarValueOn(e)
                Case ScrollEventType.SmallIncrement
                    If scrollBar.Value >= scrollBar.Maximum - scrollBar.LargeChange + 1 Then TimerScrollbarValueOn(e)
            End Select
        End Sub
        ''' <summary>
        ''' In read-only mode no refresh happens at all. Otherwise a refresh happens unless code is
        ''' moving the bars under m_Manual.
        ''' </summary>
        Private Sub ScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_HScrollbar.ValueChanged, m_VScrollbar.ValueChanged
            If m_GlobalManager.IsReadOnly Then Return

            If Not m_Manual Then
                GlobalManager.Refresh(GlobalManager.GetLogicPrintingRegion, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Values in the middle of the range do nothing and return False. At the start, the
        ''' workspace grows and the page moves by the same amount, so existing content keeps its
        ''' place while new space appears before it. With LargeChange 60, zoom 1 and grid 12, Page.Y
        ''' grows by 60, a whole number of grid steps that snapping leaves intact. At the end, the
        ''' workspace just grows and the bar goes to its last value.
        ''' </summary>
        Private Function ScrollBarValueScroll(ByVal index As ScrollOrientation, ByVal NewValue As Integer) As Boolean
            Dim offsetPoint = New Point
            Dim scroll As ScrollBar

            If index = ScrollOrientation.HorizontalScroll Then
                offsetPoint.X = 1
                scroll = m_HScrollbar
            Else
                offsetPoint.Y = 1
                scroll = m_VScrollbar
            End If

            Select Case ScrollBarPosition(scroll, NewValue)
                Case Positions.Minimum
                    m_IsScrollForced = 1
                    Dim dis As Integer = AddMoreSpaceToWorkSpace(scroll, index, ScrollValues.ToMinumum)
                    Me(Locations.Page) += CType(New Point(offsetPoint.X * dis, offsetPoint.Y * dis), Size)
                    Return True
                Case Positions.Maximum
                    m_IsScrollForced = 1
                    AddMoreSpaceToWorkSpace(scroll, index, ScrollValues.ToMaximum)
                    Return True
                Case Positions.Middle
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Moves the bar to its last reachable value and repaints the control at once; any
        ''' exception is ignored.
        ''' </summary>
        Private Sub ToMaximumValue(ByVal scrollbar As ScrollBar)
            Try
                If scrollbar.Value < scrollbar.Maximum - scrollbar.LargeChange + 1 Then
                    scrollbar.Value = scrollbar.Maximum - scrollbar.LargeChange + 1
                    scrollbar.Update()
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Larger width and larger height, taken independently.
        ''' </summary>
        Private Function GetMaxSize(ByVal size1 As Size, ByVal size2 As Size) As Size
            Return New Size(CInt(IIf(size1.Width > size2.Width, size1.Width, size2.Width)), CInt(IIf(size1.Height > size2.Height, size1.Height, size2.Height)))
        End Function
        ''' <summary>
        ''' Grows the workspace, never shrinks it, until it covers the client area in unzoomed
        ''' units. For example, client 800x600 at zoom 0.5 is 1600x1200, so a 1200x1300 workspace
        ''' becomes 1600x1300. The page is then recentred at (300,48), and only the grown axes get
        ''' rebuilt scrollbars.
        ''' </summary>
        Public Sub AdjustWorkSpace()
            Dim clientReal = GetSize(Size(Sizes.Client), PointConvertMode.FromZoom)
            Dim workSpaceSize = Size(Sizes.WorkSpace)
            If workSpaceSize.Width < clientReal.Width Then workSpaceSize.Width = clientReal.Width
            If workSpaceSize.Height < clientReal.Height Then workSpaceSize.Height = clientReal.Height
            If workSpaceSize <> Size(Sizes.WorkSpace) Then
                workSpaceSize -= Size(Sizes.WorkSpace)
                Size(Sizes.WorkSpace) += workSpaceSize
                UpdatePageLocation()
                If workSpaceSize.Width > 0 Then AdjustScrollbar(m_HScrollbar, Size(Sizes.WorkSpace).Width * Percent, Size(Sizes.Client).Width, ScrollValues.CenterToCenter)
                If workSpaceSize.Height > 0 Then AdjustScrollbar(m_VScrollbar, Size(Sizes.WorkSpace).Height * Percent, Size(Sizes.Client).Height, ScrollValues.CenterToCenter)
            End If
        End Sub

        ''' <summary>
        ''' Centres the page in the workspace, then the Location setter snaps it. With the defaults,
        ''' (1200-1000)\2=100 and (1300-1200)\2=50 become (96,48).
        ''' </summary>
        Public Sub UpdatePageLocation()
            Me(Locations.Page) = New Point((Size(Sizes.WorkSpace).Width - Size(Sizes.Page).Width) \ 2, (Size(Sizes.WorkSpace).Height - Size(Sizes.Page).Height) \ 2)
        End Sub
        ''' <summary>
        ''' Converts page bounds to workspace units, with at least half the client size. Overflow
        ''' past the left or top edge grows the workspace by the overflow plus one grid step and
        ''' shifts the page by the same amount. For example, page X 96 and bounds X -156 give -60,
        ''' so the width grows by 72 and Page.X becomes 168. Overflow past the right or bottom edge
        ''' only grows the workspace, and grown axes scroll to their end.
        ''' </summary>
        Public Sub AdjustWorkSpace(ByVal logicBounds As Rectangle)
            Dim bounds = logicBounds
            bounds.Location += CType(Me(Locations.Page), Size)
            bounds.Size = GetMaxSize(bounds.Size, New Size(Size(Sizes.Client).Width \ 2, Size(Sizes.Client).Height \ 2))
            Dim gridSize = Size(Sizes.Grid)
            Dim virtualWorkSpaceSize As Size = Size(Sizes.WorkSpace)
            Dim correctedSize = New Size
            Dim correctedPoint = New Point
            If bounds.X < 0 Then
                correctedSize.Width = Math.Abs(bounds.X) + gridSize.Width
                correctedPoint.X = correctedSize.Width
            ElseIf bounds.X + bounds.Width > virtualWorkSpaceSize.Width Then
                correctedSize.Width = bounds.X + bounds.Width - virtualWorkSpaceSize.Width + gridSize.Width
            End If
            If bounds.Y < 0 Then
                correctedSize.Height = Math.Abs(bounds.Y) + gridSize.Height
                correctedPoint.Y = correctedSize.Height
            ElseIf bounds.Y + bounds.Height > virtualWorkSpaceSize.Height Then
                correctedSize.Height = bounds.Y + bounds.Height - virtualWorkSpaceSize.Height + gridSize.Height
            End If
            If Not correctedPoint.IsEmpty Then Me(Locations.Page) += CType(correctedPoint, Size)
            If Not correctedSize.IsEmpty Then
                Size(Sizes.WorkSpace) += correctedSize
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "WorkSpace"))
                virtualWorkSpaceSize = GetSize(Size(Sizes.WorkSpace), Edit.Enums.PointConvertMode.ToZoom)
                If correctedSize.Width > 0 Then AdjustScrollbar(m_HScrollbar, virtualWorkSpaceSize.Width, Size(Sizes.Client).Width, ScrollValues.ToMaximum)
                If correctedSize.Height > 0 Then AdjustScrollbar(m_VScrollbar, virtualWorkSpaceSize.Height, Size(Sizes.Client).Height, ScrollValues.ToMaximum)
            End If
        End Sub

        ''' <summary>
        ''' Converts LargeChange to unzoomed units and truncates it to whole grid steps, with a zero
        ''' grid treated as 1. LargeChange 60 at zoom 1 and LargeChange 120 at zoom 2 (grid 12) both
        ''' add 60. The new length passed to AdjustScrollbar already includes this addition. Returns
        ''' the amount in unzoomed units so the caller can shift the page.
        ''' </summary>
        Private Function AddMoreSpaceToWorkSpace(ByVal scrollbar As ScrollBar, ByVal index As ScrollOrientation, ByVal position As ScrollValues) As Integer
            Dim moreWorkSpace = Size(Sizes.Grid)
            Dim moreWorkSpaceBounds As Integer

            Dim scrollbarMaximum, clientBound As Integer
            If index = ScrollOrientation.VerticalScroll Then
                moreWorkSpace.Width = 0
                If moreWorkSpace.Height = 0 Then moreWorkSpace.Height = 1
                moreWorkSpaceBounds = CInt(Math.Truncate(scrollbar.LargeChange / (Percent * moreWorkSpace.Height)) * moreWorkSpace.Height)

                moreWorkSpace.Height = moreWorkSpaceBounds
                scrollbarMaximum = CInt((Size(Sizes.WorkSpace).Height + moreWorkSpace.Height) * Percent)
                clientBound = Size(Sizes.Client).Height
            Else
                moreWorkSpace.Height = 0
                If moreWorkSpace.Width = 0 Then moreWorkSpace.Width = 1
                moreWorkSpaceBounds = CInt(Math.Truncate(scrollbar.LargeChange / (Percent * moreWorkSpace.Width)) * moreWorkSpace.Width)
                moreWorkSpace.Width = moreWorkSpaceBounds
                scrollbarMaximum = CInt((Size(Sizes.WorkSpace).Width + moreWorkSpace.Width) * Percent)
                clientBound = Size(Sizes.Client).Width
            End If
            Size(Sizes.WorkSpace) += moreWorkSpace
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "WorkSpace"))
            AdjustScrollbar(scrollbar, scrollbarMaximum, clientBound, position)
            Return moreWorkSpaceBounds
        End Function

        ''' <summary>
        ''' The counter alternates 1, 0, so the stored request runs on every second tick. The timer
        ''' stops itself before the workspace grows and the view redraws.
        ''' </summary>
        Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
            m_ScrollbarScrollCount = (m_ScrollbarScrollCount + 1) Mod 2
            If m_ScrollbarScrollCount = 0 Then
                m_Timer.Enabled = False
                If m_ScrollbarEvent IsNot Nothing Then
                    ScrollBarValueScroll(m_ScrollbarEvent.ScrollOrientation, m_ScrollbarEvent.NewValue)
                    m_GlobalManager.RedrawGraphEditorImage()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns the indices that lie outside [low, high] but within deep of either end, ordered
        ''' by their distance from center, with the low side first on ties. For low 5, high 10,
        ''' center 7 and deep 2, the result is [4, 3, 11, 12].
        ''' </summary>
        Public Shared Function GetIndexArray(ByVal lowValue As Integer, ByVal highValue As Integer, ByVal center As Integer, ByVal deep As Integer) As Integer()
            Dim maximumPinValue = Math.Max(Math.Abs(center - lowValue), Math.Abs(highValue - center))
            Dim minumumPinValue = Math.Min(Math.Abs(center - lowValue), Math.Abs(highValue - center))
            Dim array As List(Of Integer) = New List(Of Integer)
            Dim lowResultValue = center - minumumPinValue, highResultValue = center + minumumPinValue
            For i As Integer = 0 To deep + maximumPinValue
                lowResultValue -= 1
                Select Case lowResultValue
                    Case lowValue - deep To lowValue - 1
                        array.Add(lowResultValue)
                End Select
                highResultValue += 1
                Select Case highResultValue
                    Case highValue + 1 To highValue + deep
                        array.Add(highResultValue)
                End Select
            Next
            Return array.ToArray
        End Function
        Public Shared Sub Switch(ByRef v1 As Integer, ByRef v2 As Integer)
            Dim temp = v1
            v1 = v2
            v2 = temp
        End Sub
        ''' <summary>
        ''' Lists low to high ordered by distance from center, with the lower value first on ties.
        ''' With center outside the range, the list simply ascends from low or descends from high.
        ''' For 2 to 8 around 4, the result is [4, 3, 5, 2, 6, 7, 8]. Expects low &lt;= high.
        ''' </summary>
        Public Shared Function GetIndexArray(ByVal lowValue As Integer, ByVal highValue As Integer, ByVal center As Integer) As Integer()
            If lowValue = highValue Then Return {lowValue}
            Dim array(highValue - lowValue) As Integer
            Select Case center
                Case Is <= lowValue
                    For i As Integer = 0 To array.Length - 1
                        array(i) = lowValue + i
                    Next
                Case Is >= highValue
                    For i As Integer = 0 To array.Length - 1
                        array(i) = highValue - i
                    Next
                Case Else
                    Dim minimumPinValue = center - lowValue
                    Dim maximumPinValue = highValue - center
                    Dim lowResultValue = Math.Min(minimumPinValue, maximumPinValue), highResultValue = Math.Max(minimumPinValue, maximumPinValue)
                    ' After the alternating part runs out on the nearer side, the remaining values
                    ' continue on the farther side: upward when coeff is 1 and downward when it is
                    ' -1.
                    Dim coeff = CInt(IIf(minimumPinValue <= maximumPinValue, 1, -1))
                    array(0) = center
                    For i As Integer = 1 To lowResultValue
                        array(2 * i - 1) = center - i
                        array(2 * i) = center + i
                    Next
                    Dim arrayPosition = 2 * lowResultValue + 1
                    For i As Integer = lowResultValue + 1 To highResultValue
                        array(arrayPosition) = center + i * coeff
                        arrayPosition += 1
                    Next
            End Select
            Return array
        End Function

        ''' <summary>
        ''' Interior values come first, ascending when isLowFirst is True and descending otherwise,
        ''' followed by the two bounds in the order boundIsLowFirst selects. For 2 to 6 with
        ''' isLowFirst True and boundIsLowFirst False, the result is [3, 4, 5, 6, 2].
        ''' </summary>
        Public Shared Function GetIndexArray(ByVal lowValue As Integer, ByVal highValue As Integer, ByVal isLowFirst As Boolean, ByVal boundIsLowFirst As Boolean) As Integer()
            If lowValue = highValue Then Return {lowValue}
            Dim array(highValue - lowValue) As Integer
            If isLowFirst Then
                For i As Integer = 0 To array.Length - 3
                    array(i) = lowValue + i + 1
                Next
                If boundIsLowFirst Then
                    array(array.Length - 2) = lowValue
                    array(array.Length - 1) = highValue
                Else
                    array(array.Length - 1) = lowValue
                    array(array.Length - 2) = highValue
                End If
            Else
                For i As Integer = 0 To array.Length - 3
                    array(i) = highValue - i - 1
                Next
                If boundIsLowFirst Then
                    array(array.Length - 2) = lowValue
                    array(array.Length - 1) = highValue
                Else
                    array(array.Length - 1) = lowValue
                    array(array.Length - 2) = highValue
                End If
            End If
            Return array
        End Function
        ''' <summary>
        ''' Centres the page within the Window size less any visible scrollbar. An axis where the
        ''' page does not fit keeps its current coordinate, and the result is snapped by the
        ''' Location setter.
        ''' </summary>
        Public Sub CenterPage()
            Me(Locations.Page) = GetCenteredLocation(Me(Locations.Page), Size(Sizes.Page), Size(Sizes.Window))
        End Sub
        Private Function GetCenteredLocation(ByVal point As Point, ByVal childSize As Size, ByVal parentSize As Size) As Point
            Const FitThreshold As Integer = 0
            ' Works in pixels and divides back by the zoom. With window width 1200, page width
            ' 1000 at zoom 1 and a visible 20-pixel vertical bar, this gives (1200-1000-20)\2 =
            ' 90.
            Dim xCenter As Single = ((parentSize.Width - childSize.Width * Percent - IIf(m_VScrollbar.Visible, m_VScrollbar.Width, 0)) \ 2) / Percent
            Dim yCenter As Single = ((parentSize.Height - childSize.Height * Percent - IIf(m_HScrollbar.Visible, m_HScrollbar.Height, 0)) \ 2) / Percent
            Return New Point(CInt(IIf(xCenter > FitThreshold, xCenter, point.X)), CInt(IIf(yCenter > FitThreshold, yCenter, point.Y)))
        End Function
    End Class
End Namespace
