' A date range control lays out four panels (day, month, year and a time picker button) inside a
' group box through a flow layout panel, arranged either vertically or horizontally. Setting
' FlowDirection pushes the value to the flow panel, then ResizeControls sets label widths, size
' limits and group box style, and GroupResize stretches the panels when the layout is vertical.
' Every resize step walks m_Panels, which stays empty until Load fills it, so layout only takes
' effect from Load onward. Mouse-downs on the control and on most of its child parts are re-raised
' as ControlAreaMouseDown.
Namespace UI.Controls
Public Class DateRangeWithGroupBox
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' With minimum and maximum both 150, HorizontalResize clamps every panel to 150 whatever the
    ''' group box width is.
    ''' </summary>
    Private Const HorizontalMinWith As Integer = 150
    Private Const HorizontalMaxWith As Integer = 150
    Private Const HorizontalLabelWith As Integer = 40
    Private Const VerticalLabelWith As Integer = 57

    ''' <summary>
    ''' Each height is used as both minimum and maximum size, so the control's height is fixed for
    ''' each orientation while its width may range from 0 to 2000.
    ''' </summary>
    Private Const VerticalHeight As Integer = 166
    Private Const HorizontalHeight As Integer = 68

    ''' <summary>
    ''' Filled in Load in day, month, year, time picker order, and empty before that.
    ''' </summary>
    Private m_Panels As New List(Of Panel)

    ''' <summary>
    ''' List Of All Panels
    ''' </summary>
    <ComponentModel.Browsable(False), ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Panels() As List(Of Panel)
        Get
            ' Returns the live list, so panels a caller adds or removes are included in later
            ' resizes.
            Return m_Panels
        End Get
    End Property

    ''' <summary>
    ''' Flow Direction allow to change the layout
    ''' </summary>
    <ComponentModel.Category("Braretix"), _
        ComponentModel.Description("Define the flow direction"), _
        ComponentModel.DisplayName("Flow Direction"), _
        ComponentModel.DefaultValue(FlowDirection.TopDown)> _
    Public Property FlowDirection() As FlowDirection
        Get
            Return PanelFlowLayoutBackGround.FlowDirection
        End Get
        Set(ByVal value As FlowDirection)
            ' ResizeControls runs before GroupResize so the size limits and style are in place
            ' before vertical panels are stretched.
            PanelFlowLayoutBackGround.FlowDirection = value
            ResizeControls()
            GroupResize()
        End Set
    End Property

    ''' <summary>
    ''' define the Display Text
    ''' </summary>
    <ComponentModel.Category("Braretix"), _
        ComponentModel.Description("Display Text"), _
        ComponentModel.DisplayName("Title"), _
        ComponentModel.DefaultValue("Date Range")> _
    Public Property Title() As String
        Get
            Return GroupBox.Text
        End Get
        Set(ByVal value As String)
            GroupBox.Text = value
        End Set
    End Property

#Region "Public Events"

    Public Event ControlAreaMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

#End Region

