' Builds three context menus for a trend-log view (axis, series and background) from the members
' of three operation enums, and routes each item's click to the owning TrendLogManager. Every item
' is named after its enum member, and each click handler matches that name to pick the Owner call
' to make. Before a strip is shown, InitializeMenu syncs its checks, enabled states and visibility
' with Owner's current state for the selected series or axis. The m_Manual flag is set for the
' whole of that sync, and the click handlers do nothing while it is set. Dispose disposes every
' item and then the three strips.
Namespace Graphics.TrendLog
Public Class MenuManager
    Implements IDisposable


    ''' <summary>
    ''' Set by the constructor before the menus are built; every handler and sync routine calls into
    ''' it without a null check.
    ''' </summary>
    Public Property Owner As TrendLogManager

    Private m_Series As New ContextMenuStrip
    Public Property series() As ContextMenuStrip
        Get
            Return m_Series
        End Get
        Set(ByVal value As ContextMenuStrip)
            m_Series = value
        End Set
    End Property

    Private m_Axis As New ContextMenuStrip
    Public Property axis() As ContextMenuStrip
        Get
            Return m_Axis
        End Get
        Set(ByVal value As ContextMenuStrip)
            m_Axis = value
        End Set
    End Property

    Private m_Background As New ContextMenuStrip
    Public Property Background() As ContextMenuStrip
        Get
            Return m_Background
        End Get
        Set(ByVal value As ContextMenuStrip)
            m_Background = value
        End Set
    End Property

    ''' <summary>
    ''' Owner must be assigned before InitializeMenus runs, so keep this order. The strips filled
    ''' here are the instances held by the three backing fields at construction time.
    ''' </summary>
    Public Sub New(owner As TrendLogManager)
        Me.Owner = owner
        InitializeMenus()
    End Sub
    Protected Sub InitializeMenus()
        CreateMenuByType(GetType(AxisOperation), axis, AddressOf AxisMenuItemClick)
        CreateMenuByType(GetType(SeriesOperation), series, AddressOf SeriesMenuItemClick)
        CreateMenuByType(GetType(BackgroundOperation), Background, AddressOf BackgroundMenuItemClick)
    End Sub
    ''' <summary>
    ''' Adds one item per enum value, in the order System.Enum.GetValues returns them. The attribute
    ''' gives the caption, the item Name, whether a click toggles a check, and the shortcut. A value
    ''' flagged FirstGroupItem gets a separator before it unless the menu is still empty, so no
    ''' strip starts with a separator. Example: A (first in group), B, C (first in group) gives A,
    ''' B, separator, C. The handlers compare the item Name with the enum member's ToString, so an
    ''' attribute Name that differs from its member name yields an item whose clicks do nothing.
    ''' </summary>
    Private Sub CreateMenuByType(type As Type, menu As ContextMenuStrip, handle As EventHandler)
        Dim enumItem As EnumItemAttribute
        For Each e As [Enum] In System.Enum.GetValues(type)
            enumItem = Tools.Manager.GetEnumItemAttribute(e)
            If enumItem.FirstGroupItem Then
                If menu.Items.Count > 0 Then
                    menu.Items.Add(New ToolStripSeparator)
                End If
            End If
            menu.Items.Add(New ToolStripMenuItem(enumItem.DisplayName, Nothing, handle, enumItem.Name) With {
                .CheckOnClick = enumItem.CheckBox,
                .ShortcutKeys = enumItem.Shortcutkey
            })
        Next
    End Sub
    ''' <summary>
    ''' Returns early while InitializeMenu is syncing, or when the sender is not a
    ''' ToolStripMenuItem. The thickness items pass +1 or -1 to the same Owner method.
    ''' </summary>
    Private Sub AxisMenuItemClick(sender As Object, e As EventArgs)
        Dim menu As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If m_Manual Then Exit Sub
        If menu Is Nothing Then Exit Sub

        Select Case menu.Name
            Case AxisOperation.ChangeColor.ToString
                Owner.ChangeAxisColor()
            Case AxisOperation.ChangeName.ToString()
                Owner.ChangeAxisName()
            Case AxisOperation.IncreaseThickness.ToString()
                Owner.ChangeAxisThickness(1)
            Case AxisOperation.ReduceThickness.ToString()
                Owner.ChangeAxisThickness(-1)
            Case AxisOperation.ZoomOut.ToString()
                ' The requested action is passed first and its opposite second; ZoomIn below swaps
                ' the pair.
                Owner.ExecuteSingleAxisAction("ZoomOut", "ZoomIn")
            Case AxisOperation.ZoomIn.ToString()
                Owner.ExecuteSingleAxisAction("ZoomIn", "ZoomOut")
            Case AxisOperation.ChangeValueRange.ToString()
                Owner.ChangeAxisValueRange()
            Case AxisOperation.Align.ToString()
                ' Nothing is passed as the alignment value here.
                Owner.AlignAxisByValue(Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Dispatches series operations by item Name. The "for all series" variants pass +1 or -1 to
    ''' ChangeAllSeriesThickness.
    ''' </summary>
    Private Sub SeriesMenuItemClick(sender As Object, e As EventArgs)
        Dim menu As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If m_Manual Then Exit Sub
        If menu Is Nothing Then Exit Sub
        If m_Manual Then Exit Sub
        Select Case menu.Name
            Case SeriesOperation.ChangeColor.ToString
                Owner.ChangeSeriesColor()
            Case SeriesOperation.ChangeLinePattern.ToString
                Owner.ChangeSeriesDashStyle()
            Case SeriesOperation.ChangeName.ToString
                Owner.ChangeSeriesName()
            Case SeriesOperation.ChangePointColor.ToString
                Owner.ChangeSeriesPointColor()
            Case SeriesOperation.ChangePointPattern.ToString
                Owner.ChangeSeriesPointPattern()
            Case SeriesOperation.ChangeLineStyle.ToString
                Owner.ChangeSeriesLineStyle()
            Case SeriesOperation.IncreaseThicknessForAllSeries.ToString
                Owner.ChangeAllSeriesThickness(1)
            Case SeriesOperation.IncreaseThickness.ToString
            Case SeriesOperation.ReduceThicknessForAllSeries.ToString
                Owner.ChangeAllSeriesThickness(-1)
            Case SeriesOperation.ReduceThickness.ToString
            Case SeriesOperation.ChangeMaximumCount.ToString
                Owner.ChangeSeriesMaximumCount()
            Case SeriesOperation.Clear.ToString
                Owner.ClearSeriesData()
            Case SeriesOperation.Hide.ToString
                Owner.ChangeSeriesVisibility()
        End Select

    End Sub
    ''' <summary>
    ''' Toggle items forward menu.Checked, which a CheckOnClick item has already flipped by the time
    ''' Click is raised. Every other item calls a single Owner action.
    ''' </summary>
    Private Sub BackgroundMenuItemClick(sender As Object, e As EventArgs)
        Dim menu As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If m_Manual Then Exit Sub
        If menu Is Nothing Then Exit Sub

        Select Case menu.Name
            Case BackgroundOperation.AutoRange.ToString
                Owner.AutoRange = menu.Checked
            Case BackgroundOperation.ChangeColor.ToString
                Owner.ChangeBackColor()
            Case BackgroundOperation.ChangeMouseColor.ToString
                Owner.ChangeMouseMoveRectangleColor()
            Case BackgroundOperation.ChangeLineColor.ToString
                Owner.ChangeBackLineColor()
            Case BackgroundOperation.Pause.ToString
                Owner.Pause = menu.Checked
            Case BackgroundOperation.AutoAlignAxis.ToString
                Owner.AutoAlignAxis = menu.Checked
            Case BackgroundOperation.NextView.ToString
                Owner.NextView()
            Case BackgroundOperation.ShowSeriesPoint.ToString
                Owner.DrawSeriesPoint = menu.Checked
            Case BackgroundOperation.ShowLegend.ToString
                Owner.LegendOn = menu.Checked
            Case BackgroundOperation.ShowMultipleHorizontalAxes.ToString
                Owner.MultipleHorizontalAxisPaint = menu.Checked
            Case BackgroundOperation.ShowMultipleVerticalAxes.ToString
                Owner.MultipleVerticalAxisPaint = menu.Checked
            ' The item's check is the inverse of the flag. A checked item sets
            ' DynamicScrollBarDrawing to False, and InitializeBackgroundMenu applies the same
            ' inversion when reading it back.
            Case BackgroundOperation.ShowScrollbarOnlyWhenMouseEnter.ToString
                Owner.DynamicScrollBarDrawing = Not menu.Checked
            Case BackgroundOperation.PreviousView.ToString
                Owner.PreviousView()
            Case BackgroundOperation.InitialView.ToString
                Owner.InitialView()
            Case BackgroundOperation.ChangeInvalidPointDisplayMode.ToString
                Owner.ChangeInvalidPointMode()
            Case BackgroundOperation.ChangeMaximumCount.ToString
                Owner.ChangeMaximumCount()
            Case BackgroundOperation.ClearData.ToString
                Owner.ClearData()
            Case BackgroundOperation.ExportData.ToString
                Owner.ExportData()
            Case BackgroundOperation.ZoomInVertical.ToString
                Owner.ZoomInAllVerticalAxis()
            Case BackgroundOperation.ZoomOutVertical.ToString
                Owner.ZoomOutAllVerticalAxis()
            Case BackgroundOperation.ImportConfig.ToString
                Owner.ImportConfig()
            Case BackgroundOperation.ExportConfig.ToString
                Owner.ExportConfig()
            Case BackgroundOperation.ZoomInHorizontal.ToString
                Owner.ZoomInAllHorizontalAxis()
            Case BackgroundOperation.ZoomOutHorizontal.ToString
                Owner.ZoomOutAllHorizontalAxis()
            Case BackgroundOperation.ReloadData.ToString
                Owner.ReloadData()
        End Select

    End Sub
    ''' <summary>
    ''' Reads Owner state back into the background strip so checks and enabled states match before
    ''' it is shown. Assigning each non-separator item to a ToolStripMenuItem relies on
    ''' CreateMenuByType adding only menu items and separators.
    ''' </summary>
    Private Sub InitializeBackgroundMenu()

        Dim menu As ToolStripMenuItem
        For Each item As ToolStripItem In Background.Items
            If TypeOf item Is ToolStripSeparator Then Continue For
            menu = item
            Select Case menu.Name
                Case BackgroundOperation.AutoRange.ToString
                    menu.Checked = Owner.AutoRange
                Case BackgroundOperation.AutoAlignAxis.ToString
                    menu.Checked = Owner.AutoAlignAxis
                Case BackgroundOperation.Pause.ToString
                    menu.Checked = Owner.Pause
                Case BackgroundOperation.ShowLegend.ToString
                    menu.Checked = Owner.LegendOn
                Case BackgroundOperation.ShowSeriesPoint.ToString
                    menu.Checked = Owner.DrawSeriesPoint
                ' The multiple-axes toggles are visible only when there are at least two axes of
                ' that orientation. With one horizontal axis the item is hidden, but its check is
                ' still refreshed.
                Case BackgroundOperation.ShowMultipleHorizontalAxes.ToString
                    menu.Visible = Owner.HorizontalAxis.Count > 1
                    menu.Checked = Owner.MultipleHorizontalAxisPaint
                Case BackgroundOperation.ShowMultipleVerticalAxes.ToString
                    menu.Visible = Owner.VerticalAxis.Count > 1
                    menu.Checked = Owner.MultipleVerticalAxisPaint
                Case BackgroundOperation.ShowScrollbarOnlyWhenMouseEnter.ToString
                    menu.Checked = Not Owner.DynamicScrollBarDrawing
                Case BackgroundOperation.NextView.ToString
                    menu.Enabled = Owner.NextViews.Count > 0
                ' Both the previous-view and initial-view items depend on the previous-view
                ' history being non-empty.
                Case BackgroundOperation.PreviousView.ToString, BackgroundOperation.InitialView.ToString
                    menu.Enabled = Owner.PreviousViews.Count > 0
                ' Manual vertical zooming is disabled while auto-range is on.
                Case BackgroundOperation.ZoomInVertical.ToString, BackgroundOperation.ZoomOutVertical.ToString
                    menu.Enabled = Not Owner.AutoRange
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Does nothing when the selected item is not a Series. Otherwise it enables thickness
    ''' reduction only while it can go lower than 1 and point-pattern changes only while points are
    ''' drawn.
    ''' </summary>
    Private Sub InitializeSeriesMenu(value As Series)
        If value Is Nothing Then Exit Sub
        Dim menu As ToolStripMenuItem
        For Each item As ToolStripItem In series.Items
            If TypeOf item Is ToolStripSeparator Then Continue For
            menu = item
            Select Case menu.Name
                Case SeriesOperation.ReduceThickness.ToString
                    menu.Enabled = value.Thickness > 1
                ' Enabled if any series in Owner is thicker than 1. With thicknesses 1, 3, 1 the
                ' loop stops at the second series and enables the item; with all at 1 it stays
                ' disabled.
                Case SeriesOperation.ReduceThicknessForAllSeries.ToString
                    Dim anyThicker As Boolean = False
                    For Each s As Series In Owner.Series
                        If s.Thickness > 1 Then
                            anyThicker = True
                            Exit For
                        End If
                    Next
                    menu.Enabled = anyThicker
                Case SeriesOperation.ChangePointPattern.ToString
                    menu.Enabled = Owner.DrawSeriesPoint
            End Select

        Next

    End Sub
    ''' <summary>
    ''' Does nothing when the selected item is not an AxisInfo. Otherwise it sets each axis item's
    ''' enabled state from that axis and from Owner's auto-range flag.
    ''' </summary>
    Private Sub InitializeAxisMenu(value As AxisInfo)
        If value Is Nothing Then Exit Sub
        Dim menu As ToolStripMenuItem
        For Each item As ToolStripItem In axis.Items
            If TypeOf item Is ToolStripSeparator Then Continue For
            menu = item
            Select Case menu.Name
                Case AxisOperation.ReduceThickness.ToString
                    menu.Enabled = value.Thickness > 1
                Case AxisOperation.ZoomIn.ToString, AxisOperation.ZoomOut.ToString
                    ' Disabled only for a vertical axis while auto-range is on. Horizontal axes
                    ' stay zoomable, and every axis is zoomable with auto-range off.
                    menu.Enabled = Not (Owner.AutoRange AndAlso value.IsVertical)
                Case AxisOperation.ChangeValueRange.ToString
                    menu.Enabled = Not Owner.AutoRange
                Case AxisOperation.Align.ToString
                    ' Alignment needs the axis to have a scrollbar that is currently visible.
                    menu.Enabled = Not value Is Nothing AndAlso Not value.ScrollBar Is Nothing AndAlso value.ScrollBar.Visible
            End Select
        Next

    End Sub
    ''' <summary>
    ''' True only while InitializeMenu runs; the three click handlers check it and return.
    ''' </summary>
    Dim m_Manual As Boolean = False
    ''' <summary>
    ''' Call this with one of the three strips and the object under the cursor before showing the
    ''' strip. The Select Case True picks the branch by reference identity with the current strip
    ''' instances, so any other strip is left untouched. The flag is cleared afterwards, but only if
    ''' no sync routine throws.
    ''' </summary>
    Public Sub InitializeMenu(value As ContextMenuStrip, selectedItem As Object)
        m_Manual = True
        Select Case True
            Case value Is Background
                InitializeBackgroundMenu()
            Case value Is series
                InitializeSeriesMenu(TryCast(selectedItem, Series))
            Case value Is axis
                InitializeAxisMenu(TryCast(selectedItem, AxisInfo))
        End Select
        m_Manual = False
    End Sub

    Dim m_Disposed As Boolean
    Public Property Disposed() As Boolean
        Get
            Return m_Disposed
        End Get
        Protected Set(ByVal value As Boolean)
            m_Disposed = value
        End Set
    End Property
    ''' <summary>
    ''' With disposing False the strips are left alone. Disposed becomes True either way, so a later
    ''' call does not dispose the strips again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Disposed Then
            If disposing Then
                DisposeContextMenu(axis)
                DisposeContextMenu(Background)
                DisposeContextMenu(series)
            End If
        End If
        Disposed = True
    End Sub
    ''' <summary>
    ''' Disposes the managed strips and tells the garbage collector to skip finalization for this
    ''' instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Copies the items to a separate list first, so the loop that disposes them does not enumerate
    ''' the strip's live Items collection. It then clears the collection and hands the empty strip
    ''' to Tools.Manager.Dispose.
    ''' </summary>
    Private Sub DisposeContextMenu(value As ContextMenuStrip)
        If value Is Nothing Then Return
        Dim items As New List(Of ToolStripItem)
        For Each item As ToolStripItem In value.Items
            items.Add(item)
        Next

        For Each item As ToolStripItem In items
            item.Dispose()
        Next
        value.Items.Clear()
        items.Clear()
        Tools.Manager.Dispose(value)
    End Sub
End Class
End Namespace
