' Drives a trend chart drawn on a Windows Forms control. It owns the series and the vertical and
' horizontal axis collections, and it hooks the control's paint, resize, key and mouse events,
' turning them into layout, zoom, scroll and styling changes. Most property setters go through
' OnPropertyChanging, which raises PropertyChanged, while OnReceivingPropertyChanged sends changes
' to a handler for their group, and that handler decides whether to repaint. A paint first lays
' out the axes when the layout is not marked done, then renders background and series into a
' cached bitmap and copies it to the screen. View changes are Command objects kept in
' PreviousViews and NextViews, so zooms and axis actions can be undone and redone, and
' BeginUpdate/EndUpdate hold painting off around batches of changes.
Imports Braretix.Shared.Runtime
Imports System.Windows.Forms
Imports System.Drawing
Imports Braretix.Win.Graphics.TrendLog.Events
Imports System.Text
Imports System.Drawing.Drawing2D
Imports Braretix.Win.My.Resources.Graphics
Imports System.Globalization
Imports System.Timers

Namespace Graphics.TrendLog
    ''' <summary>
    ''' Provides a class to control a TrendLogControl object. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TrendLogManager
        Implements IDisposable

        ''' <summary>
        ''' Flags that can be combined, as GetAxisInfos does with Or and And. Vertical (1) and
        ''' Horizontal (2) pick the orientations. Grouped (4) narrows the result to axes that carry
        ''' a group name. For example, Vertical Or Grouped is 5 and returns only the grouped
        ''' vertical axes.
        ''' </summary>
        <Flags()>
        Public Enum AxisList
            Vertical = 1
            Horizontal = 2
            Grouped = 4
        End Enum

        ''' <summary>
        ''' Lets Paint re-post itself through Control.BeginInvoke when it is called from a thread
        ''' other than the control's.
        ''' </summary>
        Private Delegate Sub PaintCallback(ByVal g As System.Drawing.Graphics)

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
        Public Event MenuItemStatusChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
        ''' <summary>
        ''' Asks the window that owns the chart to carry out an operation the chart cannot do itself (e.g. reload its data).
        ''' </summary>
        Public Event ActionRequest(ByVal sender As Object, ByVal e As ActionResquestArgs)

#Region "Trend Log Manager Attributes"
        Public Const HorizontalLineDistance As Single = 36.0!
        Public Const VerticalLineDistance As Single = 48.0!
        ''' <summary>
        ''' InitializeMaps skips the whole axis layout while the control's height is at most
        ''' MinHeight or its width at most MinWidth. A collapsed control therefore keeps its
        ''' previous layout.
        ''' </summary>
        Private Const MinHeight As Single = 36.0F
        Private Const MinWidth As Single = 48.0F
        ''' <summary>
        ''' Fixed once in the constructor: a white background, a translucent steel blue (alpha 48)
        ''' for the drag-rectangle fill, and solid steel blue for its border.
        ''' </summary>
        Private ReadOnly DefaultBackColor As Color
        Private ReadOnly DefaultMouseMoveColor As Color
        Private ReadOnly DefaultMouseMoveBorderColor As Color
        Private m_SeriesAxisColorSynchronized As Boolean
        Private m_AutoAlignAxis As Boolean
        ''' <summary>
        ''' Axes keyed by group name. The AxisGroups property builds it on first access and then
        ''' returns it as it is.
        ''' </summary>
        Private m_AxisGroups As Dictionary(Of String, List(Of AxisInfo))
        ''' <summary>
        ''' Cache behind GetImage, keyed by the text of the requested value. SaveImage stores
        ''' Bitmaps in it, converting icons on the way in, and Dispose releases its entries.
        ''' </summary>
        Protected _Images As Dictionary(Of String, Object)
        Private m_ToolTip As ToolTip
        Private m_PaintInvalidPointMode As InvalidPointMode
        ''' <summary>
        ''' Source-side rectangle that MappingInfo maps onto TargetBounds. It starts equal to
        ''' TargetBounds, and InitializeMaps resets it to TargetBounds only while no view command is
        ''' stacked.
        ''' </summary>
        Private m_ZoomRectangle As RectangleF
        Private m_Disposed As Boolean
        Private m_Series As SeriesCollection
        Private m_DrawingMode As TransformMode
        Private m_DrawingSeriesPoint As Boolean
        Private m_Background As BackgroundInfo
        ''' <summary>
        ''' The control drawn on. AddHandlers wires its events, and its size drives the bitmap and
        ''' the layout.
        ''' </summary>
        Private m_Control As Control
        Private m_AutoRange As Boolean
        Private m_Font As Font
        Private m_Manual As Boolean
        Private m_BackColor As Color
        ''' <summary>
        ''' Screen area where series are drawn: the control minus ReservedSize.Width on the left and
        ''' ReservedSize.Height at the bottom. SetTargetBounds computes it.
        ''' </summary>
        Private m_TargetBounds As RectangleF
        Private m_BackLineColor As Color
        Private m_VerticalAxis As VerticalAxisCollection
        Private m_ToolTipItem As LogPoint
        Private m_InternalMenuOn As Boolean
        Private m_HorizontalAxis As HorizontalAxisCollection
        Private m_MultipleVerticalAxisPaint As Boolean
        Private m_MultipleHorizontalAxisPaint As Boolean
        Private m_Initialized As Boolean
        Private m_Updating As Boolean
        Private m_Pause As Boolean
        Private m_LegendOn As Boolean
        ''' <summary>
        ''' Off-screen bitmap that the whole chart is rendered into before it is copied to the
        ''' control. It has the control's size and is recreated on resize.
        ''' </summary>
        Private m_Image As Bitmap
        ''' <summary>
        ''' Undo stack of view commands, newest at the end. NextViews is the matching redo list, and
        ''' every newly executed command clears it.
        ''' </summary>
        Private m_PreviousViews As List(Of Command)
        Private m_NextViews As List(Of Command)
        ''' <summary>
        ''' Currently selected axes, which SetSeletedAxis keeps to one per orientation. The mouse
        ''' wheel and the arrow keys scroll every axis in it.
        ''' </summary>
        Private m_SelectedAxis As SelectedAxisCollection
        Private m_MappingInfo As PlanMapInfo
        Private m_MaximumCount As Single
        Private m_MouseSelectedAxis As AxisInfo
        Private m_SelectedScrollBar As ScrollBar
        Private m_DynamicScrollBarDrawing As Boolean
        Private m_BackLinesDrawing As Boolean
        Private m_MouseMoveColor As Color
        Private m_MouseMoveBorderColor As Color
        Private m_MouseMoveBrush As Brush
        Private m_MouseMoveBorderPen As Pen
        ''' <summary>
        ''' Point whose tooltip is showing. DrawMouseMoveSeriesValues keeps it while the mouse stays
        ''' within 15 px of it.
        ''' </summary>
        Private m_ToolTipPoint As PointInfo
        Private m_GroupName As String
        ''' <summary>
        ''' Cleared after each paint and when PaintTimer fires.
        ''' </summary>
        Private m_InvalidCommand As Boolean
        ''' <summary>
        ''' One-shot 500 ms timer because AutoReset is False. Being a System.Timers.Timer with no
        ''' synchronizing object, it raises Elapsed on a thread-pool thread.
        ''' </summary>
        Private PaintTimer As System.Timers.Timer
