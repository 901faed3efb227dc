Imports Braretix.Gpl.Graphics.Edit
Imports NLog
Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>Overview of the thumb box which always redraws the graphic editor</summary>
Partial Public Class ThumbnailBox

    ''' <summary>
    ''' The editor's own manager is held alongside a clone used only for drawing the overview; both
    ''' are set together in SetGraphEditor and are Nothing before it.
    ''' </summary>
    Private WithEvents m_GraphEdit As GraphEdit
    Private WithEvents m_Manager As GlobalManager
    Private WithEvents m_EditorManager As GlobalManager
    Private WithEvents m_ColorManager As Colors.ColorManager
    Private WithEvents m_FormatManager As Formats.FormatManager

    Private m_TimerCount As Long = 0
    Private m_CurrentPoint As Point
    Private m_PointMouseDown As Point
    Private m_IsMoveEditor As Boolean = False
    Private m_ThumbBackColor As Color = System.Drawing.Color.White
    Private m_EditorRegionColor As Color = System.Drawing.Color.FromArgb(50, 0, 0, 255)
    Private m_StartPoint As PointF
    Private m_Image As Bitmap
    Private Const DefaultWidth As Integer = 110

    Protected Property Logger As Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Edit)

    ''' <summary>
    ''' Last mouse position seen, so MouseMove events that report the same point are ignored.
    ''' </summary>
    Private m_CurrentMousePosition As Point = Point.Empty

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>Gets or sets image</summary>
    ''' <value>The image with the thumb image box as background region.</value>
    ''' <remarks>You can see the image of graphic editor. You can change the rigeon position by moving the mouse where you want to displace an editor region</remarks>
    <Browsable(False),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Image As Bitmap
        Get
            Return Me.m_Image
        End Get

        Set(ByVal value As Bitmap)
            ' Only stores the bitmap; no redraw is triggered here.
            Me.m_Image = value
        End Set
    End Property

    ''' <summary>Sets or gets color from background thumbnail</summary>
    ''' <value>The color.</value>
    <Category("Braretix"), Description("The thumbnail background color")>
    Public Property ThumbnailBackColor As Color
        Get
            Return Me.m_ThumbBackColor
        End Get
        Set(value As Color)
            Me.m_ThumbBackColor = value
            ' Before SetGraphEditor both managers are Nothing, so only the field is kept;
            ' SetGraphEditor applies it later.
            If (Me.m_Manager IsNot Nothing) Then
                Me.m_Manager.ColorManager.Color(Enums.Colors.ThumbnailBack) = value
            End If

            ' The colour is written to both managers; setting only one would leave the overview
            ' and the editor with different values.
            If (Me.m_EditorManager IsNot Nothing) Then
                Me.m_EditorManager.ColorManager.Color(Enums.Colors.ThumbnailBack) = value
            End If
        End Set
    End Property

    ''' <summary>Sets or gets the editor region color</summary>
    ''' <value>The color.</value>
    <Category("Braretix"), Description("The thumbnail editor region color")>
    Public Property EditorRegionColor As Color
        Get
            Return Me.m_EditorRegionColor
        End Get
        Set(value As Color)
            Me.m_EditorRegionColor = value
            If (Me.m_Manager IsNot Nothing) Then
                Me.m_Manager.ColorManager.Color(Enums.Colors.ThumbnailFore) = value
            End If

            If (Me.m_EditorManager IsNot Nothing) Then
                Me.m_EditorManager.ColorManager.Color(Enums.Colors.ThumbnailFore) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The designer writes this property only when it differs from White, the field's initial
    ''' value.
    ''' </summary>
    Public Function ShouldSerializeThumbnailBackColor() As Boolean
        Return Not (Me.m_ThumbBackColor.Equals(System.Drawing.Color.White))
    End Function

    Public Sub ResetThumbnailBackColor()
        Me.m_ThumbBackColor = System.Drawing.Color.White
    End Sub

    Public Function ShouldSerializeEditorRegionColor() As Boolean
        Return Not (Me.m_EditorRegionColor.Equals(System.Drawing.Color.FromArgb(50, 0, 0, 255)))
    End Function

    Public Sub ResetEditorRegionColor()
        Me.m_EditorRegionColor = System.Drawing.Color.FromArgb(50, 0, 0, 255)
    End Sub

    ''' <summary>In case of of <c>GraphEdit</c> replacement, new thumbnail values must be set.</summary>
    ''' <param name="value">The new <c>GraphEdit</c> value</param>
    <Browsable(False),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Sub SetGraphEditor(value As GraphEdit)
        ' value must not be Nothing; its GlobalManager is read at once.
        Me.m_GraphEdit = value
        Me.m_EditorManager = value.GlobalManager
        Me.m_EditorManager.ThumbnailBox = Me
        ' The overview draws with a clone set to thumbnail mode, so its page size and Percent can
        ' differ from the editor's.
        If (Me.m_Manager IsNot Nothing) Then
            Me.m_Manager.Dispose()
        End If
        Me.m_Manager = value.GlobalManager.Clone
        Me.m_Manager.ThumnailMode = True
        ' A customised RegionColor overrides the current colour; the current colour is the
        ' fallback.
        Me.m_EditorRegionColor = Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "RegionColor", Me.m_EditorRegionColor)
        Me.m_Manager.ColorManager.Color(Enums.Colors.ThumbnailBack) = Me.m_ThumbBackColor
        Me.m_Manager.ColorManager.Color(Enums.Colors.ThumbnailFore) = Me.m_EditorRegionColor
        Me.m_EditorManager.ColorManager.Color(Enums.Colors.ThumbnailBack) = Me.m_ThumbBackColor
        Me.m_EditorManager.ColorManager.Color(Enums.Colors.ThumbnailFore) = Me.m_EditorRegionColor
        Me.m_EditorManager.Thumbnail = Me
        Me.m_Manager.Thumbnail = Me
        ' Detaches the clone from the editor control.
        Me.m_Manager.GraphicEditor = Nothing
        ' Must run last: it needs both managers set.
        ResizePage()
    End Sub

    ''' <summary>Changes the ratio between page in zoom and page out of zoom to insere complete image in thumbnail.</summary>
    ''' <remarks>It is necessary to compare the page size of the editor and the thumbnail. The Thumnailbox is always larger than the Editor and you must small more than image editor.</remarks>
    Private Sub ResizePage()
        ' If the page sizes already match, nothing is resized or redrawn.
        If (Me.m_Manager IsNot Nothing AndAlso Me.m_EditorManager IsNot Nothing AndAlso _
            Me.m_Manager.Size(Enums.Sizes.Page) <> Me.m_EditorManager.Size(Enums.Sizes.Page)) Then
            Me.m_Manager.Size(Enums.Sizes.Page) = Me.m_EditorManager.Size(Enums.Sizes.Page)
            ' Percent is recomputed only after the page size has been copied, then the height is
            ' adjusted and the image redrawn, in that order.
            Me.m_Manager.Percent = Me.m_Manager.GetThumbnailPercent()
            ResizeMe()
            OnRedrawImage(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Forwards a property change to PropertyChanged listeners.
    ''' </summary>
    Friend Sub MoveSize(e As Model.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Private Sub ResizeMe()
        If Me.m_Manager IsNot Nothing Then
            ' Required height is the thumbnail height plus 2 for the 1-pixel padding on each side.
            ' Example: thumbnail 120, control 100, difference 22, new height 122.
            Dim widthDiff As Single = m_Manager.GetThumbnailHeight() + 2 - Me.Height()

            If Math.Abs(widthDiff) <> 0.0F Then
                ' A non-positive result leaves the height unchanged, but Bounds is still raised.
                If (widthDiff + Me.Height()) > 0 Then
                    Me.Height = widthDiff + Me.Height()
                End If
                RaiseEvent PropertyChanged(Me, New Model.PropertyChangedEventArgs(Me, "Bounds"))
            End If
        End If
    End Sub

    ''' <summary>Refreshes thumbnail</summary>
    ''' <remarks>Refresh the thumbnail image. it can be drawn by grapic editor event or move to editror region.</remarks>
    Private Sub m_EditorManager_ImageRedrawn(sender As Object, e As Edit.Events.RedrawEventArgs) Handles m_EditorManager.ImageRedrawn
        ' While dragging, editor redraw events are ignored; the drag handlers draw the overview
        ' themselves.
        If Not Me.m_IsMoveEditor Then
            If Logger.IsDebugEnabled Then
                Logger.Debug("Redrawing Thumbnail image event received from graphic editor {0}.", Me.m_EditorManager.Index)
            End If
            OnRedrawImage(e)
        End If
    End Sub

    ''' <summary>Refreshes thumbnail</summary>
    ''' <param name="e">Event argument witch is in RedrawEventArgs class</param>
    ''' <remarks>Refresh the thumbnail image with manual call.</remarks>
    Private Sub OnRedrawImage(e As Edit.Events.RedrawEventArgs)
        ' e is not used; the editor's current Percent is used and no Graphics is passed.
        Me.m_EditorManager.ImageManager.DrawThumbnail(Me.m_Manager, m_EditorManager.Percent(), Nothing)
    End Sub

    ''' <summary>Behavior to Mouse down event</summary>
    ''' <param name="sender">The object source of event</param>
    ''' <param name="e">The <c>MouseEventArg</c> MouseEventArgs</param>
    ''' <remarks>It starts the move of editor region to change it place.</remarks>
    Private Sub ThumbnailBox_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PanelImage.MouseDown
        ' To check if is the button left that is pressed, and change of state m_IsMoveEditor
        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
            Me.m_PointMouseDown = New Point(e.X, e.Y)
            Me.m_CurrentMousePosition = Me.m_PointMouseDown
            ' Centring runs first so the offset below is taken from the new scroll position.
            CenterEditorByPoint(e)
            ' To get the point to move without get the point from mouse point
            Me.m_StartPoint = Me.m_Manager.PointManager.GetPointF(Me.m_EditorManager.PointManager.GetPointF(Me.m_EditorManager.PointManager.GetScrollPoint, Enums.PointConvertMode.FromZoom), Enums.PointConvertMode.ToZoom) - Me.m_PointMouseDown
            ' Set last, after the offset exists, because MouseMove reads both.
            Me.m_IsMoveEditor = True
        End If
    End Sub

    ''' <summary>Behavior to Mouse move event</summary>
    ''' <param name="sender">The object source of event</param>
    ''' <param name="e">The <c>MouseEventArg</c> MouseEventArgs</param>
    ''' <remarks>It moves the editor region to change it place.</remarks>
    Private Sub ThumbnailBox_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PanelImage.MouseMove
        ' Windows Forms can raise MouseMove without the pointer moving; those events are skipped.
        If m_CurrentMousePosition.X <> e.X OrElse e.Y <> m_CurrentMousePosition.Y Then
            m_CurrentMousePosition.X = e.X
            m_CurrentMousePosition.Y = e.Y

            If (m_IsMoveEditor) Then
                ' changing of position of editor region
                Me.m_EditorManager.PointManager.MoveScrollbarTo(Point.Round(Me.m_Manager.PointManager.GetPointF(GetEditorLocation(e, Me.m_EditorManager.ImageManager.EditorSize), Enums.PointConvertMode.FromZoom)))

                ' Redrawn here because ImageRedrawn is ignored while m_IsMoveEditor is True.
                Me.m_EditorManager.ImageManager.DrawThumbnail(Me.m_Manager, Me.m_EditorManager.Percent, Nothing)
            End If
        End If
    End Sub

    ''' <summary>Gets relative editor location</summary>
    ''' <param name="e">The <c>MouseEventArg</c> MouseEventArgs</param>
    ''' <param name="editorSize">The current <c>Size</c> object</param>
    ''' <returns>A new <c>Point</c> return</returns>
    ''' <remarks>Finds the location of the current line</remarks>
    Private Function GetEditorLocation(e As MouseEventArgs, editorSize As Size) As PointF
        ' Mouse point plus the offset taken at mouse down keeps the frame at the same place under
        ' the cursor.
        Return New PointF(e.X + m_StartPoint.X, e.Y + m_StartPoint.Y)
    End Function

    ''' <summary>Behavior to Mouse up event</summary>
    ''' <param name="sender">The object source of event</param>
    ''' <param name="e">The <c>MouseEventArg</c> MouseEventArgs</param>
    ''' <remarks>It ends the move of the editor region image</remarks>
    Private Sub ThumbnailBox_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PanelImage.MouseUp
        If (m_IsMoveEditor) Then
            ' To check if we try to displce a region of editor or if it just click on thumb 
            If (Math.Abs(e.X - Me.m_PointMouseDown.X) + Math.Abs(e.Y - Me.m_PointMouseDown.Y) < 3) Then
                ' it's click on thumb
                CenterEditorByPoint(e)
            Else
                ' it's a move of editor region
                Me.m_EditorManager.PointManager.MoveScrollbarTo(Point.Round(Me.m_Manager.PointManager.GetPointF(GetEditorLocation(e, Me.m_EditorManager.ImageManager.EditorSize), Enums.PointConvertMode.FromZoom)))
                If Logger.IsDebugEnabled Then
                    Logger.Debug("Redraws Thumbnail image by MouseUp event from graphic editor {0}.", Me.m_EditorManager.Index)
                End If
                ' An explicit redraw is needed because editor redraws were ignored during the
                ' drag.
                OnRedrawImage(Nothing)
            End If
            ' Cleared on every left-button release so editor redraw events update the overview
            ' again.
            Me.m_IsMoveEditor = False
        End If
    End Sub

    ''' <summary>
    ''' Called from Dispose. Each field is set to Nothing after release, so a second call does
    ''' nothing more.
    ''' </summary>
    Friend Sub CleanUp()
        Me.m_GraphEdit = Nothing
        If (Me.m_Manager IsNot Nothing) Then
            Me.m_Manager.Dispose()
            Me.m_Manager = Nothing
        End If
        If (Me.m_EditorManager IsNot Nothing) Then
            Me.m_EditorManager = Nothing
        End If
        If (Me.m_ColorManager IsNot Nothing) Then
            Me.m_ColorManager.Dispose()
            Me.m_ColorManager = Nothing
        End If
        If (Me.m_FormatManager IsNot Nothing) Then
            Me.m_FormatManager.Dispose()
            Me.m_FormatManager = Nothing
        End If
    End Sub

    ''' <summary>Gets current page point of mouse point</summary>
    ''' <param name="e">The <c>MouseEventArg</c> MouseEventArgs</param>
    ''' <returns>The current <c>Point</c> point of thumbnail image</returns>
    ''' <remarks>The point of window displacing the point in the page in reality.</remarks>
    Private Function GetPagePointFromWindowPoint(e As MouseEventArgs) As Point
        ' Mouse point converted out of thumbnail zoom, then made relative to where the page sits
        ' in the thumbnail.
        Return Me.m_Manager.PointManager.GetPoint(e.X, e.Y, Enums.PointConvertMode.FromZoom) - Me.m_EditorManager.ImageManager.GetThumbnailPageLocation()
    End Function

    ''' <summary>Centers the editor region of the thumbnail at a given point.</summary>
    ''' <param name="e">The <c>MouseEventArg</c> MouseEventArgs</param>
    ''' <remarks>Put the editor region in function of SnapSize If the window best part snape size</remarks>
    Private Sub CenterEditorByPoint(e As MouseEventArgs)
        ' moving the editor region to get mouse point on center of editor region 
        Dim screenPoint As Point = Me.m_EditorManager.PointManager.GetPoint(GetPagePointFromWindowPoint(e) + Me.m_EditorManager.PointManager(Enums.Locations.Page), Enums.PointConvertMode.ToZoom)
        ' editorSize is the visible work area, the size of the frame.
        Dim editorSize As Size = Me.m_EditorManager.PointManager.GetWorkRectangleSize()
        Dim thumbSize As New Size(Me.m_EditorManager.PointManager.Size(Enums.Sizes.WorkSpace).Width() * Me.m_EditorManager.Percent(), Me.m_EditorManager.PointManager.Size(Enums.Sizes.WorkSpace).Height() * Me.m_EditorManager.Percent())
        ' Top-left of the frame so the clicked point is its centre. Example: point (400,300), size
        ' (201,100) gives (300,250); 201 / 2 is 100.5, which rounds to even, giving 100.
        Dim position As Point = screenPoint - New Point(editorSize.Width() / 2, editorSize.Height() / 2)

        ' The frame and the scaled workspace go to GetNearestPlaceInRegion; its result, converted
        ' FromZoom and rounded, becomes the scroll position.
        Me.m_EditorManager.PointManager.MoveScrollbarTo(Point.Round(Me.m_EditorManager.PointManager.GetPointF(Formats.PointManager.GetNearestPlaceInRegion(New Rectangle(position, editorSize), New Rectangle(Point.Empty, thumbSize)), Enums.PointConvertMode.FromZoom)))
        ' The editor's visible window is refreshed so it shows the new scroll position.
        Me.m_EditorManager.Refresh(Me.m_EditorManager.PointManager.GetLogicWindowRectangle, Nothing)
    End Sub

    ''' <summary>Sends events information.</summary>
    ''' <param name="sender">The object source of event</param>
    ''' <param name="e">The <c>PropertyChangedEventArgs</c> object</param>
    Private Sub m_EditorManager_PropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles m_EditorManager.PropertyChanged
        Select Case e.PropertyName
            ' Only a page change resizes the overview; other names are ignored.
            Case "Page"
                ResizePage()
        End Select
    End Sub

    ''' <summary>Occurs when the control is redrawn.</summary>
    ''' <param name="sender">The object source of event</param>
    ''' <param name="e">The <c>PaintEventArgs</c> object returns to <c>Paint</c> event</param>
    Private Sub ThumbnailBox_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles PanelImage.Paint
        ' Nothing is drawn until both managers are set.
        If (Me.m_Manager Is Nothing OrElse Me.m_EditorManager Is Nothing) Then
            Return
        End If
        Me.m_Manager.PageLoaded = True
        Me.m_EditorManager.ImageManager.DrawThumbnail(Me.m_Manager, Me.m_EditorManager.Percent, e.Graphics)
    End Sub

    ''' <summary>Drwas thumbnail.</summary>
    Private Sub m_GraphEdit_PropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles m_GraphEdit.PropertyChanged
        Select Case e.PropertyName
            Case "ThumbnailBounds"
                ' changing size of thumbnail form and redraw image
                Me.Size = CType(e.NewValue, Size) + New Size(2, 2) ' 2 is border size
                OnRedrawImage(Nothing)
        End Select
    End Sub

    ''' <summary>Determines it if the control is visible or not ?</summary>
    ''' <param name="sender">The object source of event</param>
    ''' <param name="e">The <c>PaintEventArgs</c> object returns to <c>VisibleChanged</c> event</param>
    Private Sub ThumbnailBox_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' Redraws only once attached, since OnRedrawImage uses both managers.
        If Me.Visible AndAlso Me.m_Manager IsNot Nothing Then
            OnRedrawImage(Nothing)
        End If
    End Sub

#Region " Property changed notifications "

    ''' <summary>
    ''' Raised with "Bounds" when the height changes, and for changes passed through MoveSize.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As Model.PropertyChangedEventArgs)

#End Region

End Class