#Region "Private evementsHandlers"

    Private Sub DateRangeWithGroupBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = Braretix.Scheduler.Tool.Color.BackColor

        ' The button shows only the image, with no caption.
        ButtonTimePicker.Image = SchedulerApplication.GetScheduleImage("TimePicker").ToBitmap
        ButtonTimePicker.Text = String.Empty


        ' The panels must be registered before the self-assignment below, or the layout would
        ' iterate an empty list.
        m_Panels.Add(PanelDay)
        m_Panels.Add(PanelMonth)
        m_Panels.Add(PanelYear)
        m_Panels.Add(PanelTimePiker)

        ' Assigning the property to itself runs its setter, which applies the layout now that the
        ' panels exist.
        FlowDirection = FlowDirection

        ' An optional customization hook runs after the default color has been set.
        If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "BackgroundColor") Then
            Call Braretix.Shared.Runtime.CustomizablePropertyManager.InvokeMethod("BackgroundColor", Me)
        End If


    End Sub

    Private Sub GroupBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox.Resize
        GroupResize()
    End Sub

    Private Sub GroupResize()
        ' Horizontal widths do not follow group box resizes; they are set only through
        ' ResizeControls.
        If IsVertical() Then
            VerticalResize()
        End If


    End Sub

    Private Sub VerticalResize()
        ' For example, a client width of 200 with padding 4 and 4 gives 200 - 8 - 12 = 180; a
        ' result of zero or less leaves the panels unchanged.
        Dim Width As Integer = GroupBox.ClientSize.Width - (GroupBox.ContentPadding.Left + GroupBox.ContentPadding.Right) - 12
        If Width > 0 Then
            For Each Panel As Panel In Panels
                Panel.Width = Width
            Next
        End If

    End Sub

    Private Function IsVertical() As Boolean

        ' LeftToRight and RightToLeft count as horizontal.
        Return (FlowDirection = FlowDirection.TopDown OrElse FlowDirection = FlowDirection.BottomUp)

    End Function

    Private Sub HorizontalResize()
        ' Integer division splits the width four ways; for a width of 700 with no padding, 700 \ 4
        ' - 12 = 163, which the clamp then turns into 150.
        Dim Width As Integer = (GroupBox.Width - (GroupBox.ContentPadding.Left + GroupBox.ContentPadding.Right)) \ 4 - 12
        Width = Math.Max(HorizontalMinWith, Math.Min(Width, HorizontalMaxWith))
        For Each Panel As Panel In Panels
            Panel.Width = Width
        Next
        PanelTimePiker.Width = 100  'the Button width
    End Sub

    Private Sub ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTimePicker.Click
        ' Clears the current value, then opens the editor's drop-down.
        DateTimeEditor.Value = Nothing
        DateTimeEditor.DropDown()
    End Sub

    ''' <summary>    
    ''' Resize the labels and the control for the current flow direction
    ''' </summary>
    Public Sub ResizeControls()
        ' Labels are 57 wide in vertical mode and 40 in horizontal mode.
        Dim LabelWith As Integer = IIf(IsVertical(), VerticalLabelWith, HorizontalLabelWith)

        For Each Panel As Panel In Panels
            For Each Control As Control In Panel.Controls
                ' UltraLabels docked to Fill are skipped so that they keep filling their panel.
                If TypeOf (Control) Is Label OrElse (TypeOf Control Is Infragistics.Win.Misc.UltraLabel AndAlso Control.Dock <> DockStyle.Fill) Then
                    Control.Width = LabelWith
                End If
            Next
        Next

        If IsVertical() Then
            Me.MinimumSize = New Size(0, VerticalHeight)
            Me.MaximumSize = New Size(2000, VerticalHeight)
            GroupBox.ViewStyle = CType(3, Infragistics.Win.Misc.GroupBoxViewStyle)

        Else
            Me.MinimumSize = New Size(0, HorizontalHeight)
            Me.MaximumSize = New Size(2000, HorizontalHeight)
            HorizontalResize()
            GroupBox.ViewStyle = CType(0, Infragistics.Win.Misc.GroupBoxViewStyle)
            GroupBox.BorderStyle = CType(12, Infragistics.Win.Misc.GroupBoxBorderStyle)
            ' The vertical branch does not reset this border color, border style or padding, so
            ' they stay set after switching back from horizontal.
            GroupBox.ContentAreaAppearance.BorderColor = Scheduler.Tool.Color.BorderColor
            Me.Padding = New Padding(1, 0, 1, 0)
        End If
    End Sub

    Private Sub GroupBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown, GroupBox.MouseDown, GroupBox.MouseDown, PanelFlowLayoutBackGround.MouseDown, DateTimeEditor.MouseDown, LabelTimePicker.MouseDown, LabelDay.MouseDown, PanelDay.MouseDown, LabelMonth.MouseDown, PanelMonth.MouseDown, LabelYear.MouseDown, PanelYear.MouseDown, PanelTimePiker.MouseDown
        ' The sender is replaced with this control, so listeners never see which child part was
        ' clicked.
        RaiseEvent ControlAreaMouseDown(Me, e)
    End Sub


#End Region

End Class
End Namespace