#End Region
#Region "Trend Log Manager Properties"
        Private m_ViewMode As TrendLogViewMode
        ''' <summary>
        ''' When True, grouped horizontal axes follow each other's scrolling even while
        ''' AutoAlignAxis is off; see IsActionAlignEnabled and IsAxisGroupEnabled.
        ''' </summary>
        Public Property HorizontalGroupActionAlwaysOn As Boolean
        Public Property SeriesAxisColorSynchronized As Boolean
            Get
                Return m_SeriesAxisColorSynchronized
            End Get
            Set(ByVal value As Boolean)
                m_SeriesAxisColorSynchronized = value
            End Set
        End Property
        ''' <summary>
        ''' When set True, each selected axis pushes its scroll value to the rest of its group
        ''' (UpdateAxisByAligning). The Drawing group also forces it True when
        ''' MultipleVerticalAxisPaint is switched off.
        ''' </summary>
        Public Property AutoAlignAxis As Boolean
            Get
                Return m_AutoAlignAxis
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_AutoAlignAxis, value, "AutoAlignAxis", Group.Drawing)
            End Set
        End Property
        Public Property GroupName As String
            Get
                Return m_GroupName
            End Get
            Set(ByVal value As String)
                m_GroupName = value
            End Set
        End Property
        ''' <summary>
        ''' When False, SetContextMenu clears the control's context menu instead of attaching the
        ''' manager's menus.
        ''' </summary>
        Public Property InternalMenuOn As Boolean
            Get
                Return m_InternalMenuOn
            End Get
            Set(ByVal value As Boolean)
                m_InternalMenuOn = value
            End Set
        End Property
        Public Property PaintInvalidPointMode As InvalidPointMode
            Get
                Return m_PaintInvalidPointMode
            End Get
            Set(ByVal value As InvalidPointMode)
                OnPropertyChanging(m_PaintInvalidPointMode, value, "PaintInvalidPointMode", Group.Drawing)
            End Set
        End Property
        Public Property StartSeriesAtLeft As Boolean
        Public Property EnablePopupMenu As Boolean
        ''' <summary>
        ''' Brush and pen for the drag rectangle. They are rebuilt whenever MouseMoveColor or
        ''' MouseMoveBorderColor changes, and the Color group handler disposes the object being
        ''' replaced.
        ''' </summary>
        Friend Property MouseMoveBrush As Brush
            Get
                Return m_MouseMoveBrush
            End Get
            Set(value As Brush)
                OnPropertyChanging(m_MouseMoveBrush, value, NameOf(MouseMoveBrush), Group.Color)
            End Set
        End Property
        Friend Property MouseMoveBorderPen As Pen
            Get
                Return m_MouseMoveBorderPen
            End Get
            Set(value As Pen)
                OnPropertyChanging(m_MouseMoveBorderPen, value, NameOf(MouseMoveBorderPen), Group.Color)
            End Set
        End Property
        Public Property MouseMoveColor As Color
            Get
                Return m_MouseMoveColor
            End Get
            Set(ByVal value As Color)

                OnPropertyChanging(m_MouseMoveColor, value, "MouseMoveColor", Group.Color)
            End Set
        End Property
        Public Property MouseMoveBorderColor As Color
            Get
                Return m_MouseMoveBorderColor
            End Get
            Set(ByVal value As Color)

                OnPropertyChanging(m_MouseMoveBorderColor, value, "MouseMoveBorderColor", Group.Color)
            End Set
        End Property
        Public Property BackLinesDrawing As Boolean
            Get
                Return m_BackLinesDrawing
            End Get
            Set(ByVal value As Boolean)

                OnPropertyChanging(m_BackLinesDrawing, value, "BackLinesDrawing", Group.Drawing)
            End Set
        End Property
        Public Property DynamicScrollBarDrawing As Boolean
            Get
                Return m_DynamicScrollBarDrawing
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_DynamicScrollBarDrawing, value, "DynamicScrollBarDrawing", Group.Drawing)
            End Set
        End Property
        ''' <summary>
        ''' Region covering TargetBounds. The Maps group handler rebuilds it when TargetBounds
        ''' changes, and IsReservedRegion tests points against it.
        ''' </summary>
        Public Property SeriesRegion() As Region
        Public Property MouseSelectedAxis() As AxisInfo
            Get
                Return m_MouseSelectedAxis
            End Get
            Set(value As AxisInfo)
                OnPropertyChanging(m_MouseSelectedAxis, value, "MouseSelectedAxis", Group.Axis)
            End Set
        End Property
        ''' <summary>
        ''' False until the first paint has laid out the axes. It is cleared again when an axis is
        ''' inserted or a multiple-axis paint option changes, so the next paint lays out anew.
        ''' </summary>
        Public Property Initialized() As Boolean
            Get
                Return m_Initialized
            End Get
            Protected Set(value As Boolean)
                m_Initialized = value
            End Set
        End Property
        Friend Property SelectedScrollBar() As ScrollBar
            Get
                Return m_SelectedScrollBar
            End Get
            Set(value As ScrollBar)
                OnPropertyChanging(m_SelectedScrollBar, value, "SelectedScrollBar", Group.Axis)
            End Set
        End Property
        ''' <summary>
        ''' While True, ControlPaint draws nothing. BeginUpdate sets it, and InitializeMaps sets it
        ''' for the duration of a layout.
        ''' </summary>
        Public Property Updating() As Boolean
            Get
                Return m_Updating
            End Get
            Protected Set(value As Boolean)
                m_Updating = value
            End Set
        End Property
        ''' <summary>
        ''' Default number of points per series. The Series group handler copies a new value to
        ''' every series.
        ''' </summary>
        Public Property MaximumCount() As Single
            Get
                Return m_MaximumCount
            End Get
            Set(ByVal value As Single)
                OnPropertyChanging(m_MaximumCount, value, "MaximumCount", Group.Series)
            End Set
        End Property
        ''' <summary>
        ''' Built from TargetBounds and ZoomRectangle by UpdateMappingInfo. Zoom uses its
        ''' TargetToSource to turn a screen selection into source coordinates.
        ''' </summary>
        Public Property MappingInfo As PlanMapInfo
            Get

                Return m_MappingInfo
            End Get
            Set(ByVal value As PlanMapInfo)

                OnPropertyChanging(m_MappingInfo, value, "MappingInfo", Group.Maps)
            End Set
        End Property
        Public Property ZoomRectangle As RectangleF
            Get
                Return m_ZoomRectangle
            End Get
            Set(value As RectangleF)

                OnPropertyChanging(m_ZoomRectangle, value, "ZoomRectangle", Group.Maps)
            End Set
        End Property
        Friend Property PreviousViews As List(Of Command)
            Get
                Return m_PreviousViews
            End Get
            Set(value As List(Of Command))
                m_PreviousViews = value
            End Set
        End Property
        Friend Property NextViews() As List(Of Command)
            Get
                Return m_NextViews
            End Get
            Set(value As List(Of Command))
                m_NextViews = value
            End Set
        End Property
        Friend Property MouseDown() As Boolean
        Friend Property MouseDownEvent() As MouseEventArgs
        Friend Property MouseMovingEvent() As MouseEventArgs
        Friend Property MouseAction() As MouseActions
        ''' <summary>
        ''' Created lazily at the control's current size on first read. ResizeTargetSize replaces it
        ''' with a bitmap of the new size.
        ''' </summary>
        Friend Property Image() As Bitmap
            Get
                If m_Image Is Nothing Then
                    m_Image = New Bitmap(Control.Size.Width, Control.Size.Height)
                End If
                Return m_Image
            End Get
            Set(ByVal value As Bitmap)
                OnPropertyChanging(m_Image, value, "Image", Group.Drawing)
            End Set
        End Property
        ''' <summary>
        ''' Toggled by Ctrl+L. In the Action group a change only requests a repaint.
        ''' </summary>
        Public Property LegendOn As Boolean
            Get
                Return m_LegendOn
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_LegendOn, value, "LegendOn", Group.Action)
            End Set
        End Property
        ''' <summary>
        ''' Toggled by Ctrl+P. In the Action group, turning it off recalculates the display bounds
        ''' of every axis.
        ''' </summary>
        Public Property Pause As Boolean
            Get
                Return m_Pause
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_Pause, value, "Pause", Group.Action)
            End Set
        End Property
        Public Property MultipleVerticalAxisPaint As Boolean ' Display all vertical axis.
            Get
                Return m_MultipleVerticalAxisPaint
            End Get
            Set(ByVal value As Boolean)

                OnPropertyChanging(m_MultipleVerticalAxisPaint, value, "MultipleVerticalAxisPaint", Group.Drawing)
            End Set
        End Property
        Public Property MultipleHorizontalAxisPaint As Boolean ' Display all horizontal axis.
            Get
                Return m_MultipleHorizontalAxisPaint
            End Get
            Set(ByVal value As Boolean)
                OnPropertyChanging(m_MultipleHorizontalAxisPaint, value, "MultipleHorizontalAxisPaint", Group.Drawing)
            End Set
        End Property
        Public ReadOnly Property VerticalAxis As VerticalAxisCollection
            Get
                Return m_VerticalAxis
            End Get
        End Property
        Public ReadOnly Property HorizontalAxis As HorizontalAxisCollection
            Get
                Return m_HorizontalAxis
            End Get
        End Property
        Public Property BackLineColor As Color
            Get
                Return m_BackLineColor
            End Get
            Set(value As Color)
                OnPropertyChanging(m_BackLineColor, value, "BackLineColor", Group.Color)
            End Set
        End Property
        ''' <summary>
        ''' Width is the space kept left of the plot for the vertical axes, and Height the space
        ''' kept below it for the horizontal axes. InitializeMaps computes both.
        ''' </summary>
        Public Property ReservedSize As SizeF
        Public Property TargetBounds As RectangleF
            Get
                Return m_TargetBounds
            End Get
            Set(value As RectangleF)
                OnPropertyChanging(m_TargetBounds, value, "TargetBounds", Group.Maps)
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return m_BackColor
            End Get
            Set(value As Color)

                OnPropertyChanging(m_BackColor, value, "BackColor", Group.Color)
            End Set
        End Property
        Public Property BackColorBrush() As Brush
        ''' <summary>
        ''' When True, Refresh stops invalidating the control, so a change appears only when a paint
        ''' is triggered some other way.
        ''' </summary>
        Public Property Manual As Boolean
            Get
                Return m_Manual
            End Get
            Set(ByVal value As Boolean)

                OnPropertyChanging(m_Manual, value, "Manual", Group.None)
            End Set
        End Property
        Public Property Font As Font
            Get
                Return m_Font
            End Get
            Set(value As Font)
                OnPropertyChanging(m_Font, value, "Font", Group.Drawing)
            End Set
        End Property
        Public Property Background As BackgroundInfo
            Get
                Return m_Background
            End Get
            Set(value As BackgroundInfo)

                OnPropertyChanging(m_Background, value, "Background", Group.None)
            End Set
        End Property
        Public Property DrawSeriesPoint As Boolean
            Get
                Return m_DrawingSeriesPoint
            End Get
            Set(value As Boolean)

                OnPropertyChanging(m_DrawingSeriesPoint, value, "DrawingSeriesPoint", Group.Drawing)
            End Set
        End Property
        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal value As Boolean)

                OnPropertyChanging(m_Disposed, value, "Disposed", Group.None)
            End Set
        End Property
        Public ReadOnly Property Series As SeriesCollection
            Get
                Return m_Series
            End Get
        End Property

        Friend ReadOnly Property SelectedAxis As SelectedAxisCollection
            Get
                Return m_SelectedAxis
            End Get
        End Property
        Friend Property Control As Control
            Get
                Return m_Control
            End Get
            Set(value As Control)

                OnPropertyChanging(m_Control, value, "Control", Group.None)
            End Set
        End Property
        ''' <summary>
        ''' While True, vertical axes are left out of axis zoom commands. Switching it on recomputes
        ''' their display bounds.
        ''' </summary>
        Public Property AutoRange As Boolean
            Get
                Return m_AutoRange
            End Get
            Set(ByVal value As Boolean)

                OnPropertyChanging(m_AutoRange, value, "AutoRange", Group.Action)
            End Set
        End Property
        Protected Property ToolTip() As ToolTip
            Get
                Return m_ToolTip
            End Get
            Set(ByVal value As ToolTip)
                m_ToolTip = value
            End Set
        End Property
        ''' <summary>
        ''' The original LogPoint behind ToolTipPoint. A change to it shows or hides the tooltip
        ''' through the Mouse group handler.
        ''' </summary>
        Protected Property ToolTipItem As LogPoint
            Get
                Return m_ToolTipItem
            End Get
            Set(value As LogPoint)
                OnPropertyChanging(m_ToolTipItem, value, "ToolTipItem", Group.Mouse)
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the point displaying in the ToolTip.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Protected Property ToolTipPoint As PointInfo
            Get
                Return m_ToolTipPoint
            End Get
            Set(value As PointInfo)
                ' The tooltip item is synced only when the point really changed, because
                ' OnPropertyChanging returns False for an unchanged value.
                If OnPropertyChanging(m_ToolTipPoint, value, "ToolTipPoint", Group.Mouse) Then

                    If value IsNot Nothing Then
                        Me.ToolTipItem = value.Original
                    Else
                        Me.ToolTipItem = Nothing
                    End If
                End If

            End Set
        End Property
        ''' <summary>
        ''' The axis or series picked by the last press, or Nothing. The parameterless Change…
        ''' methods TryCast it, so a selection of the other kind makes them do nothing.
        ''' </summary>
        Public Property SelectedItem() As Object
        Friend Property MenuManager As MenuManager
        Public Property DocumentFolder As String
        Public Property ProgramDataFolder As String
        Public Property ViewMode As TrendLogViewMode
            Get
                Return m_ViewMode
            End Get
            Set(ByVal value As TrendLogViewMode)
                m_ViewMode = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Turns the culture's long time pattern into a 24-hour pattern without an AM/PM part:
        ''' every "t" is removed and every "h" becomes "H". For example, "h:mm:ss tt" becomes
        ''' "H:mm:ss" once Trim removes the leftover space.
        ''' </summary>
        Private Function GetShortTimePartten() As String
            Return CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern.Replace("t", "").Replace("h", "H").Trim()
        End Function
        ''' <summary>
        ''' Draws the trend log in the given control: no axes, series or view history yet, white
        ''' background, the configuration's default maximum point count, and the control's paint,
        ''' size, key and mouse events handled from here on.
        ''' </summary>
        Public Sub New(ByVal control As Control)
            ' Backing fields are assigned directly rather than through the properties, so no
            ' change events fire while the object is half built. Everything that Initialize and
            ' AddHandlers touch, such as the view lists, the axis collections and the timer, must
            ' exist before those two calls.
            m_Control = control
            m_MaximumCount = TrendLogConfig.DefaultMaximumCount
            DefaultBackColor = Color.White
            DefaultMouseMoveColor = Color.FromArgb(48, Color.SteelBlue)
            DefaultMouseMoveBorderColor = Color.SteelBlue
            m_BackColor = DefaultBackColor
            ' Grid lines start as GetGradientColor of the white background and black with factor
            ' 0.15, the same rule SetBackgroundColor applies for a white background.
            m_BackLineColor = Tools.Manager.GetGradientColor(m_BackColor, Color.Black, 0.15)
            m_MouseMoveColor = DefaultMouseMoveColor
            m_MouseMoveBorderColor = DefaultMouseMoveBorderColor
            m_MouseMoveBrush = New SolidBrush(m_MouseMoveColor)
            m_MouseMoveBorderPen = New Pen(m_MouseMoveBorderColor)
            Me.BackColorBrush = New SolidBrush(m_BackColor)
            _Images = New Dictionary(Of String, Object)
            m_ToolTip = New ToolTip
            m_PreviousViews = New List(Of Command)
            m_NextViews = New List(Of Command)
            m_VerticalAxis = New VerticalAxisCollection
            m_HorizontalAxis = New HorizontalAxisCollection
            m_SelectedAxis = New SelectedAxisCollection
            m_Background = New BackgroundInfo(Me)
            ' The timer is created stopped; with AutoReset False it fires at most once per Start.
            PaintTimer = New System.Timers.Timer(500) With {.AutoReset = False}

            ' Initialize creates the series collection, so it must run before AddHandlers
            ' subscribes to that collection's PropertyChanged event.
            Me.Initialize()
            Me.AddHandlers()
        End Sub

        ''' <summary>
        ''' Builds the series collection, copies the control's font, resets the view, then creates
        ''' the menu manager and attaches its background menu. InitialView finds the view lists
        ''' empty at this point, so it only sets ZoomRectangle to the still-empty TargetBounds and
        ''' adjusts the vertical axes.
        ''' </summary>
        Protected Sub Initialize()
            m_Series = New SeriesCollection(Me, "Curves")

            Me.Font = Control.Font
            Me.InitialView()
            MenuManager = New MenuManager(Me)
            Me.Control.ContextMenuStrip = MenuManager.Background
        End Sub
        ''' <summary>
        ''' Standard dispose pattern. Handlers come off first so that no control or series event
        ''' reaches a manager being torn down. Then the series, the axes, the GDI objects, the
        ''' menus, the tooltip, the timer and the cached images are released. Disposed is set on
        ''' every call, including with disposing False.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Disposed Then
                If disposing Then
                    RemoveHandlers()
                    For Each item As Series In Series
                        Tools.Manager.Dispose(item)
                    Next

                    Series.Clear()

                    For Each item As VerticalAxisInfo In VerticalAxis
                        Tools.Manager.Dispose(item)
                    Next

                    VerticalAxis.Clear()

                    For Each item As HorizontalAxisInfo In HorizontalAxis
                        Tools.Manager.Dispose(item)
                    Next

                    HorizontalAxis.Clear()
                    SelectedAxis.Clear()

                    Tools.Manager.Dispose(Background)
                    Tools.Manager.Dispose(BackColorBrush)
                    Tools.Manager.Dispose(MouseMoveBorderPen)
                    Tools.Manager.Dispose(MouseMoveBrush)
                    Tools.Manager.Dispose(SeriesRegion)
                    Tools.Manager.Dispose(MenuManager)
                    Tools.Manager.Dispose(m_Image)
                    Tools.Manager.Dispose(m_ToolTip)
                    Tools.Manager.Dispose(PaintTimer)

                    ' Cached images are disposed by their actual type. SaveImage stores only
                    ' Bitmaps, but Icons are handled too.
                    If _Images IsNot Nothing Then
                        For Each item In _Images.Values
                            Select Case True
                                Case TypeOf item Is Icon
                                    CType(item, Icon).Dispose()
                                Case TypeOf item Is Bitmap
                                    CType(item, Bitmap).Dispose()
                            End Select
                        Next
                        _Images.Clear()
                    End If

                End If
            End If
            Disposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#Region "Events procedure"
        ''' <summary>
        ''' Paired with RemoveHandlers: both must name the same events so that Dispose detaches
        ''' everything attached here.
        ''' </summary>
        Private Sub AddHandlers()
            AddHandler m_Control.KeyDown, AddressOf ControlKeyDown
            AddHandler m_Control.Paint, AddressOf ControlPaint
            AddHandler m_Control.Resize, AddressOf ControlResize
            AddHandler m_Control.MouseWheel, AddressOf ControlMouseWheel
            AddHandler m_Control.MouseLeave, AddressOf ControlMouseLeave
            AddHandler m_Series.PropertyChanged, AddressOf OnReceivingPropertyChanged

            AddHandler m_HorizontalAxis.Inserted, AddressOf HorizontalAxisInserted
            AddHandler m_VerticalAxis.Inserted, AddressOf VerticalAxisInserted
            AddHandler PaintTimer.Elapsed, AddressOf TimersTimerElapsedHandler
        End Sub
        Private Sub RemoveHandlers()

            RemoveHandler m_Control.KeyDown, AddressOf ControlKeyDown
            RemoveHandler m_Control.Paint, AddressOf ControlPaint
            RemoveHandler m_Control.Resize, AddressOf ControlResize
            RemoveHandler m_Control.MouseWheel, AddressOf ControlMouseWheel
            RemoveHandler m_Series.PropertyChanged, AddressOf OnReceivingPropertyChanged

            RemoveHandler m_HorizontalAxis.Inserted, AddressOf HorizontalAxisInserted
            RemoveHandler m_VerticalAxis.Inserted, AddressOf VerticalAxisInserted
            RemoveHandler m_Control.MouseLeave, AddressOf ControlMouseLeave
            RemoveHandler PaintTimer.Elapsed, AddressOf TimersTimerElapsedHandler
        End Sub

        Protected Sub OnPropertyChanged(ByVal e As PropertyChangedArgs)

            RaiseEvent PropertyChanged(Me, e)
        End Sub
        ''' <summary>
        ''' A positive Delta (wheel turned away from the user) scrolls the selected axes as Up, and
        ''' a negative one as Down.
        ''' </summary>
        Private Sub ControlMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
            Me.Scroll(CType(IIf(e.Delta > 0, Keys.Up, Keys.Down), Keys))
        End Sub

        ''' <summary>
        ''' Starts a mouse gesture. The default is a zoom selection with the background menu. If the
        ''' press hits an axis, that axis is selected and becomes SelectedItem with the axis menu.
        ''' Otherwise the manager tries to select the series under the point. The context menu is
        ''' then prepared for whatever ended up as SelectedItem.
        ''' </summary>
        Friend Sub ControlMouseDown(ByVal e As MouseEventArgs)
            Dim selectAxisScrollbar As AxisInfo = Nothing
            Dim pt As PointF = Nothing

            Me.MouseDown = True
            Me.SetContextMenu(MenuManager.Background)
            Me.SelectedItem = Nothing
            Me.MouseDownEvent = e
            Me.MouseMovingEvent = e
            Me.MouseAction = MouseActions.Selection
            ' Focuses the control so the following key presses reach ControlKeyDown.
            Me.Control.Select()

            pt = New PointF(e.X, e.Y)
            selectAxisScrollbar = Me.GetSelectedAxis(pt)

            If selectAxisScrollbar IsNot Nothing Then
                SetSeletedAxis(selectAxisScrollbar)

                ' IsVisible reports whether the point lies on the scrollbar. Pressing there starts
                ' a drag that Move continues from StartScrollPoint. Pressing elsewhere on the axis
                ' hands the click to the scrollbar and sets MouseAction to None, so later moves
                ' with the button held only track values.
                If selectAxisScrollbar.ScrollBar.IsVisible(pt) Then
                    Me.MouseAction = CType(IIf(selectAxisScrollbar.IsVertical, MouseActions.VerticalScroll, MouseActions.HorizontalScroll), MouseActions)
                    Cursor.Current = If(selectAxisScrollbar.IsVertical, Cursors.SizeNS, Cursors.SizeWE)
                    selectAxisScrollbar.ScrollBar.StartScrollPoint = pt
                    Me.SelectedScrollBar = selectAxisScrollbar.ScrollBar
                Else
                    Me.MouseAction = MouseActions.None
                    selectAxisScrollbar.ScrollBar.Click(pt)
                    Me.Refresh()
                End If

                Me.SelectedItem = selectAxisScrollbar
                Me.SetContextMenu(MenuManager.axis)
            Else
                SetSelectedSeries(GetSelectedSeries(pt))
            End If

            ' The menu is built for the final SelectedItem, so it reflects an axis, a series, or
            ' Nothing for the background.
            If Me.InternalMenuOn Then
                MenuManager.InitializeMenu(Me.Control.ContextMenuStrip, Me.SelectedItem)
            End If
        End Sub
        ''' <summary>
        ''' Selects the series' own vertical and horizontal axes and brings it in front of the other
        ''' series. It then sends a SelectedItem change through OnReceivingPropertyChanged, whose
        ''' Action group clears hover points and repaints. A Nothing argument is ignored.
        ''' </summary>
        Private Sub SetSelectedSeries(curve As Series)
            If (curve Is Nothing) Then Return

            SetSeletedAxis(curve.VerticalAxis)
            SetSeletedAxis(curve.HorizontalAxis)
            Me.Series.BringToFront(curve)

            ' The args carry the vertical axis as the new value and the current SelectedItem as
            ' the old value, read before SelectedItem is replaced below.
            OnReceivingPropertyChanged(Me, New PropertyChangedArgs(Me, curve.VerticalAxis, Me.SelectedItem, NameOf(SelectedItem), Group.Action))

            Me.SelectedItem = curve
        End Sub
        ''' <summary>
        ''' With InternalMenuOn False the control gets no context menu at all.
        ''' </summary>
        Private Sub SetContextMenu(value As ContextMenuStrip)


            Me.Control.ContextMenuStrip = IIf(Me.InternalMenuOn, value, Nothing)

        End Sub
        ''' <summary>
        ''' Ends a gesture and returns False when no press was recorded. Scroll drags and axis
        ''' clicks only reset MouseAction and return True for the right button, and buttons other
        ''' than left or right return False. For a selection, the cached image is repainted to erase
        ''' the rubber band. A drag whose larger side is at most 5 px counts as a click, True for
        ''' the right button. A right drag steps back one view. A left drag zooms only when both
        ''' sides exceed 10 px: 40 by 20 zooms, 40 by 8 does nothing.
        ''' </summary>
        Friend Function ControlMouseUp(ByVal e As MouseEventArgs) As Boolean
            Dim zoomRect As RectangleF
            Dim g As System.Drawing.Graphics

            Cursor.Current = Cursors.Default
            If Not Me.MouseDown Then
                Return False
            End If

            Me.MouseDown = False
            Me.SelectedScrollBar = Nothing

            Select Case Me.MouseAction
                Case MouseActions.Selection
                Case Else
                    Me.MouseAction = MouseActions.None
                    Return e.Button = MouseButtons.Right
            End Select

            If e.Button <> MouseButtons.Left AndAlso e.Button <> MouseButtons.Right Then
                Return False
            End If

            g = Control.CreateGraphics()

            Using g
                g.DrawImageUnscaled(Me.Image, 0, 0)
            End Using

            zoomRect = PlanMapInfo.GetMouseRectangle(e, MouseDownEvent)

            If Math.Max(zoomRect.Width, zoomRect.Height) <= 5.0F Then
                Return e.Button = MouseButtons.Right
            End If

            If e.Button = MouseButtons.Right Then
                PreviousView()
                Return False
            End If

            If Math.Min(zoomRect.Width, zoomRect.Height) > 10.0F Then
                Me.Zoom(zoomRect)
            End If
            Return False
        End Function
        ''' <summary>
        ''' True when the point is over a visible series or an axis. GetMouseMoveIcon uses it to
        ''' choose the hand cursor.
        ''' </summary>
        Private Function IsSelectedItem(ByVal e As PointF) As Boolean

            Dim series As Series = GetSelectedSeries(e)
            Dim axis As AxisInfo = Me.GetSelectedAxis(e)

            Return series IsNot Nothing OrElse axis IsNot Nothing
        End Function
        ''' <summary>
        ''' Keeps one selected axis per orientation: an axis of the same orientation already in
        ''' SelectedAxis is removed before the new one is added. Nothing is ignored.
        ''' </summary>
        Private Sub SetSeletedAxis(ByVal item As AxisInfo)
            If item Is Nothing Then
                Return
            End If

            If SelectedAxis.ContainType(item.IsVertical) Then
                SelectedAxis.RemoveType(item.IsVertical)
            End If
            SelectedAxis.Add(item)
        End Sub
        Private Sub ControlMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
            ClearMousePoints()
        End Sub

        ''' <summary>
        ''' Drops every series' hover point and raises SeriesValues with no points, so listeners
        ''' receive an empty value set. It returns early if the series collection does not exist
        ''' yet.
        ''' </summary>
        Friend Sub ClearMousePoints()
            If Series Is Nothing Then
                Return
            End If
            For Each item As Series In Series
                item.MousePointInfo = Nothing
            Next
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, Nothing, Nothing, "SeriesValues", Group.Mouse))

        End Sub

        ''' <summary>
        ''' Updates the cursor unless a scroll drag is in progress. With a button held, it continues
        ''' the scroll drag, redraws the rubber band for a selection, or keeps tracking values after
        ''' an axis click. With no button held, values are tracked only at or right of
        ''' TargetBounds.X, so hovering over the vertical axis area leaves the readout alone.
        ''' </summary>
        Friend Sub ControlMouseMove(e As MouseEventArgs)

            If IsUpdateCursor() Then
                Cursor.Current = GetMouseMoveIcon(e)
            End If

            If MouseDown Then

                Dim pt As PointF = New PointF(e.X, e.Y)
                Select Case Me.MouseAction
                    Case MouseActions.None
                        Me.DrawMouseMoveSeriesValues(e)
                    Case MouseActions.VerticalScroll, MouseActions.HorizontalScroll
                        If Me.SelectedScrollBar Is Nothing Then
                            Return
                        End If

                        Me.SelectedScrollBar.Move(pt)
                    Case MouseActions.Selection
                        Me.DrawMouseMoveRectangle(e)
                End Select
            Else
                If e.X >= TargetBounds.X Then
                    Me.DrawMouseMoveSeriesValues(e)
                End If
            End If

        End Sub
        ''' <summary>
        ''' During a scroll drag, the cursor chosen in ControlMouseDown is kept; otherwise the
        ''' cursor follows the hit test.
        ''' </summary>
        Private Function IsUpdateCursor() As Boolean
            If Me.MouseDown Then

                Select Case Me.MouseAction
                    Case MouseActions.VerticalScroll, MouseActions.HorizontalScroll
                        Return False
                End Select
            End If
            Return True
        End Function

        ''' <summary>
        ''' Also sets MouseSelectedAxis, which moves the scrollbar hover highlight through the Axis
        ''' group handler. It returns resize arrows over an axis, a hand over a series, and the
        ''' default cursor elsewhere.
        ''' </summary>
        Private Function GetMouseMoveIcon(e As MouseEventArgs) As Cursor
            Dim pt As PointF = New PointF(e.X, e.Y)

            Me.MouseSelectedAxis = Me.GetSelectedAxis(pt)

            If Me.MouseSelectedAxis IsNot Nothing Then

                If (Me.MouseSelectedAxis.IsVertical) Then
                    Return Cursors.SizeNS
                Else
                    Return Cursors.SizeWE
                End If
            ElseIf IsSelectedItem(pt) Then
                Return Cursors.Hand

            Else
                Return Cursors.Default
            End If

        End Function
        ''' <summary>
        ''' Draws a rectangular when the mouse is dragged by user on the TrendLog control.
        ''' </summary>
        ''' <param name="e">Provides data for the MouseDown event.</param>
        ''' <remarks></remarks>
        Private Sub DrawMouseMoveRectangle(ByVal e As MouseEventArgs)
            Dim rect As RectangleF

            Me.MouseMovingEvent = e

            If Me.MouseDownEvent Is Nothing OrElse Me.MouseMovingEvent Is Nothing Then
                Return
            End If

            rect = PlanMapInfo.GetMouseRectangle(e, MouseDownEvent)

            ' Once the drag is larger than 5 px, the context menu is removed so that releasing a
            ' right-button drag does not open it.
            If Math.Max(rect.Width, rect.Height) > 5 Then
                Control.ContextMenuStrip = Nothing
            End If

            ' The rubber band is drawn on a clone so the cached Image stays free of it. The clone
            ' then goes straight to the screen without a full repaint.
            Using img As Bitmap = CType(Image.Clone, Bitmap)
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(img)

                    Me.DrawMouseMoveRectangle(g, rect)

                End Using

                Using g As System.Drawing.Graphics = Control.CreateGraphics()

                    g.DrawImageUnscaled(img, 0, 0)

                End Using

            End Using
        End Sub
        ''' <summary>
        ''' Repaint path for the rubber band. Paint calls it while the button is down, rebuilding
        ''' the rectangle from the press event and the latest move event; it does nothing if either
        ''' is missing.
        ''' </summary>
        Private Sub DrawMouseMoveRectangle(g As System.Drawing.Graphics)
            If Me.MouseDownEvent Is Nothing Then
                Return
            End If

            If Me.MouseMovingEvent Is Nothing Then
                Return
            End If
            Me.DrawMouseMoveRectangle(g, PlanMapInfo.GetMouseRectangle(Me.MouseMovingEvent, MouseDownEvent))
        End Sub
        Private Sub DrawMouseMoveRectangle(ByVal g As System.Drawing.Graphics, ByVal rect As RectangleF)

            g.FillRectangle(Me.MouseMoveBrush, rect)
            g.DrawRectangle(Me.MouseMoveBorderPen, Rectangle.Round(rect))

        End Sub
        ''' <summary>
        ''' Asks each series for its data point at the mouse position and reports every point found
        ''' as SeriesValues. It then updates the tooltip. A point counts as nearest when its screen
        ''' position lies within 5 px by Manhattan distance, and when several qualify, the last
        ''' series in order wins. For example, a point drawn at (100, 50) with the mouse at (103,
        ''' 51) gives 3 + 1 = 4, which qualifies.
        ''' </summary>
        Private Sub DrawMouseMoveSeriesValues(e As MouseEventArgs)
            Dim points As List(Of PointInfo) = New List(Of PointInfo)
            Dim nearestPoint As PointInfo

            nearestPoint = Nothing

            For Each item As Series In Me.Series
                item.SetDataPointByValue(e.X, e.Y)
                If item.MousePointInfo IsNot Nothing Then
                    points.Add(item.MousePointInfo)
                    If GetDistance(item.MappingInfo.SourceToTarget(item.MousePointInfo.GetDrawingPoint), e) < 5 Then
                        nearestPoint = item.MousePointInfo
                    End If

                End If
            Next

            If points.Count > 0 Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, points, Nothing, "SeriesValues", Group.Mouse))

                ' A tooltip that is showing stays while the mouse is within 15 px of its point.
                ' Otherwise it is removed and replaced by the nearest point, or by Nothing when no
                ' point is close enough.
                If Not String.IsNullOrEmpty(ToolTip.GetToolTip(Control)) Then

                    If Me.ToolTipPoint IsNot Nothing Then
                        If GetDistance(Me.ToolTipPoint.TargetPoint, e) <= 15.0F Then
                            Return
                        End If
                    End If

                    ToolTip.RemoveAll()
                End If
                Me.ToolTipPoint = nearestPoint

            End If
        End Sub
        ''' <summary>
        ''' Builds a new list of axes from the flags, verticals first and then horizontals. With
        ''' Grouped set, only axes with a non-empty GroupName are included, and Grouped alone with
        ''' no orientation bit yields an empty list. For example, Horizontal Or Grouped (6) returns
        ''' just the grouped horizontal axes.
        ''' </summary>
        Public Function GetAxisInfos(ByVal index As AxisList) As List(Of AxisInfo)
            Dim result As List(Of AxisInfo) = New List(Of AxisInfo)

            If (index And AxisList.Grouped) > 0 Then
                If (index And AxisList.Vertical) > 0 Then
                    For Each item As VerticalAxisInfo In VerticalAxis
                        If Not String.IsNullOrEmpty(item.GroupName) Then
                            result.Add(item)
                        End If
                    Next
                End If

                If (index And AxisList.Horizontal) > 0 Then
                    For Each item As HorizontalAxisInfo In HorizontalAxis
                        If Not String.IsNullOrEmpty(item.GroupName) Then
                            result.Add(item)
                        End If
                    Next
                End If


            Else
                If (index And AxisList.Vertical) > 0 Then
                    For Each item As VerticalAxisInfo In VerticalAxis
                        result.Add(item)
                    Next
                End If

                If (index And AxisList.Horizontal) > 0 Then
                    For Each item As HorizontalAxisInfo In HorizontalAxis
                        result.Add(item)
                    Next
                End If

            End If
            Return result
        End Function
        ''' <summary>
        ''' Manhattan distance in pixels between a point and the mouse, |dx| + |dy|. For example, a
        ''' point at (10, 10) and the mouse at (13, 14) give 3 + 4 = 7. The callers compare it with
        ''' the 5 px and 15 px thresholds.
        ''' </summary>
        Private Function GetDistance(ByVal point As PointF, ByVal e As MouseEventArgs) As Single
            Dim dif As Single

            dif = Math.Abs(point.X - e.X) + Math.Abs(point.Y - e.Y)
            Return dif
        End Function
        ''' <summary>
        ''' Transfers all visible series to the axis mapping infos in order to process command.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="items"></param>
        ''' <param name="doName"></param>
        ''' <param name="undoName"></param>
        ''' <remarks></remarks>
        Public Sub ExecuteAxisAction(Of T As AxisInfo)(items As AxisCollection(Of T), doName As String, undoName As String)
            Dim maps As List(Of LineMapInfo) = New List(Of LineMapInfo)
            Dim command As LineMapCommand

            ' While AutoRange is on, vertical axes are left out. If no axis remains, no command is
            ' recorded.
            For Each axis As AxisInfo In items
                If AutoRange AndAlso axis.IsVertical Then
                    Continue For
                End If
                maps.Add(axis.MappingInfo)
            Next

            If maps.Count = 0 Then
                Return
            End If

            ' One command covers every collected mapping, so a single undo reverts them together.
            ' It is pushed and executed, then the redo list is cleared because a new action
            ' replaces any undone views.
            command = New LineMapCommand(Me, maps, undoName, doName)

            PreviousViews.Add(command)
            command.Do()
            NextViews.Clear()
        End Sub
        ''' <summary>
        ''' Acts on SelectedItem when it is an axis. Otherwise it falls back to
        ''' SelectedAxis.Item(-1) and stores that as SelectedItem, and it does nothing when that
        ''' yields no axis.
        ''' </summary>
        Public Sub ExecuteSingleAxisAction(doName As String, undoName As String)

            If Me.SelectedItem Is Nothing OrElse (Not (TypeOf Me.SelectedItem Is AxisInfo)) Then
                SelectedItem = SelectedAxis.Item(-1)
                If Me.SelectedItem Is Nothing Then
                    Return
                End If

            End If
            ExecuteSingleAxisAction(SelectedItem, doName, undoName)
        End Sub
        ''' <summary>
        ''' Records a single-axis command the same way ExecuteAxisAction records a multi-axis one.
        ''' Vertical axes are skipped while AutoRange is on.
        ''' </summary>
        Private Sub ExecuteSingleAxisAction(item As AxisInfo, doName As String, undoName As String)
            Dim maps As List(Of LineMapInfo)


            If AutoRange AndAlso (item.IsVertical) Then
                Return
            End If

            If item Is Nothing Then
                Return
            End If

            If AutoRange AndAlso item.IsVertical Then Return

            maps = New List(Of LineMapInfo)

            maps.Add(item.MappingInfo)

            Dim command As LineMapCommand = New LineMapCommand(Me, maps, undoName, doName)

            PreviousViews.Add(command)
            command.Do()
            NextViews.Clear()
        End Sub

        ''' <summary>
        ''' Key presses with Ctrl go to the shortcut handler; all other keys go to KeyDownAction.
        ''' </summary>
        Private Sub ControlKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.Control Then
                Me.ControlKeyDownAction(e)
            Else
                Me.KeyDownAction(e)
            End If
        End Sub

        ''' <summary>
        ''' Abandons a drag, for example on Escape. The press flag is cleared, and the repaint omits
        ''' the rubber band because Paint draws it only while MouseDown is True.
        ''' </summary>
        Public Sub CancelMouseMoveAction()
            Me.MouseDown = False
            Me.Refresh()
        End Sub
        ''' <summary>
        ''' Skipped entirely while Updating. The first paint after construction, after an axis
        ''' insertion or after a multiple-paint change lays out the axes, focuses the control and
        ''' marks the layout done before drawing.
        ''' </summary>
        Private Sub ControlPaint(ByVal sender As Object, ByVal e As PaintEventArgs)

            If Me.Updating Then
                Return
            End If

            If Not Me.Initialized Then
                InitializeMaps()
                Me.Control.Select()
                Me.Initialized = True
            End If

            Me.Paint(e.Graphics)
            m_InvalidCommand = False
        End Sub
        ''' <summary>
        ''' Handles a size change in a fixed order. It announces the change, resizes the bitmap and
        ''' target bounds (converting stored views), rebuilds MappingInfo from the new bounds, lays
        ''' out the axes again, and repaints.
        ''' </summary>
        Private Sub ControlResize(ByVal sender As Object, ByVal e As EventArgs)

            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, Nothing, Nothing, NameOf(ControlResize), Group.Maps))
            ResizeTargetSize()

            Me.UpdateMappingInfo()
            InitializeMaps()
            Me.Refresh()
        End Sub
#End Region
#Region "Paint Procedure"
        ''' <summary>
        ''' Renders into the cached Image and then copies it to g. The background is drawn first.
        ''' Then, clipped to TargetBounds, come each series and afterwards each series' invalid
        ''' points, so those sit on top. The clip is then widened to the whole control for
        ''' PaintAfterSeries. Selected points go directly onto the screen graphics, clipped to the
        ''' plot. Nothing is drawn while the control or the plot is 10 px or less in either
        ''' dimension.
        ''' </summary>
        Protected Sub Paint(ByVal g As System.Drawing.Graphics)

            ' Called from another thread, the paint is re-posted to the control's thread and this
            ' call returns at once.
            If m_Control.InvokeRequired Then
                m_Control.BeginInvoke(New PaintCallback(AddressOf Me.Paint), New Object() {g})
                Exit Sub
            End If

            If Math.Min(Me.Control.Width, Me.Control.Height) <= 10 OrElse Math.Min(TargetBounds.Width, TargetBounds.Height) <= 10 Then
                Return
            Else
                Try
                    Using region = New Region(TargetBounds)

                        Using b As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Me.Image)
                            b.SmoothingMode = SmoothingMode.AntiAlias

                            Me.Background.Paint(b)
                            b.Clip = region
                            For Each item As Series In Series
                                item.Paint(b)
                            Next
                            For Each item As Series In Series
                                item.PaintInvalidPoints(b)
                            Next

                            ' Graphics.Clip returns a copy of the clip region, so the copy read
                            ' here is disposed after the full-control clip has been used.
                            Dim currentRegion As Region = b.Clip

                            Using clipRegion As New Region(New RectangleF(Point.Empty, Control.Size))

                                b.Clip = clipRegion

                                Me.Background.PaintAfterSeries(b)

                            End Using

                            Tools.Manager.Dispose(currentRegion)

                        End Using
                        g.DrawImageUnscaled(Me.Image, Point.Empty)
                        g.SmoothingMode = SmoothingMode.AntiAlias
                        g.Clip = region
                        For Each item As Series In Series
                            item.PaintSelectedPoint(g)
                        Next

                    End Using
                Catch ex As Exception

                    ' The exception is logged and not rethrown, so it does not leave the paint
                    ' event handler.
                    Tools.Manager.Logger.Error("An error occured while painting the series.", ex)
                End Try
                ' Draw's the selected area if the Selection command is being executed.
                If Me.MouseDown Then
                    DrawMouseMoveRectangle(g)
                End If
            End If


        End Sub
#End Region
        ''' <summary>
        ''' Determines whether the period of time of the trendlog has been zoomed.
        ''' </summary>
        ''' <returns>Return true if the current TrendLog period is different from the original period.</returns>
        ''' <remarks></remarks>
        Public Function IsZooming() As Boolean
            ' Counts every command on the undo stack, so axis zooms and group alignments count as
            ' well as rectangle zooms.
            Return PreviousViews.Count > 0
        End Function
        Public Sub Refresh()
            If Manual Then
                Return
            End If

            ' Invalidate only queues a repaint; several Refresh calls made before the next paint
            ' result in one ControlPaint.
            Control.Invalidate()
        End Sub
#Region "Draw Procedure"

        ''' <summary>
        ''' Recreates the bitmap at the new size and recomputes TargetBounds. When the old bounds
        ''' had area, the stored view commands and ZoomRectangle are converted through a map from
        ''' the old bounds to the new ones. Otherwise, as on the first sizing, the view is reset.
        ''' </summary>
        Private Sub ResizeTargetSize()

            Dim sourceBounds As RectangleF = TargetBounds

            ' A size with a zero dimension keeps the current bitmap and bounds.
            If (Control.Size.Width <= 0 OrElse Control.Size.Height <= 0) Then Return

            Image = New Bitmap(Control.Size.Width, Control.Size.Height)


            SetTargetBounds()

            If sourceBounds.Size.Width > 0 AndAlso sourceBounds.Size.Height > 0 Then

                Dim map As PlanMapInfo = New PlanMapInfo(TargetBounds, sourceBounds)
                ConvertList(PreviousViews, map)
                ConvertList(NextViews, map)
                ZoomRectangle = map.SourceToTarget(ZoomRectangle)
            Else
                Me.InitialView()
            End If

        End Sub
        ''' <summary>
        ''' The plot fills the control except ReservedSize.Width on the left and ReservedSize.Height
        ''' at the bottom. For example, an 800 by 600 control with ReservedSize 60 by 30 gives
        ''' TargetBounds (60, 0, 740, 570).
        ''' </summary>
        Private Sub SetTargetBounds()
            TargetBounds = New RectangleF(ReservedSize.Width, 0, Control.Size.Width - (ReservedSize.Width), Control.Size.Height - ReservedSize.Height)

        End Sub
        ''' <summary>
        ''' Lets each stored command re-express itself through the given map; ResizeTargetSize uses
        ''' it for both the undo and the redo lists.
        ''' </summary>
        Private Sub ConvertList(items As List(Of Command), map As PlanMapInfo)
            For Each item As Command In items
                item.Convert(map)
            Next
        End Sub
        ''' <summary>
        ''' Lays out the axes. The bottom band gets Font.Height + 12 px per horizontal axis, or only
        ''' for the first when multiple horizontal paint is off. The vertical routine sizes the left
        ''' band, the horizontal axes are fitted, TargetBounds is set, and both collections update
        ''' to the plot size. For example, a 15 px font with 3 horizontal axes gives an 81 px band,
        ''' or 27 px for one. Layout needs at least one axis of each orientation and a control
        ''' larger than MinWidth by MinHeight.
        ''' </summary>
        Private Sub InitializeMaps()
            If HorizontalAxis.Count = 0 Then
                Exit Sub
            End If
            If VerticalAxis.Count = 0 Then
                Exit Sub
            End If
            If Control Is Nothing Then
                Exit Sub
            End If
            If Control.Size.Height <= MinHeight Then
                Exit Sub
            End If
            If Control.Size.Width <= MinWidth Then
                Exit Sub
            End If
            ' Painting is held off during layout, and the previous Updating value is restored
            ' afterwards even on error, so a caller's BeginUpdate stays in effect.
            Dim oldValue As Boolean = Updating
            Updating = True
            Try
                Dim verticalBound As Single = 0
                For Each item As AxisInfo In HorizontalAxis
                    verticalBound += (Font.Height + 12)
                    If Not MultipleHorizontalAxisPaint Then Exit For
                Next

                If MultipleVerticalAxisPaint Then
                    ReservedSize = InitializeVerticalAxisLineDataMultiplePaint(verticalBound)
                Else
                    ReservedSize = InitializeVerticalAxisLineDataSinglePaint(verticalBound)
                End If

                ' Set the reserved size for horizontal axis.
                Me.InitializeHorizontalAxisLineData(Me.ReservedSize.Width)

                SetTargetBounds()

                ' ZoomRectangle follows TargetBounds only while no view is stacked; an active zoom
                ' keeps its rectangle.
                If PreviousViews.Count = 0 Then
                    ZoomRectangle = TargetBounds
                End If

                VerticalAxis.UpdateAxis(TargetBounds.Size)
                HorizontalAxis.UpdateAxis(TargetBounds.Size)

            Catch ex As Exception
                Tools.Manager.Logger.Error("An error occured while initializing the Axis maps.", ex)
            Finally
                Updating = oldValue
            End Try

        End Sub
        ''' <summary>
        ''' Places the vertical axes one after another in order of their display names' pixel width,
        ''' narrowest first. Each axis gets the running offset, a tick count of (control height
        ''' minus bottom band) \ 48, and the previous name's width minus 12 as group space. For
        ''' example, 600 minus 27 gives 573 \ 48 = 11. The offset starts at 12, and the final 12 is
        ''' taken back. It returns an empty size when the bottom band fills the control.
        ''' </summary>
        Private Function InitializeVerticalAxisLineDataMultiplePaint(verticalBound As Single) As SizeF
            If Control.Size.Height <= verticalBound Then
                Return SizeF.Empty
            End If
            Dim SortList As SortedDictionary(Of Single, VerticalAxisInfo) = New SortedDictionary(Of Single, VerticalAxisInfo)
            For Each item As AxisInfo In VerticalAxis
                Dim width As Single = TextRenderer.MeasureText(item.BaseDisplayName, Font).Width
                ' SortedDictionary rejects duplicate keys, so equal widths are raised by 0.001
                ' until unique. Names of equal width therefore keep their collection order.
                While SortList.ContainsKey(width)

                    width += 0.001
                End While

                SortList.Add(width, item)
            Next

            Dim result As Single = 12
            Dim GroupSpace As Single = 0
            For Each item As AxisInfo In SortList.Values
                result += item.GetAxispace(result, CInt((Control.Size.Height - verticalBound) \ 48), GroupSpace)
                GroupSpace = (TextRenderer.MeasureText(item.BaseDisplayName, Font).Width - 12)
            Next
            result -= 12
            ' When no vertical axis is selected yet, the first one in sorted order, the one with
            ' the narrowest name, becomes selected.
            If SortList.Count > 0 AndAlso Not SelectedAxis.ContainType(True) Then
                For Each item As VerticalAxisInfo In SortList.Values
                    SetSeletedAxis(item)
                    Exit For
                Next
            End If

            Return New SizeF(result, verticalBound)

        End Function
        ''' <summary>
        ''' Reserves the largest space any vertical axis asks for when placed at offset 12. The
        ''' first vertical axis becomes selected if none is, and each vertical axis gets a
        ''' name-length limit of that width minus 12. It returns an empty size when the bottom band
        ''' fills the control.
        ''' </summary>
        Private Function InitializeVerticalAxisLineDataSinglePaint(verticalBound As Single) As SizeF
            If Control.Size.Height <= verticalBound Then
                Return SizeF.Empty
            End If
            Dim maxWidth As Single = Single.MinValue
            For Each item As AxisInfo In VerticalAxis
                maxWidth = Math.Max(maxWidth, item.GetAxispace(12, CInt((Control.Size.Height - verticalBound) \ 48), 0))
                If Not SelectedAxis.ContainType(item.IsVertical) Then
                    SetSeletedAxis(item)
                End If
            Next

            For Each item As VerticalAxisInfo In VerticalAxis
                item.Settings.MaximumNameLength = maxWidth - 12
            Next
            Return New SizeF(maxWidth, verticalBound)
        End Function
        ''' <summary>
        ''' Places each horizontal axis at Control.Height minus the running band, with (width minus
        ''' left reserve) \ 60 ticks. For example, an 800 px control with a 60 px reserve gives 740
        ''' \ 60 = 12. The band grows by 12 + Font.Height per axis only with multiple horizontal
        ''' paint. The first horizontal axis becomes selected if none is.
        ''' </summary>
        Private Function InitializeHorizontalAxisLineData(horizontalBound As Single) As Single
            Dim verticalBound As Single = 12 + Font.Height
            For Each item As AxisInfo In HorizontalAxis
                item.GetAxispace(Control.Height - verticalBound, CInt((Control.Width - horizontalBound) \ 60), 0)

                If MultipleHorizontalAxisPaint Then verticalBound += (12 + Font.Height)

                If Not SelectedAxis.ContainType(item.IsVertical) Then
                    SetSeletedAxis(item)
                End If
            Next


            Return verticalBound
        End Function
#End Region
#Region "PropertyChanging Procedure"
        ''' <summary>
        ''' Shared path for most setters. Tools.Manager.OnPropertyChanging decides whether the value
        ''' differs; only then is PropertyChanged raised with the new value, the old value and the
        ''' setter's group. The result tells a setter whether follow-up work is due, as ToolTipPoint
        ''' uses it.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, name As String, group As Group) As Boolean
            ' If the value is not changed then returns False immediately.
            If Not Tools.Manager.OnPropertyChanging(Of TrendLogManager)(Me, reference, value, name) Then
                Return False
            End If

            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name, group))

            Return True
        End Function
#End Region
#Region "AxisCollection Procedure"
        ''' <summary>
        ''' A new axis invalidates the layout, so the repaint requested here runs InitializeMaps
        ''' again.
        ''' </summary>
        Protected Sub HorizontalAxisInserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of HorizontalAxisInfo))

            Me.Initialized = False
            Me.Refresh()

        End Sub

        Protected Sub VerticalAxisInserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of VerticalAxisInfo))

            Me.Initialized = False
            Me.Refresh()

        End Sub
#End Region
        ''' <summary>
        ''' Sends a change to the handler for its group, which returns True when a repaint is
        ''' needed; one Refresh then follows. Each handled group except Mouse also clears the hover
        ''' points first. Group.None and groups not listed are ignored.
        ''' </summary>
        Friend Sub OnReceivingPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
            Dim refreshed As Boolean = False

            Select Case e.Group
                Case Group.Axis
                    refreshed = OnPropertyChangedInGroupAxis(sender, e)
                    Me.ClearMousePoints()
                Case Group.Drawing
                    refreshed = OnPropertyChangedInGroupDrawing(sender, e)
                    Me.ClearMousePoints()
                Case Group.Maps
                    refreshed = OnPropertyChangedInGroupMapps(sender, e)
                    Me.ClearMousePoints()
                Case Group.Mouse
                    refreshed = OnPropertyChangedInGroupMouse(sender, e)

                Case Group.Series
                    refreshed = OnPropertyChangedInGroupSeries(sender, e)
                    Me.ClearMousePoints()
                Case Group.Action
                    refreshed = OnPropertyChangedInGroupAction(sender, e)
                    Me.ClearMousePoints()
                Case Group.Color
                    refreshed = OnPropertyChangedInGroupColor(sender, e)
                    Me.ClearMousePoints()
            End Select

            If refreshed Then
                Me.Refresh()
            End If

        End Sub
        ''' <summary>
        ''' A new MaximumCount is copied to every series. LogPoint and CurveInserted only request a
        ''' repaint, and other names are ignored.
        ''' </summary>
        Private Function OnPropertyChangedInGroupSeries(ByVal sender As Object, ByVal e As PropertyChangedArgs) As Boolean
            Select Case e.PropertyName
                Case NameOf(MaximumCount)
                    For Each item As Series In Series
                        item.MaximumCount = MaximumCount
                    Next
                Case "LogPoint", "CurveInserted"
                Case Else
                    Return False
            End Select

            Return True
        End Function
        ''' <summary>
        ''' Multiple-axis paint switches force a new layout and, when multiple vertical paint is
        ''' off, turn AutoAlignAxis on. A replaced Image is disposed here. DrawingSeriesPoint also
        ''' notifies menu state, and AutoAlignAxis set to True aligns the grouped axes at once.
        ''' Every listed name requests a repaint.
        ''' </summary>
        Private Function OnPropertyChangedInGroupDrawing(ByVal sender As Object, ByVal e As PropertyChangedArgs) As Boolean

            Select Case e.PropertyName
                Case NameOf(MultipleVerticalAxisPaint), NameOf(MultipleHorizontalAxisPaint)
                    Me.Initialized = False
                    If Not MultipleVerticalAxisPaint Then
                        AutoAlignAxis = True
                    End If
                Case "DrawingMode"
                Case NameOf(Font), NameOf(BackLinesDrawing), NameOf(DynamicScrollBarDrawing), NameOf(PaintInvalidPointMode)
                Case NameOf(Image)
                    Tools.Manager.Dispose(e.OldPropertyValue)

                Case "DrawingSeriesPoint"
                    OnMenuItemStatusChanged(Me, e)
                Case NameOf(AutoAlignAxis)
                    If AutoAlignAxis Then
                        Me.UpdateAxisByAligning()
                    End If
                Case Else
                    Return False
            End Select
            Return True
        End Function
        ''' <summary>
        ''' A replaced drag brush or pen is disposed without a repaint request; the color change
        ''' that created it returns True itself. New drag colors rebuild the brush or pen,
        ''' BackLineColor goes to every axis, and BackColor re-themes the chart.
        ''' </summary>
        Private Function OnPropertyChangedInGroupColor(ByVal sender As Object, ByVal e As PropertyChangedArgs) As Boolean
            Select Case e.PropertyName
                Case NameOf(MouseMoveBrush), NameOf(MouseMoveBorderPen)
                    Tools.Manager.Dispose(e.OldPropertyValue)
                    Return False
                Case NameOf(MouseMoveColor)
                    MouseMoveBrush = New SolidBrush(MouseMoveColor)
                Case NameOf(MouseMoveBorderColor)
                    MouseMoveBorderPen = New Pen(MouseMoveBorderColor)
                Case NameOf(BackLineColor)
                    AfterBackLineColorChanged()
                Case NameOf(BackColor)
                    SetBackgroundColor()
                Case Else
                    Return False
            End Select

            Return True
        End Function
        ''' <summary>
        ''' Unpausing recalculates display bounds on all axes, and switching AutoRange on
        ''' recalculates those of the vertical axes; both also notify menu state. SelectedItem and
        ''' LegendOn only request a repaint.
        ''' </summary>
        Private Function OnPropertyChangedInGroupAction(ByVal sender As Object, ByVal e As PropertyChangedArgs) As Boolean
            Select Case e.PropertyName
                Case NameOf(SelectedItem)

                Case NameOf(LegendOn)

                Case NameOf(Pause)
                    If Not Pause Then
                        Me.UpdateAxis()
                    End If
                    OnMenuItemStatusChanged(Me, e)

                Case NameOf(AutoRange)
                    If AutoRange Then
                        UpdateVerticalDisplayBounds()
                    End If
                    OnMenuItemStatusChanged(Me, e)

                Case Else
                    Return False
            End Select
            Return True
        End Function
        Friend Sub OnMenuItemStatusChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
            RaiseEvent MenuItemStatusChanged(sender, e)
        End Sub
        ''' <summary>
        ''' Moves the hover highlight from the old axis's scrollbar to the new one, and the pressed
        ''' highlight from the old scrollbar to the current SelectedScrollBar. Either side may be
        ''' Nothing.
        ''' </summary>
        Private Function OnPropertyChangedInGroupAxis(ByVal sender As Object, ByVal e As PropertyChangedArgs) As Boolean
            Select Case e.PropertyName
                Case NameOf(MouseSelectedAxis)
                    If e.OldPropertyValue IsNot Nothing Then
                        CType(e.OldPropertyValue, AxisInfo).ScrollBar.SelectedOnMouseMove = False

                    End If

                    If e.NewPropertyValue IsNot Nothing Then
                        CType(e.NewPropertyValue, AxisInfo).ScrollBar.SelectedOnMouseMove = True
                    End If

                Case NameOf(SelectedScrollBar)
                    If e.OldPropertyValue IsNot Nothing Then
                        CType(e.OldPropertyValue, ScrollBar).SelectedOnMouseDown = False
                    End If
                    If Me.SelectedScrollBar IsNot Nothing Then
                        Me.SelectedScrollBar.SelectedOnMouseDown = True
                    End If
                Case Else
                    Return False
            End Select

            Return True
        End Function
        ''' <summary>
        ''' ToolTipItem shows the text of ToolTipPoint, or hides the tooltip when there is none,
        ''' without a repaint. SeriesValues is the only mouse change that repaints.
        ''' </summary>
        Private Function OnPropertyChangedInGroupMouse(ByVal sender As Object, ByVal e As PropertyChangedArgs) As Boolean
            Select Case e.PropertyName
                Case NameOf(ToolTipItem)
                    If Me.ToolTipPoint IsNot Nothing Then
                        m_ToolTip.SetToolTip(Me.Control, Me.ToolTipPoint.ToString)
                    Else
                        m_ToolTip.Hide(Me.Control)
                    End If

                Case "SeriesValues"
                    Return True
                Case Else
                    Return False
            End Select
            Return False
        End Function
        ''' <summary>
        ''' MappingInfo refreshes the scrollbars. ZoomRectangle first rebuilds MappingInfo, then
        ''' refreshes the scrollbars and notifies menu state. TargetBounds resets SeriesRegion to
        ''' the new bounds, leaving it empty when the bounds have no area. ControlResize only
        ''' requests a repaint.
        ''' </summary>
        Private Function OnPropertyChangedInGroupMapps(ByVal sender As Object, ByVal e As PropertyChangedArgs) As Boolean
            Select Case e.PropertyName
                Case NameOf(MappingInfo)
                    UpdateScrollbars()
                Case NameOf(ZoomRectangle)
                    UpdateMappingInfo()
                    UpdateScrollbars()
                    OnMenuItemStatusChanged(Me, e)
                Case NameOf(TargetBounds)

                    Me.SeriesRegion.MakeEmpty()
                    If Math.Min(TargetBounds.Width, TargetBounds.Height) > 0 Then
                        Me.SeriesRegion.Union(TargetBounds)
                    End If

                Case NameOf(ControlResize)
                Case Else
                    Return False
            End Select

            Return True
        End Function
        ''' <summary>
        ''' Joins the points' texts with "; " between them, so three points give three texts
        ''' separated by two separators. An empty list gives an empty string.
        ''' </summary>
        Private Function GetStringText(items As List(Of PointInfo)) As String
            Dim result As String = String.Empty
            Dim SepString As String = String.Empty
            For Each item As PointInfo In items
                result = result & SepString & item.ToString
                SepString = "; "
            Next
            Return result
        End Function
#Region "Update procedure"
        ''' <summary>
        ''' Recomputes display bounds for the vertical axes only; it runs when AutoRange is switched
        ''' on.
        ''' </summary>
        Private Sub UpdateVerticalDisplayBounds()
            For Each item As VerticalAxisInfo In VerticalAxis
                item.UpdateDisplayBounds()
            Next
        End Sub
        ''' <summary>
        ''' Wrapped in BeginUpdate and EndUpdate so that the per-axis updates end in a single
        ''' repaint.
        ''' </summary>
        Private Sub UpdateAxis()
            Me.BeginUpdate()

            For Each item As VerticalAxisInfo In VerticalAxis
                item.UpdateDisplayBounds()
            Next

            For Each item As HorizontalAxisInfo In HorizontalAxis
                item.UpdateDisplayBounds()
            Next

            Me.EndUpdate()
        End Sub
        ''' <summary>
        ''' Uses the same batching as UpdateAxis, here for the scrollbars of both orientations.
        ''' </summary>
        Private Sub UpdateScrollbars()
            Me.BeginUpdate()

            For Each item As VerticalAxisInfo In VerticalAxis
                item.UpdateScrollbar()
            Next

            For Each item As HorizontalAxisInfo In HorizontalAxis
                item.UpdateScrollbar()
            Next

            EndUpdate()

        End Sub
#End Region

#Region "GetSelectedSeries"
        ''' <summary>
        ''' The visible series that the collection finds at the point, or Nothing.
        ''' </summary>
        Private Function GetSelectedSeries(ByVal e As PointF) As Series
            Return Me.Series.GetVisibleItem(e)
        End Function

        ''' <summary>
        ''' Hit-test order: horizontal axes when all of them are painted, then vertical axes when
        ''' all of them are painted, and finally the selected axes.
        ''' </summary>
        Private Function GetSelectedAxis(ByVal e As PointF) As AxisInfo
            Dim result As AxisInfo = Nothing

            If Me.MultipleHorizontalAxisPaint Then
                result = Me.HorizontalAxis.GetVisibleItem(e)
            End If

            If result Is Nothing AndAlso Me.MultipleVerticalAxisPaint Then
                result = Me.VerticalAxis.GetVisibleItem(e)
            End If

            If result Is Nothing Then
                result = Me.SelectedAxis.GetVisibleItem(e)

            End If
            Return result

        End Function
#End Region
#Region "Command Executing Procedure"
        ''' <summary>
        ''' Undoes the stack newest first and appends each command to NextViews. With PreviousViews
        ''' A, B, C, the undo order is C, B, A, and NextViews ends with A, so NextView redoes A
        ''' first. Afterwards ZoomRectangle equals the plot rectangle, the vertical axes adjust
        ''' their display location, and menu state is notified.
        ''' </summary>
        Public Sub InitialView()

            For i As Integer = m_PreviousViews.Count - 1 To 0 Step -1
                Dim command As Command = m_PreviousViews(i)

                command.Undo()
                m_NextViews.Add(command)
            Next

            m_PreviousViews.Clear()
            Me.ZoomRectangle = TargetBounds

            AdjustDisplayLocation()

            OnMenuItemStatusChanged(Me, New PropertyChangedArgs(Me, String.Empty, String.Empty, NameOf(TrendLogManager.InitialView), Group.Drawing))

        End Sub

        ''' <summary>
        ''' Rebuilt after ZoomRectangle changes and during a resize, so screen and source
        ''' coordinates stay consistent.
        ''' </summary>
        Private Sub UpdateMappingInfo()
            MappingInfo = New PlanMapInfo(TargetBounds, ZoomRectangle)
        End Sub

        ''' <summary>
        ''' Zooms in to the selected area.
        ''' </summary>
        ''' <param name="selectedRect">The rectangle structure specify the location and size of TrendLog control.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function Zoom(selectedRect As RectangleF) As Boolean

            ' The selection is first cut to the plot, the series must then accept it as a zoom
            ' region, and its source rectangle must have both sides larger than 0.00001. Only then
            ' is the command stacked, the redo list cleared and the command executed. False means
            ' the view did not change.
            Dim zoomRect As RectangleF

            zoomRect = RectangleF.Intersect(selectedRect, Me.TargetBounds)

            If Me.Series.IsValidZoomRegion(zoomRect) Then

                Dim command = New RectangleCommand(Me, Me.ZoomRectangle, MappingInfo.TargetToSource(zoomRect))
                If Math.Min(command.DoRectangle.Width, command.DoRectangle.Height) > 0.00001 Then
                    PreviousViews.Add(command)
                    NextViews.Clear()
                    command.Do()
                    Return True
                End If

            End If

            Return False

        End Function
        ''' <summary>
        ''' Undo: the newest command moves to the redo list and is undone, then the chart repaints.
        ''' Returns False when there is nothing to undo.
        ''' </summary>
        Public Function PreviousView() As Boolean
            Dim command As Command

            If PreviousViews.Count = 0 Then
                Return False
            End If

            command = PreviousViews(PreviousViews.Count - 1)
            NextViews.Add(command)
            PreviousViews.Remove(command)

            command.Undo()
            Refresh()
            Return True
        End Function
        ''' <summary>
        ''' Redo: takes the last entry of NextViews, the most recently undone command, back onto the
        ''' undo stack and runs it again.
        ''' </summary>
        Public Function NextView() As Boolean
            Dim command As Command

            If NextViews.Count = 0 Then
                Return False
            End If
            command = NextViews(NextViews.Count - 1)
            NextViews.Remove(command)
            PreviousViews.Add(command)
            command.Do()
            Refresh()
            Return True
        End Function
#End Region

        ''' <summary>
        ''' Pairs with EndUpdate. The pair does not nest: the first EndUpdate resumes painting and
        ''' repaints.
        ''' </summary>
        Public Sub BeginUpdate()
            Me.Updating = True
        End Sub
        Public Sub EndUpdate()
            Me.Updating = False
            Refresh()
        End Sub

#Region "KeyDowm Procedure"

        ''' <summary>
        ''' True for points outside SeriesRegion or inside a region the background reserves. False
        ''' only for points inside the plot on free background.
        ''' </summary>
        Public Function IsReservedRegion(ByVal e As PointF) As Boolean

            If Me.SeriesRegion.IsVisible(e) Then
                If Not Background.IsReservedRegion(e) Then
                    Return False
                End If

            End If
            Return True

        End Function
        ''' <summary>
        ''' Executes KeyDown actions with the Ctrl key pressed. 
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ControlKeyDownAction(ByVal e As KeyEventArgs)
            ' Shortcuts are ignored while the background context menu is attached to the control.
            If Me.Control.ContextMenuStrip Is Me.MenuManager.Background Then
                Exit Sub
            End If
            Select Case e.KeyCode
                Case Keys.N ' Go to the next view.
                    Me.NextView()
                Case Keys.M ' Return previous view.
                    Me.PreviousView()
                Case Keys.L ' Displays the legend.
                    LegendOn = Not LegendOn
                Case Keys.P ' Pauses the log point refreshing.
                    Pause = Not Pause
                Case Keys.W ' Displays the whole monitoring zone.
                    Me.InitialView()
            End Select
        End Sub
        ''' <summary>
        ''' Adds an invalid point to each series shared by the selected vertical axis and the
        ''' selected horizontal axis.
        ''' </summary>
        Private Sub CreateInvalidPoint()
            For Each item As Series In Me.GetSelectedSeriesItems
                item.AddInvalidPoint()
            Next
        End Sub

        Friend Sub ChangeAxisThickness(ByVal value As Integer)

            ChangeAxisThickness(value, TryCast(SelectedItem, AxisInfo))

        End Sub
        ''' <summary>
        ''' Relative change: the value is added to the axis's current thickness, so a negative value
        ''' makes it thinner.
        ''' </summary>
        Public Sub ChangeAxisThickness(ByVal value As Integer, ByVal item As AxisInfo)
            If item Is Nothing Then
                Return
            End If
            item.Thickness += value
        End Sub
        Friend Sub ChangeAxisValueRange()
            ChangeAxisValueRange(TryCast(SelectedItem, AxisInfo))
        End Sub
        ''' <summary>
        ''' Opens the range dialog that fits the axis type: vertical, date-time horizontal or
        ''' numeric horizontal. Other types and Nothing are ignored.
        ''' </summary>
        Public Sub ChangeAxisValueRange(item As AxisInfo)

            If item Is Nothing Then
                Return
            End If
            Select Case True
                Case TypeOf item Is VerticalAxisInfo
                    ChangeVerticalAxisRange(item)
                Case TypeOf item Is DateTimeHorizontalAxisInfo
                    ChangeDateTimeHorizontalAxisRange(item)
                Case TypeOf item Is NumericHorizontalAxisInfo
                    ChangeNumericHorizontalAxisRange(item)
            End Select
        End Sub
        ''' <summary>
        ''' The dialog starts from the axis's current source length. On OK the typed text becomes
        ''' the new length, the horizontal scrollbar is made visible, and the chart repaints.
        ''' </summary>
        Private Sub ChangeNumericHorizontalAxisRange(item As NumericHorizontalAxisInfo)
            Using selectNumberDialog = New SelectNumber()
                selectNumberDialog.TextBoxNumber.Text = item.MappingInfo.SourceLength
                selectNumberDialog.SetLabel("Data Length:")
                If (selectNumberDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    item.MappingInfo.SourceLength = selectNumberDialog.TextBoxNumber.Text
                    item.SetHScrollbarVisibility(True)
                    Me.Refresh()
                End If

            End Using
        End Sub
        ''' <summary>
        ''' Same flow for a date-time axis, with the units box preset to Seconds and the length text
        ''' taken as the new source length.
        ''' </summary>
        Private Sub ChangeDateTimeHorizontalAxisRange(item As DateTimeHorizontalAxisInfo)
            Using selectTimeRangeDialog = New SelectDateTimeRange()
                selectTimeRangeDialog.TextBoxLength.Text = item.MappingInfo.SourceLength
                selectTimeRangeDialog.ComboBoxUnits.Text = "Seconds"

                If (selectTimeRangeDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    item.MappingInfo.SourceLength = selectTimeRangeDialog.TextBoxLength.Text
                    item.SetHScrollbarVisibility(True)
                    Me.Refresh()
                End If

            End Using
        End Sub
        ''' <summary>
        ''' The dialog is prefilled with the axis limits. On OK both texts are converted to Single
        ''' for the overload below.
        ''' </summary>
        Private Sub ChangeVerticalAxisRange(item As VerticalAxisInfo)
            Using seltctRangeDialog As SelectNumericDataRange = New SelectNumericDataRange

                seltctRangeDialog.TextBoxMinValue.Text = item.Minimum
                seltctRangeDialog.TextBoxMaxValue.Text = item.Maximum

                If (seltctRangeDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                    ChangeVerticalAxisRange(item, seltctRangeDialog.TextBoxMinValue.Text, seltctRangeDialog.TextBoxMaxValue.Text)
                End If
            End Using
        End Sub
        ''' <summary>
        ''' A zero-width range is widened by 0.01 on each side, so 5 to 5 becomes 4.99 to 5.01. The
        ''' two flags compare the new limits with the old ones before those are overwritten. A
        ''' raised minimum sets isMaximum and a lowered maximum sets isMinimum, and together they
        ''' decide which limit is copied into each series. The change covers every axis of the
        ''' item's group, or the item alone, inside one BeginUpdate/EndUpdate.
        ''' </summary>
        Private Sub ChangeVerticalAxisRange(item As VerticalAxisInfo, minValue As Single, maxValue As Single)
            Me.BeginUpdate()

            If Math.Abs(maxValue - minValue) = 0 Then
                minValue = minValue - 0.01
                maxValue = maxValue + 0.01

            End If

            Dim isMaximum As Boolean = minValue > item.Minimum
            Dim isMinimum As Boolean = maxValue < item.Maximum
            item.Maximum = maxValue
            item.Minimum = minValue
            item.UpdateGroupBounds()
            Dim group As List(Of AxisInfo)

            If Me.AxisGroups.ContainsKey(item.GroupName) Then
                group = Me.AxisGroups(item.GroupName)

            Else
                group = New List(Of AxisInfo)
                group.Add(item)

            End If

            For Each axis As AxisInfo In group
                For Each series As Series In axis.Series
                    If isMaximum Then
                        series.Maximum = maxValue
                    End If

                    If isMinimum Then
                        series.Minimum = minValue
                    End If

                Next
                axis.ValueRangeChanged = True

                axis.UpdateDisplayBounds()

            Next

            Me.EndUpdate()
        End Sub
        ''' <summary>
        ''' Adds the same value to every series' thickness.
        ''' </summary>
        Public Sub ChangeAllSeriesThickness(ByVal value As Integer)

            For Each item As Series In Me.Series
                item.Thickness += value
            Next

        End Sub
        ''' <summary>
        ''' Changes the thickness of the series.
        ''' </summary>
        ''' <param name="value">The name of the SeriesLineWeight object.</param>
        ''' <param name="item"></param>
        ''' <remarks></remarks>
        Public Sub ChangeSeriesThickness(value As SeriesLineWeight, item As Series)
            If item Is Nothing Then
                Return
            End If
            item.Thickness = value

        End Sub
        ''' <summary>
        ''' cmd names a SeriesLineWeight member, and that member's numeric value becomes the
        ''' thickness of every axis. MorePoint opens the line-weight dialog preset to 11 instead,
        ''' and cancelling the dialog leaves the axes unchanged. Empty or unknown names do nothing.
        ''' </summary>
        Public Sub ChangeAllAxisToThickness(cmd As String)

            Dim value As Integer

            If String.IsNullOrEmpty(cmd) Then
                Return
            End If

            If Not Tools.Manager.IsEnumMemberName(Of SeriesLineWeight)(cmd) Then
                Return
            End If

            If Not (Tools.Manager.GetEnumMember(Of SeriesLineWeight)(cmd).Equals(SeriesLineWeight.MorePoint)) Then
                value = Tools.Manager.GetEnumMember(Of SeriesLineWeight)(cmd)
            Else
                Using selectlineweightdialog = New SelectLineWeight
                    selectlineweightdialog.SetSelectedValue(11)

                    If selectlineweightdialog.ShowDialog() = DialogResult.OK Then
                        value = selectlineweightdialog.GetSelectedValue()
                    Else
                        Return
                    End If
                End Using
            End If

            For Each item As AxisInfo In Me.VerticalAxis

                item.Thickness = value
            Next

            For Each item As AxisInfo In Me.HorizontalAxis

                item.Thickness = value
            Next

        End Sub
        ''' <summary>
        ''' Unlike ChangeAllAxisToThickness, an empty or unknown cmd also falls through to the
        ''' dialog, as MorePoint does. Only a concrete weight name is applied to every series
        ''' directly.
        ''' </summary>
        Public Sub ChangeAllSeriesToThickness(cmd As String)
            Dim value As SeriesLineWeight
            Dim result As Integer

            If Not String.IsNullOrEmpty(cmd) Then

                If Tools.Manager.IsEnumMemberName(Of SeriesLineWeight)(cmd) Then
                    value = Tools.Manager.GetEnumMember(Of SeriesLineWeight)(cmd)

                    If Not (value.Equals(SeriesLineWeight.MorePoint)) Then

                        result = Tools.Manager.GetEnumMember(Of SeriesLineWeight)(cmd)

                        For Each item As Series In Me.Series
                            item.Thickness = result
                        Next

                        Return
                    End If
                End If
            End If

            Using selectlineweightdialog = New SelectLineWeight
                selectlineweightdialog.SetSelectedValue(11)

                If selectlineweightdialog.ShowDialog() = DialogResult.OK Then
                    result = selectlineweightdialog.GetSelectedValue()
                    For Each item As Series In Me.Series
                        item.Thickness = result
                    Next

                End If
            End Using
        End Sub
        ''' <summary>
        ''' Changes the thickness of the series.
        ''' </summary>
        ''' <param name="item">The instance of the Series that receiving the thickness value.</param>
        ''' <param name="cmd">The command name which specifies the type of SeriesLineWeight.</param>
        ''' <remarks></remarks>
        Public Sub ChangeSeriesThickness(item As Series, cmd As String)

            ' Same rules for one series: a concrete weight name applies at once, and anything else
            ' opens the dialog preset to 11.
            Dim value As SeriesLineWeight

            If item Is Nothing Then
                Return
            End If

            If Not String.IsNullOrEmpty(cmd) Then

                If Tools.Manager.IsEnumMemberName(Of SeriesLineWeight)(cmd) Then
                    value = Tools.Manager.GetEnumMember(Of SeriesLineWeight)(cmd)

                    If Not (value.Equals(SeriesLineWeight.MorePoint)) Then

                        item.Thickness = Tools.Manager.GetEnumMember(Of SeriesLineWeight)(cmd)
                        Return
                    End If
                End If
            End If

            Using selectlineweightdialog = New SelectLineWeight
                selectlineweightdialog.SetSelectedValue(11)

                If selectlineweightdialog.ShowDialog() = DialogResult.OK Then
                    item.Thickness = selectlineweightdialog.GetSelectedValue()
                End If
            End Using
        End Sub

        Friend Sub ChangeSeriesMaximumCount()
            ChangeSeriesMaximumCount(TryCast(Me.SelectedItem, Series))
        End Sub
        ''' <summary>
        ''' Edits one series' count through a dialog prefilled with its current value. CInt converts
        ''' the typed text, rounding half to even.
        ''' </summary>
        Public Sub ChangeSeriesMaximumCount(item As Series)
            If item Is Nothing Then
                Return
            End If

            Using selectNumberDialog = New SelectNumber()

                selectNumberDialog.TextBoxNumber.Text = item.MaximumCount

                If (selectNumberDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    item.MaximumCount = CInt(selectNumberDialog.TextBoxNumber.Text)
                End If

            End Using
        End Sub
        ''' <summary>
        ''' Edits the default count. On OK the text is assigned to MaximumCount, which raises a
        ''' Series-group change.
        ''' </summary>
        Public Sub ChangeMaximumCount()

            Using selectNumberDialog = New SelectNumber()

                selectNumberDialog.TextBoxNumber.Text = MaximumCount

                If (selectNumberDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    MaximumCount = selectNumberDialog.TextBoxNumber.Text
                End If

            End Using
        End Sub
        Friend Sub ChangeSeriesLineStyle()

            ChangeSeriesLineStyle(TryCast(SelectedItem, Series), "")
        End Sub
        ''' <summary>
        ''' A valid style name is applied to every series. Otherwise a dialog opens preset from the
        ''' first series' style, so that path needs at least one series.
        ''' </summary>
        Public Sub ChangeAllSeriesToLineStyle(cmd As String)
            Dim value As SeriesLineStyle
            Dim item As SelectItem(Of SeriesLineStyle)
            If Not String.IsNullOrEmpty(cmd) AndAlso Tools.Manager.IsEnumMemberName(Of SeriesLineStyle)(cmd) Then
                value = Tools.Manager.GetEnumMember(Of SeriesLineStyle)(cmd)
                For Each curve As Series In Me.Series
                    curve.LineStyle = value
                Next

            Else
                item = New SelectItem(Of SeriesLineStyle)
                Using item
                    item.LoadItems(Me.Series(0).LineStyle, Me, SeriesLineStyle.None)

                    If (item.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        For Each curve As Series In Me.Series
                            curve.LineStyle = item.SelectedItem.Item
                        Next

                    End If
                End Using
            End If

        End Sub
        ''' <summary>
        ''' A valid style name applies directly. Otherwise the dialog starts from the series'
        ''' current style, and cancelling keeps it.
        ''' </summary>
        Public Sub ChangeSeriesLineStyle(item As Series, cmd As String)
            If item Is Nothing Then
                Return
            End If


            If Not String.IsNullOrEmpty(cmd) AndAlso Tools.Manager.IsEnumMemberName(Of SeriesLineStyle)(cmd) Then
                item.LineStyle = Tools.Manager.GetEnumMember(Of SeriesLineStyle)(cmd)
            Else

                Using selectItemDialog = New SelectItem(Of SeriesLineStyle)

                    selectItemDialog.LoadItems(item.LineStyle, Me, SeriesLineStyle.None)

                    If (selectItemDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        item.LineStyle = selectItemDialog.SelectedItem.Item

                    End If
                End Using
            End If
        End Sub

        Friend Sub ChangeSeriesPointPattern()

            ChangeSeriesPointPattern(TryCast(SelectedItem, Series), "")

        End Sub
        ''' <summary>
        ''' A valid SeriesPointPattern name applies directly. Otherwise the dialog starts from the
        ''' current pattern.
        ''' </summary>
        Public Sub ChangeSeriesPointPattern(item As Series, cmd As String)

            If item Is Nothing Then
                Return
            End If

            If Not String.IsNullOrEmpty(cmd) AndAlso Tools.Manager.IsEnumMemberName(Of SeriesPointPattern)(cmd) Then
                item.PointPattern = Tools.Manager.GetEnumMember(Of SeriesPointPattern)(cmd)
            Else
                Using selectItemDialog = New SelectItem(Of SeriesPointPattern)()
                    selectItemDialog.LoadItems(item.PointPattern, Me)

                    If (selectItemDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        item.PointPattern = selectItemDialog.SelectedItem.Item
                    End If

                End Using
            End If
        End Sub
        Public Sub ChangeSeriesDashStyle()

            ChangeSeriesLinePattern(TryCast(SelectedItem, Series), "")
        End Sub
        ''' <summary>
        ''' A SeriesLinePattern member is converted to DashStyle by its numeric value. The dialog
        ''' path works with DashStyle values directly.
        ''' </summary>
        Public Sub ChangeSeriesLinePattern(item As Series, cmd As String)

            If item Is Nothing Then
                Return
            End If

            If Not String.IsNullOrEmpty(cmd) AndAlso Tools.Manager.IsEnumMemberName(Of SeriesLinePattern)(cmd) Then
                item.LinePattern = CType(Tools.Manager.GetEnumMember(Of SeriesLinePattern)(cmd), DashStyle)
            Else

                Using selectItemDialog = New SelectItem(Of DashStyle)


                    selectItemDialog.LoadItems(item.LinePattern, Me, DashStyle.Custom)


                    If (selectItemDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                        item.LinePattern = selectItemDialog.SelectedItem.Item
                    End If
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Series present on both the selected vertical axis and the selected horizontal axis, in
        ''' the vertical axis's order. Both orientations must have a selected axis.
        ''' </summary>
        Private Function GetSelectedSeriesItems() As List(Of Series)
            Dim vItem As AxisInfo = Me.SelectedAxis.GetItemByType(True)
            Dim hItem As AxisInfo = Me.SelectedAxis.GetItemByType(False)

            Dim result As List(Of Series) = New List(Of Series)

            For Each item As Series In vItem.Series
                If hItem.Series.Contains(item) Then
                    result.Add(item)
                End If
            Next
            Return result


        End Function
#End Region
        ''' <summary>
        ''' Escape cancels a drag, the arrow keys and numeric-keypad arrows scroll the selected
        ''' axes, and T opens the invalid-point mode dialog.
        ''' </summary>
        Public Sub KeyDownAction(e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Escape
                    Me.CancelMouseMoveAction()
                Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.NumPad4, Keys.NumPad6, Keys.NumPad2, Keys.NumPad8
                    Me.Scroll(e.KeyCode)

                Case Keys.T
                    Me.ChangeInvalidPointMode()
            End Select

        End Sub
        ''' <summary>
        ''' The dialog is preset to the current mode. On OK the choice is assigned as a
        ''' Drawing-group change.
        ''' </summary>
        Public Sub ChangeInvalidPointMode()

            Using selectItemDialog = New SelectItem(Of InvalidPointMode)

                selectItemDialog.LoadItems(Me.PaintInvalidPointMode, Me)

                If (selectItemDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Me.PaintInvalidPointMode = selectItemDialog.SelectedItem.Item
                End If
            End Using
        End Sub
        ''' <summary>
        ''' Process the request of the multiple selected axis to change the scrollbar's value.
        ''' </summary>
        ''' <param name="e">The KeysEventArg, Keys.down or Keys.Up to decrease or increase the scrollbar's value.</param>
        ''' <remarks>The scrollbar's value decrease or increase per the setting from the Axis's Scroll Low and SmallChange Properties.</remarks>
        Private Sub Scroll(ByVal e As Keys)
            For Each item As AxisInfo In SelectedAxis
                item.Scroll(e)
            Next
        End Sub
        ''' <summary>
        ''' The fill uses the chosen color at alpha 40. The border uses GetGradientColor of black
        ''' and that color at alpha 200.
        ''' </summary>
        Public Sub ChangeMouseMoveRectangleColor()
            Dim value As Color

            If SelectColor(MouseMoveColor, value) Then
                MouseMoveColor = Color.FromArgb(40, value)
                MouseMoveBorderColor = Color.FromArgb(200, Tools.Manager.GetGradientColor(Color.Black, value))

            End If
        End Sub
        Friend Sub ChangeSeriesPointColor()

            ChangeSeriesPointColor(TryCast(SelectedItem, Series), "")
        End Sub
        ''' <summary>
        ''' cmd may name a KnownColor, which is applied directly. Otherwise the color dialog opens,
        ''' and cancelling keeps the current color.
        ''' </summary>
        Public Sub ChangeSeriesPointColor(item As Series, cmd As String)
            Dim value As Color

            If item Is Nothing Then
                Return
            End If

            If Not String.IsNullOrEmpty(cmd) AndAlso Tools.Manager.IsEnumMemberName(Of KnownColor)(cmd) Then
                item.PointColor = Color.FromKnownColor(Tools.Manager.GetEnumMember(Of KnownColor)(cmd))
            Else

                If SelectColor(item.PointColor, value) Then
                    item.PointColor = value
                End If
            End If

        End Sub
        Public Sub ChangeBackColor()
            Dim result As Color

            If SelectColor(BackColor, result) Then
                ChangeBackColor(result)
            End If

        End Sub
        Public Sub ChangeBackColor(color As Color)
            Me.BackColor = color
        End Sub
        Public Sub ChangeBackLineColor()
            Dim result As Color

            If SelectColor(BackLineColor, result) Then
                BackLineColor = result
            End If
        End Sub
        Friend Sub ChangeSeriesColor()
            ChangeSeriesColor(TryCast(SelectedItem, Series), "")
        End Sub

        ''' <summary>
        ''' After the color change the series is selected again, which brings it to the front and
        ''' requests a repaint.
        ''' </summary>
        Public Sub ChangeSeriesColor(value As Series, cmd As String)
            Dim result As Color

            If value Is Nothing Then
                Return
            End If

            If Not String.IsNullOrEmpty(cmd) AndAlso Tools.Manager.IsEnumMemberName(Of KnownColor)(cmd) Then
                value.Color = Color.FromKnownColor(Tools.Manager.GetEnumMember(Of KnownColor)(cmd))
            ElseIf SelectColor(value.Color, result) Then
                value.Color = result
            End If

            Me.SetSelectedSeries(value)
        End Sub
        ''' <summary>
        ''' Renames through a dialog prefilled with the current display name; cancelling keeps the
        ''' old name.
        ''' </summary>
        Public Sub ChangeSeriesName(value As Series)
            If value Is Nothing Then
                Return
            End If

            Using selectNamedialog = New SelectName()

                selectNamedialog.TextBoxName.Text = value.DisplayName

                If (selectNamedialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    value.DisplayName = selectNamedialog.TextBoxName.Text

                End If
            End Using
        End Sub

        Friend Sub ChangeSeriesName()
            ChangeSeriesName(TryCast(SelectedItem, Series))
        End Sub
        ''' <summary>
        ''' Same flow for an axis, editing its BaseDisplayName.
        ''' </summary>
        Public Sub ChangeAxisName(item As AxisInfo)
            If item Is Nothing Then
                Return
            End If

            Using selectNamedialog = New SelectName()

                selectNamedialog.TextBoxName.Text = item.BaseDisplayName

                If (selectNamedialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    item.BaseDisplayName = selectNamedialog.TextBoxName.Text
                End If
            End Using
        End Sub
        Friend Sub ChangeAxisName()
            ChangeAxisName(TryCast(SelectedItem, AxisInfo))
        End Sub
        Public Sub ChangeAxisColor(item As AxisInfo, cmd As String)
            Dim result As Color

            If item Is Nothing Then
                Return
            End If

            If Not String.IsNullOrEmpty(cmd) AndAlso Tools.Manager.IsEnumMemberName(Of KnownColor)(cmd) Then

                item.Color = Color.FromKnownColor(Tools.Manager.GetEnumMember(Of KnownColor)(cmd))
            ElseIf SelectColor(item.Color, result) Then
                item.Color = result
            End If
        End Sub
        Friend Sub ChangeAxisColor()
            ChangeAxisColor(TryCast(Me.SelectedItem, AxisInfo), "")
        End Sub
        ''' <summary>
        ''' Shows a ColorDialog to select a color.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <param name="result"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SelectColor(value As Color, ByRef result As Color) As Boolean

            ' result is written only when the dialog returns OK. On cancel the caller's variable
            ' keeps its value and False is returned.
            Using colorDlg = New ColorDialog()

                colorDlg.Color = value
                colorDlg.FullOpen = True

                If colorDlg.ShowDialog = DialogResult.OK Then

                    result = colorDlg.Color
                    Return True
                End If
            End Using

            Return False
        End Function
        ''' <summary>
        ''' Every axis of both orientations takes the new BackLineColor for its grid lines.
        ''' </summary>
        Private Sub AfterBackLineColorChanged()
            For Each item As VerticalAxisInfo In VerticalAxis
                item.LineColor = BackLineColor
            Next

            For Each item As HorizontalAxisInfo In HorizontalAxis
                item.LineColor = BackLineColor
            Next


        End Sub

        Public Function PreviousViewExists() As Boolean
            Return PreviousViews.Count > 0
        End Function
        Public Function NextViewExists() As Boolean
            Return NextViews.Count > 0
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0}", Me.GetType.Name)
        End Function

        ''' <summary>
        ''' Maps action icons to resource names. Members without a case of their own are looked up
        ''' by their own enum name.
        ''' </summary>
        Private Function GetImageByName(ByVal value As ActionIcon) As Object

            Select Case value
                Case ActionIcon.Color
                    Return GetTrendLogImage("ChangeColor")
                Case ActionIcon.LinePattern
                    Return GetTrendLogImage("LinePatternBig")
                Case ActionIcon.PointPattern
                    Return GetTrendLogImage("PointPatternBig")
                Case ActionIcon.Clear
                    Return GetTrendLogImage("ClearBig")
                Case ActionIcon.NextView
                    Return GetTrendLogImage("NextViewBig")
                Case ActionIcon.PreviousView
                    Return GetTrendLogImage("PreviousViewBig")
                Case ActionIcon.LineWeight
                    Return GetTrendLogImage("LineWeightBig")
                Case ActionIcon.Setpoint
                    Return GetTrendLogImage("SetPointBig")
                Case ActionIcon.ZoomInVertical
                    Return GetTrendLogImage("ZoomInVerticalBig")
                Case ActionIcon.ZoomInHorizontal
                    Return GetTrendLogImage("ZoomInHorizontalBig")
                Case ActionIcon.ZoomOutHorizontal
                    Return GetTrendLogImage("ZoomOutHorizontalBig")
                Case ActionIcon.ZoomOutVertical
                    Return GetTrendLogImage("ZoomOutVerticalBig")
                Case ActionIcon.PidLogo
                    Return GetTrendLogImage("TrendLog")

                Case Else
                    Return GetTrendLogImage(value.ToString)

            End Select

        End Function
        ''' <summary>
        ''' Fetches a named object from the graphics resources under the TrendLogImages category
        ''' through ResourceObjectStore.
        ''' </summary>
        Public Shared Function GetTrendLogImage(name As String) As Object

            Return ResourceObjectStore.GetResourceObject(name, "TrendLogImages", GraphicResource.ResourceManager, True)
        End Function
        Public Function GetIcon(ByVal index As ActionIcon) As Object
            Return GetImageByName(index)
        End Function
        ''' <summary>
        ''' Returns the cached image when the value's text is already a key. Otherwise it builds the
        ''' image according to the value's type and caches it through SaveImage. The key is only
        ''' ToString, so same-named members of different enum types share an entry. Unlisted types
        ''' give Nothing, which is returned but not cached.
        ''' </summary>
        Public Function GetImage(ByVal value As Object) As Object
            Dim result As Object = Nothing

            If _Images.ContainsKey(value.ToString()) Then
                Return _Images.Item(value.ToString())
            End If

            Select Case True

                Case TypeOf value Is SeriesPointPattern
                    result = GetImagePointPattern(CType(Convert.ChangeType(value, value.GetType), SeriesPointPattern))
                Case TypeOf value Is ActionIcon
                    result = GetImageByName(CType(Convert.ChangeType(value, value.GetType), ActionIcon))

                Case TypeOf value Is SeriesLineStyle
                    result = GetImageLineStyle(CType(Convert.ChangeType(value, value.GetType), SeriesLineStyle))
                Case TypeOf value Is SeriesLinePattern
                    result = GetImageLinePattern(CType(Convert.ChangeType(value, value.GetType), SeriesLinePattern))
                Case TypeOf value Is SeriesLineWeight
                    result = GetImageLineWeight(CType(Convert.ChangeType(value, value.GetType), SeriesLineWeight))
                Case TypeOf value Is LiveColorSet
                    result = GetColorImage(value)


            End Select
            Return SaveImage(value.ToString(), result)

        End Function
        ''' <summary>
        ''' Stores the result under key and returns it as a Bitmap; an Icon is converted and then
        ''' disposed. Nothing is not stored. Dictionary.Add throws on a duplicate key, which
        ''' GetImage avoids by checking the cache first.
        ''' </summary>
        Private Function SaveImage(key As String, value As Object) As Object
            Dim result As Bitmap = Nothing

            If value IsNot Nothing Then
                If TypeOf value Is Icon Then
                    result = CType(value, Icon).ToBitmap
                    CType(value, Icon).Dispose()
                Else
                    result = CType(value, Bitmap)

                End If
                _Images.Add(key, result)
            End If

            Return result
        End Function
        ''' <summary>
        ''' AntiTriangle uses the ReverseTriangle resource, None has no image, and every other
        ''' pattern uses its own name.
        ''' </summary>
        Private Function GetImagePointPattern(value As SeriesPointPattern) As Object
            Select Case value
                Case SeriesPointPattern.AntiTriangle
                    Return GetTrendLogImage("ReverseTriangle")
                Case SeriesPointPattern.None
                    Return Nothing
                Case Else
                    Return GetTrendLogImage(value.ToString)

            End Select


        End Function
        ''' <summary>
        ''' Draws a 16 by 16 swatch on a transparent ground. A 12 by 12 square at (2, 2) is filled
        ''' with the set's color, read as a KnownColor from the member's NumericValue attribute. Its
        ''' top and right edges are light gray and its left and bottom edges dark gray. Customize
        ''' has no swatch.
        ''' </summary>
        Private Function GetColorImage(value As LiveColorSet) As Bitmap

            If value = LiveColorSet.Customize Then
                Return Nothing
            End If
            Dim result As Bitmap = New Bitmap(16, 16)
            Dim square As Rectangle = New Rectangle(2, 2, 12, 12)

            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(result)
                Dim color As Color = Color.FromKnownColor(CType(Tools.Manager.GetEnumItemAttribute(value).NumericValue, KnownColor))
                Using brush = New SolidBrush(color)
                    g.Clear(color.Transparent)
                    g.FillRectangle(brush, square)
                    g.DrawLine(Pens.LightGray, New Point(square.X, square.Y), New Point(square.X + square.Width, square.Y))
                    g.DrawLine(Pens.LightGray, New Point(square.X + square.Width, square.Y), New Point(square.X + square.Width, square.Y + square.Height))

                    g.DrawLine(Pens.DarkGray, New Point(square.X, square.Y), New Point(square.X, square.Y + square.Height))
                    g.DrawLine(Pens.DarkGray, New Point(square.X, square.Y + square.Height), New Point(square.X + square.Width, square.Y + square.Height))

                End Using

            End Using

            Return result

        End Function
        ''' <summary>
        ''' Step uses the LineStep resource, None has no image, and other styles use their own name.
        ''' </summary>
        Private Function GetImageLineStyle(value As SeriesLineStyle) As Object
            Select Case value
                Case SeriesLineStyle.Step
                    Return GetTrendLogImage("LineStep")
                Case SeriesLineStyle.None
                    Return Nothing
                Case Else
                    Return GetTrendLogImage(value.ToString)

            End Select

        End Function
        Private Function GetImageLinePattern(value As SeriesLinePattern) As Object
            Return GetTrendLogImage(value.ToString)
        End Function
        ''' <summary>
        ''' Each listed weight maps to a fixed resource name. Weights not listed, MorePoint among
        ''' them, yield Nothing.
        ''' </summary>
        Private Function GetImageLineWeight(value As SeriesLineWeight) As Object
            Select Case value
                Case SeriesLineWeight.Dot75Point
                    Return GetTrendLogImage("Dot25Point")
                Case SeriesLineWeight.OneDot50Point
                    Return GetTrendLogImage("Dot50Point")
                Case SeriesLineWeight.TwoDot25Point
                    Return GetTrendLogImage("Dot75Point")
                Case SeriesLineWeight.ThreePoint
                    Return GetTrendLogImage("OnePoint")
                Case SeriesLineWeight.FourDot50Point
                    Return GetTrendLogImage("TwoPoint")
                Case SeriesLineWeight.FiveDot25Point
                    Return GetTrendLogImage("ThreePoint")
                Case SeriesLineWeight.ThreeDot75Point
                    Return GetTrendLogImage("OneDot5Point")
                Case SeriesLineWeight.SixDot75Point
                    Return GetTrendLogImage("FivePoint")
                Case SeriesLineWeight.SixPoint
                    Return GetTrendLogImage("FourPoint")
                Case SeriesLineWeight.SevenDot50Point
                    Return GetTrendLogImage("SixPoint")

            End Select
            Return Nothing
        End Function
#Region "Export & Import Procedure"
        ''' <summary>
        ''' The chart holds no data source: the owning window reloads on the ActionRequest event.
        ''' </summary>
        Public Sub ReloadData()
            RaiseEvent ActionRequest(Me, New ActionResquestArgs(BackgroundOperation.ReloadData))
        End Sub
        ''' <summary>
        ''' Empties every series and resets the view, which undoes all stacked view commands.
        ''' </summary>
        Public Sub ClearData()

            For Each item As Series In Series
                item.Clear()
            Next

            Me.InitialView()

        End Sub
        Friend Sub ClearSeriesData()

            ClearSeriesData(TryCast(SelectedItem, Series))
        End Sub
        ''' <summary>
        ''' Empties one series without resetting the view, unlike ClearData.
        ''' </summary>
        Public Sub ClearSeriesData(value As Series)
            If value Is Nothing Then
                Return
            End If

            value.Clear()


        End Sub
        Public Sub ChangeSeriesVisibility()

            Me.ChangeSeriesVisibility(TryCast(SelectedItem, Series))
        End Sub
        ''' <summary>
        ''' Toggles visibility. A series just shown becomes the selection. Hiding the selected
        ''' series moves the selection to the first visible series, or leaves it as it is when none
        ''' is visible.
        ''' </summary>
        Public Sub ChangeSeriesVisibility(value As Series)
            If value Is Nothing Then
                Return
            End If
            value.Visible = Not value.Visible
            If value.Visible Then
                Me.SetSelectedSeries(value)
            ElseIf Me.SelectedItem Is value Then
                For Each item In Me.Series
                    If item.Visible Then

                        Me.SetSelectedSeries(item)

                        Return

                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes a CSV with two columns per series, separated by the culture's list separator. The
        ''' first row puts each series name in the second column of its pair. The second row holds
        ''' the horizontal axis name and the vertical axis display name. Each data row holds X and
        ''' Y. Rows run to the longest series; for example, series of 3 and 1 points give 3 data
        ''' rows, the last two with the second series' cells empty.
        ''' </summary>
        Public Sub ExportData()

            Using sfd = New SaveFileDialog
                sfd.OverwritePrompt = True
                sfd.InitialDirectory = Me.DocumentFolder
                sfd.Title = "Save File As"
                sfd.Filter = "Csv Files (*.csv)|*.csv"

                If sfd.ShowDialog = DialogResult.OK Then
                    Dim sb = New StringBuilder

                    Dim maximumCount As Integer = GetMaximumCount()

                    For Each curve As Series In Me.Series
                        sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                        sb.Append(curve.Name)
                        sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)

                    Next

                    sb.Append(Environment.NewLine)

                    For Each curve As Series In Me.Series
                        sb.Append(curve.HorizontalAxis.BaseDisplayName)
                        sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                        sb.Append(curve.VerticalAxis.DisplayName)
                        sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                    Next

                    sb.Append(Environment.NewLine)

                    For i As Integer = 0 To maximumCount - 1
                        For Each series As Series In Me.Series
                            ' A series shorter than the current row contributes two empty cells so
                            ' that the later columns stay aligned.
                            If i >= series.Count Then
                                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                            Else
                                Dim point As LogPoint = series.Item(i)
                                ' X is written through the horizontal axis's GetValueFullName, and
                                ' Y as the value's own text.
                                sb.Append(series.HorizontalAxis.GetValueFullName(point.X))
                                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                                sb.Append(point.Y)

                                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                            End If
                        Next

                        sb.Append(Environment.NewLine)

                    Next
                    Try
                        ' Trim removes the final line break and any surrounding whitespace. Write
                        ' errors are logged and not shown.
                        IO.File.WriteAllText(sfd.FileName, sb.ToString.Trim)
                    Catch ex As Exception
                        ErrorManager.LogError(ex)
                    End Try

                End If
            End Using

        End Sub

        ''' <summary>
        ''' Writes the current configuration to the chosen XML file and passes GroupName along.
        ''' </summary>
        Public Sub ExportConfig()

            Using sfd = New SaveFileDialog
                sfd.OverwritePrompt = True
                sfd.InitialDirectory = DocumentFolder
                sfd.Title = "Save File As"
                sfd.Filter = "Xml Files (*.xml)|*.xml"

                If sfd.ShowDialog = DialogResult.OK Then
                    Dim config = New TrendLogConfig(Me)
                    config.SaveXml(sfd.FileName, Me.GroupName)

                End If

            End Using

        End Sub
        ''' <summary>
        ''' Offers up to three attempts. After a file that fails to load, an error message is shown
        ''' and the dialog opens again. A successful load or a cancelled dialog ends the loop.
        ''' </summary>
        Public Sub ImportConfig()
            Dim counter As Integer = 0
            Dim retry As Boolean = True

            While counter < 3 AndAlso retry <> False
                retry = False
                Using ofd = New OpenFileDialog
                    ofd.CheckFileExists = True
                    ofd.InitialDirectory = DocumentFolder
                    ofd.Title = "Open File As"
                    ofd.Filter = "Xml Files (*.xml)|*.xml"

                    If ofd.ShowDialog = DialogResult.OK Then
                        Try
                            Dim config = New TrendLogConfig(ofd.FileName, Me)
                            config.LoadTo(Me)

                        Catch ex As Exception
                            MessageBox.Show(String.Format("The file '{0}' is not valid configuration file.", ofd.FileName), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            retry = True
                        End Try


                    End If
                End Using
                counter += 1

            End While

        End Sub
        ''' <summary>
        ''' Length of the longest series, or 0 with no series; it sets the number of data rows in
        ''' ExportData.
        ''' </summary>
        Private Function GetMaximumCount() As Integer

            Dim result As Integer = 0

            For Each curve As Series In Me.Series
                result = Math.Max(curve.Count, result)
            Next

            Return result
        End Function

#End Region
#Region "ZoomIn/Out Procedure"

        ''' <summary>
        ''' Records a zoom command over all vertical axes, naming the opposite action as its undo
        ''' step. The three methods below follow the same pattern.
        ''' </summary>
        Public Sub ZoomInAllVerticalAxis()

            Me.ExecuteAxisAction(Of VerticalAxisInfo)(Me.VerticalAxis, "ZoomIn", "ZoomOut")

        End Sub
        Public Sub ZoomOutAllVerticalAxis()

            Me.ExecuteAxisAction(Of VerticalAxisInfo)(Me.VerticalAxis, "ZoomOut", "ZoomIn")

        End Sub

        Public Sub ZoomInAllHorizontalAxis()

            Me.ExecuteAxisAction(Of HorizontalAxisInfo)(Me.HorizontalAxis, "ZoomIn", "ZoomOut")

        End Sub
        Public Sub ZoomOutAllHorizontalAxis()

            Me.ExecuteAxisAction(Of HorizontalAxisInfo)(Me.HorizontalAxis, "ZoomOut", "ZoomIn")

        End Sub

#End Region
        ''' <summary>
        ''' Every new BackColor gets a fresh brush. Only the named colors White and Black change the
        ''' theme. White sets grid lines from GetGradientColor with black at 0.15, axes from dark
        ''' gray and black at 0.6, and series colors by index with the flag False. Black uses white
        ''' at 0.1 for the grid, green and black at 0.2 for the axes, and the flag True. A color
        ''' built from ARGB values has a hex Name and is not re-themed.
        ''' </summary>
        Private Sub SetBackgroundColor()
            Dim counter As Integer = 0

            Tools.Manager.Dispose(Me.BackColorBrush)
            Me.BackColorBrush = New SolidBrush(BackColor)
            Select Case BackColor.Name

                Case "White"
                    BackLineColor = Tools.Manager.GetGradientColor(BackColor, Color.Black, 0.15)
                    SetAxisColor(Tools.Manager.GetGradientColor(Color.DarkGray, Color.Black, 0.6))
                    If Series Is Nothing Then
                        Return
                    End If
                    For Each item As Series In Series
                        item.Color = TrendLogConfig.GetDefaultSeriesColor(counter, False, item.Color)
                        counter += 1
                    Next

                Case "Black"
                    BackLineColor = Tools.Manager.GetGradientColor(BackColor, Color.White, 0.1)
                    SetAxisColor(Tools.Manager.GetGradientColor(Color.Green, Color.Black, 0.2))
                    If Series Is Nothing Then
                        Return
                    End If
                    For Each item As Series In Series
                        item.Color = TrendLogConfig.GetDefaultSeriesColor(counter, True, item.Color)
                        counter += 1
                    Next
            End Select

        End Sub
        ''' <summary>
        ''' Gives every axis of both orientations the same color.
        ''' </summary>
        Private Sub SetAxisColor(baseColor As Color)
            For Each item As AxisInfo In VerticalAxis
                item.Color = baseColor
            Next

            For Each item As AxisInfo In Me.HorizontalAxis
                item.Color = baseColor
            Next
        End Sub
        Public Sub AlignAxisByValue()
            Me.AlignAxisByValue(TryCast(SelectedItem, AxisInfo))
        End Sub
        ''' <summary>
        ''' For an axis in a known group, records an AxisGroupCommand built from the group, the
        ''' axis's source location and its scrollbar value. The command is stacked, the redo list
        ''' cleared, and the command run. Axes without a group name, or whose group is not in
        ''' AxisGroups, are ignored.
        ''' </summary>
        Public Sub AlignAxisByValue(value As AxisInfo)
            If value Is Nothing Then
                Return
            End If

            If String.IsNullOrEmpty(value.GroupName) OrElse Not Me.AxisGroups.ContainsKey(value.GroupName) Then
                Return
            End If

            Dim command As AxisGroupCommand = New AxisGroupCommand(Me, AxisGroups(value.GroupName), value.MappingInfo.SourceLocation, value.ScrollBar.Value)
            PreviousViews.Add(command)
            NextViews.Clear()
            command.Do()

        End Sub
        ''' <summary>
        ''' Built on first access from the axes present at that moment, then returned as it is.
        ''' </summary>
        Public ReadOnly Property AxisGroups As Dictionary(Of String, List(Of AxisInfo))
            Get
                If m_AxisGroups Is Nothing Then
                    InitilizeAxisGroups()
                End If

                Return m_AxisGroups
            End Get
        End Property

        ''' <summary>
        ''' Files every vertical axis, then every horizontal axis, with a non-empty GroupName under
        ''' that name, so vertical and horizontal axes sharing a name end up in one list. The field
        ''' is assigned before the loop, so the AxisGroups reads inside do not recurse.
        ''' </summary>
        Private Sub InitilizeAxisGroups()
            If m_AxisGroups IsNot Nothing Then Return

            m_AxisGroups = New Dictionary(Of String, List(Of AxisInfo))

            For Each axis In GetAxisInfos(AxisList.Vertical Or AxisList.Horizontal)

                If String.IsNullOrEmpty(axis.GroupName) Then
                    Continue For
                End If

                If Not AxisGroups.ContainsKey(axis.GroupName) Then
                    AxisGroups.Add(axis.GroupName, New List(Of AxisInfo))
                End If

                Dim group = AxisGroups(axis.GroupName)
                group.Add(axis)
            Next


        End Sub

        ''' <summary>
        ''' Sends moved axis to the method to align multiple moved axis and trigger its events to movie together
        ''' </summary>
        ''' <param name="axis">Most current moved axis</param>
        ''' <remarks></remarks>
        Friend Sub AxisMoved(axis As AxisInfo)
            ' When alignment applies, every other axis in the moved axis's group takes its
            ' scrollbar value. For example, moving one axis to 30 sets 30 on each of the others.
            If Not IsActionAlignEnabled(axis) Then Exit Sub

            For Each obj As AxisInfo In AxisGroups(axis.GroupName)
                If obj Is axis Then
                    Continue For
                End If

                ' Update the axis value as the same value with other grouped axis
                obj.ScrollBar.Value = axis.ScrollBar.Value
            Next
        End Sub

        ''' <summary>
        ''' Judges if axis group is enabled or disenabled
        ''' </summary>
        ''' <param name="axis">Compared moved axis</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsActionAlignEnabled(axis As AxisInfo) As Boolean
            ' False for Nothing, an ungrouped axis or an unknown group. Otherwise vertical axes
            ' need AutoAlignAxis, and horizontal ones need AutoAlignAxis or
            ' HorizontalGroupActionAlwaysOn.
            If axis Is Nothing OrElse (String.IsNullOrEmpty(axis.GroupName)) OrElse (Not AxisGroups.ContainsKey(axis.GroupName)) Then Return False

            If axis.IsVertical Then
                Return AutoAlignAxis
            Else
                Return (AutoAlignAxis Or HorizontalGroupActionAlwaysOn)
            End If
        End Function

        ''' <summary>
        ''' Judges if there are more than one axis in one group to be align
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsAxisGroupEnabled() As Boolean

            ' False with no groups at all. When HorizontalGroupActionAlwaysOn is off, any group is
            ' enough. When it is on, the result is True only if some non-empty group starts with a
            ' vertical axis.
            If AxisGroups.Count <= 0 Then Return False

            If Not HorizontalGroupActionAlwaysOn Then Return True

            For Each group As List(Of AxisInfo) In AxisGroups.Values
                If group.Count <= 0 OrElse Not group(0).IsVertical Then Continue For

                Return True
            Next

            Return False

        End Function
        ''' <summary>
        ''' Each selected axis spreads its scrollbar value to its group, subject to
        ''' IsActionAlignEnabled.
        ''' </summary>
        Private Sub UpdateAxisByAligning()

            For Each item As AxisInfo In SelectedAxis
                AxisMoved(item)
            Next

        End Sub


        Public Function IsDataLengthBigerThanScreen() As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Only vertical axes that carry at least one series adjust their display location.
        ''' </summary>
        Public Sub AdjustDisplayLocation()
            For Each axis As VerticalAxisInfo In VerticalAxis
                If axis.Series.Count > 0 Then
                    axis.AdjustDisplayLocation()
                End If
            Next

        End Sub
        ''' <summary>
        ''' Runs on a thread-pool thread. It clears the invalid-command flag and stops the timer,
        ''' which AutoReset False would also do after one firing.
        ''' </summary>
        Private Sub TimersTimerElapsedHandler(sender As Object, e As ElapsedEventArgs)

            m_InvalidCommand = False
            PaintTimer.Stop()
        End Sub
    End Class
End Namespace
