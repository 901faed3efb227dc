' MainControl is a user control that hosts the scheduler's screens: a day view, multi-month views,
' a list view and a day view inside a table event editor, each in its own panel. State buttons are
' linked to those panels and toggle their Visible property. The constructor runs the designer's
' InitializeComponent and then InitializeControls, which wires the buttons, applies colours from
' Tool.Color and sets captions from enum attributes. On Load, outside design mode, the control
' reuses the shared SchedulerApplication instance, or creates one bound to itself if none is
' usable. Friend properties carry Action attributes that pair each view or button with a tool id,
' an enum type and a view value or method name.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinSchedule

Public Class MainControl

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Scheduler() As SchedulerApplication
        Get
            Return m_Scheduler
        End Get
    End Property

    ''' <summary>
    ''' Set only in MainControl_Load and only outside design mode, so it stays Nothing in the
    ''' designer and before Load has run.
    ''' </summary>
    Private m_Scheduler As SchedulerApplication
    ''' <summary>
    ''' The default is the display name of EditorType.UInteger. ShouldSerializeEditorType and
    ''' ResetEditorType compute the same value, so all three must stay in step.
    ''' </summary>
    Private m_EditorType As String = Tool.Enum.GetEnumDisplayName(UI.Enums.EditorType.UInteger)

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property ComponentsContainer() As IContainer
        Get
            Return components
        End Get
    End Property

    <Category("Braretix"), Description("UI.ToolEnums.EditorType"), System.ComponentModel.DisplayName("Editor Type"), Editor(GetType(PropertyDisplayNameListEditor), GetType(UITypeEditor))> _
    Public Property EditorType() As String
        Get
            Return m_EditorType
        End Get
        Set(ByVal value As String)
            m_EditorType = value
        End Set
    End Property

    ''' <summary>
    ''' The designer finds ShouldSerialize and Reset methods by their property name. When EditorType
    ''' equals the default display name this returns False, and no assignment is written to the
    ''' designer code. A Nothing or empty value returns True, so it is persisted as a change from
    ''' the default.
    ''' </summary>
    Public Function ShouldSerializeEditorType() As Boolean
        If String.IsNullOrEmpty(EditorType) Then Return True
        Return Not EditorType.Equals(Tool.Enum.GetEnumDisplayName(UI.Enums.EditorType.UInteger))
    End Function

    ''' <summary>
    ''' Restores the same default as the field initializer, after which ShouldSerializeEditorType
    ''' returns False.
    ''' </summary>
    Public Sub ResetEditorType()
        EditorType = Tool.Enum.GetEnumDisplayName(UI.Enums.EditorType.UInteger)
    End Sub

    <Category("Braretix"), Description("A list of custom enum members."), System.ComponentModel.DisplayName("Custom Enum List"), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
     Editor(GetType(UI.EnumListEditor), GetType(UITypeEditor))> _
    Public ReadOnly Property CustomEnumItems() As UI.EnumEditorList
        Get
            ' Created on first read, so the getter never returns Nothing. Because the property is
            ' read-only with Content serialization, the designer fills this existing list instead
            ' of assigning a new one.
            If (m_CustomEnumItems Is Nothing) Then
                m_CustomEnumItems = New UI.EnumEditorList
            End If
            Return m_CustomEnumItems
        End Get
    End Property
    Private m_CustomEnumItems As UI.EnumEditorList

#Region " Control Enums and Buttons "

    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.DayViewMenu, GetType(UI.Enums.DayViewMenu), _
                                UI.Enums.ToolIds.DayViewMenu, "InitiliazeMenu")> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property WeekView() As UltraDayView
        Get
            ' Despite the property name, this returns the day view control UltraDayView1.
            Return UltraDayView1
        End Get
    End Property

    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.MonthViewMenu, GetType(UI.Enums.MonthViewMenu), _
                                UI.Enums.ToolIds.MonthViewMenu, "InitiliazeMenu")> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property MonthView() As UltraMonthViewMulti
        Get
            Return UltraMonthViewMulti1
        End Get
    End Property

    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.EffectiveDateRangeMenu, GetType(UI.Enums.EffectiveDateRangeMenu), _
                                UI.Enums.ToolIds.EffectiveDateRangeMenu, "InitiliazeMenu")> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property MonthViewEffective() As UltraMonthViewMulti
        Get
            ' The second multi-month view is the one tied to the effective date range menu in the
            ' attribute above.
            Return UltraMonthViewMulti3
        End Get
    End Property

    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.ListViewMenu, GetType(UI.Enums.ListViewMenu), _
                                UI.Enums.ToolIds.ListViewMenu, "InitiliazeMenu")> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property ListView() As UltraListView
        Get
            Return UltraListView1
        End Get
    End Property

    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.TimeViewMenu, GetType(UI.Enums.TimeViewMenu), _
                                UI.Enums.ToolIds.TimeViewMenu, "InitiliazeMenu")> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property TimeView() As UltraDayView
        Get
            ' The returned control belongs to TableEventEditor1 rather than being a direct child
            ' of this control.
            Return TableEventEditor1.UltraDayView1
        End Get
    End Property


#End Region

#Region " Control Public Properties "

    ''' <summary>
    ''' The third attribute argument is the CurrentView member this button stands for.
    ''' InitializeControls reads the same members to build the button captions.
    ''' </summary>
    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.View, GetType(UI.Enums.ViewMenu), UI.Enums.CurrentView.WeekView)> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property WeekButton() As Win.Controls.Office2007StateButton
        Get
            Return StateButtonDay
        End Get
    End Property

    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.View, GetType(UI.Enums.ViewMenu), UI.Enums.CurrentView.MonthView)> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property MonthButton() As Win.Controls.Office2007StateButton
        Get
            Return StateButtonMonth
        End Get
    End Property

    <UI.Enums.Attributes.Action(UI.Enums.ToolIds.View, GetType(UI.Enums.ViewMenu), UI.Enums.CurrentView.EffectiveDateRange)> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Friend ReadOnly Property EffectivePeriodButton() As Win.Controls.Office2007StateButton
        Get
            Return StateButtonDateRange
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IsDesignMode() As Boolean
        Get
            ' Exposes the protected Component.DesignMode, which stays False until the control is
            ' sited, for example during the constructor.
            Return DesignMode
        End Get
    End Property

#End Region

#Region " Control Private Methods "

    Public Sub New()
        ' This call is required by the Win Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        InitializeControls()
    End Sub

    ''' <summary>
    ''' Runs from the constructor after InitializeComponent, so every designer-created child exists
    ''' but m_Scheduler has not been set yet.
    ''' </summary>
    Private Sub InitializeControls()

        ' Each state button is given the panel it drives and the name of that panel's property,
        ' "Visible", passed as a string.
        StateButtonDay.AssociatedObject = PanelPaddingDayMain
        StateButtonDay.ActionName = "Visible"

        StateButtonMonth.AssociatedObject = PanelPaddingMonthMain
        StateButtonMonth.ActionName = "Visible"

        StateButtonDateRange.AssociatedObject = PanelPaddingDateRange
        StateButtonDateRange.ActionName = "Visible"

        StateButtonSummary.AssociatedObject = PanelPaddingSummary
        StateButtonSummary.ActionName = "Visible"

        ' All four panels dock to fill their parent.
        PanelPaddingDayMain.Dock = DockStyle.Fill
        PanelPaddingMonthMain.Dock = DockStyle.Fill
        PanelPaddingDateRange.Dock = DockStyle.Fill
        PanelPaddingSummary.Dock = DockStyle.Fill

        'Set back color of the main area

        Me.BackColor = Tool.Color.BackColor()

        ' Set background color for date range
        PanelBorderDateRange.Appearance.BackColor = Tool.Color.BackColor()

        'Set border color of date range
        PanelBorderDateRange.Appearance.BorderColor = Tool.Color.BorderColor()

        'Set back color of date range month
        PanelBackColorDateRangeMonth.BackColor = System.Drawing.Color.White

        'Set border color of month name of date range month
        EffectivePeriodGroupBox.ContentAreaAppearance.BorderColor = Tool.Color.BorderColor()

        'Set border color of schedule default value group box
        ScheduleDefaultValueGroupBox.ContentAreaAppearance.BorderColor = Tool.Color.BorderColor()

        ' The border style is set to None, while the border colour is still assigned on the next
        ' line.
        PanelBorderEffectiveDefaultValue.BorderStyle = UIElementBorderStyle.None
        'Set border color of panel border default value
        PanelBorderEffectiveDefaultValue.Appearance.BorderColor = Tool.Color.BorderColor()

        'Set back color of panel border from months in date range 
        PanelBorderDateRangeMonth.Appearance.BackColor = System.Drawing.Color.White

        'Set border color of panel border from months in date range 
        PanelBorderDateRangeMonth.Appearance.BorderColor = Tool.Color.BorderColor()

        'Set back color of panel boder from summary
        PanelBorderSummary.Appearance.BackColor = Tool.Color.BackColor()

        'Set border color for buttons
        PanelBorderButtons.Appearance.BorderColor = Tool.Color.BorderColor()

        'Set back color panel border from buttons
        PanelBorderButtons.Appearance.BackColor = Tool.Color.BackColor()

        'Set back color of listview
        PanelBorderListView.Appearance.BackColor = Tool.Color.BackColor()

        'Set back color month
        PanelBorderMonth.Appearance.BackColor = System.Drawing.Color.White
        PanelBorderMonth.Appearance.BorderColor = Tool.Color.BorderColor()
        PanelBorderListView.Appearance.BackColor = Tool.Color.BackColor()

        'Set border color list view
        PanelBorderListView.Appearance.BorderColor = Tool.Color.BorderColor()
        'Set border color month
        PanelBorderMonth.Appearance.BorderColor = Tool.Color.BorderColor()
        'Set border color for buttons
        PanelBorderButtons.Appearance.BorderColor = Tool.Color.BorderColor()
        'Set border daview
        PanelBorderDayView.Appearance.BorderColor = Tool.Color.BorderColor()

        'Set the color of panel buttons
        PanelPaddingButtons.BackColor = Tool.Color.BackColor()

        'Set the color of splitcontainers
        SplitContainerDay.BackColor = Tool.Color.SplitContainerBackColor()
        SplitContainerMonthLeft.BackColor = Tool.Color.SplitContainerBackColor()
        SplitContainerMonthRight.BackColor = Tool.Color.SplitContainerBackColor()

        'Set default value a container of monthview in date range
        PanelBorderEffectiveDefaultValue.ClientArea.Controls.Add(EffectiveDateRangeProperties.ScheduleDefaultValue1)
        ' Adding ScheduleDefaultValue1 to this panel's ClientArea moves it out of its former
        ' parent, since a WinForms control has one parent. It then fills the panel.
        EffectiveDateRangeProperties.ScheduleDefaultValue1.Dock = System.Windows.Forms.DockStyle.Fill

        ' Captions come from the DisplayName of the ToolAttribute on each CurrentView member, so
        ' button text is changed on the enum, not here.
        MonthButton.Text = Tool.Enum.GetEnumAttributeProperty(Of UI.Enums.Attributes.ToolAttribute)(UI.Enums.CurrentView.MonthView, "DisplayName")
        WeekButton.Text = Tool.Enum.GetEnumAttributeProperty(Of UI.Enums.Attributes.ToolAttribute)(UI.Enums.CurrentView.WeekView, "DisplayName")
        EffectivePeriodButton.Text = Tool.Enum.GetEnumAttributeProperty(Of UI.Enums.Attributes.ToolAttribute)(UI.Enums.CurrentView.EffectiveDateRange, "DisplayName")
        'Set the effective property calendar entry properties to not show the border
        EffectiveDateRangeProperties.BorderOn = False

        ' Runs last so its group box and padding values override anything set earlier for the
        ' effective period area.
        DefaultValueInEffectivePeriodSetting()

    End Sub

    Private Sub MainControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Skipped in the designer so that opening the form does not create a SchedulerApplication.
        If Not DesignMode Then
            m_Scheduler = SchedulerApplication.Instance
            ' A disposed instance is treated like a missing one; the new application is built with
            ' this control and two Nothing arguments.
            If m_Scheduler Is Nothing OrElse m_Scheduler.Disposed Then m_Scheduler = New SchedulerApplication(Me, Nothing, Nothing)
        End If
    End Sub

    Private Sub DefaultValueInEffectivePeriodSetting()
        ' Clears the group box caption, then sets its content padding to 0 on the left and right
        ' and 3 on the top and bottom.
        EffectivePeriodGroupBox.Text = ""
        EffectivePeriodGroupBox.BorderStyle = CType(4, GroupBoxBorderStyle)
        EffectivePeriodGroupBox.ContentPadding.Left = 0
        EffectivePeriodGroupBox.ContentPadding.Right = 0
        EffectivePeriodGroupBox.ContentPadding.Top = 3
        EffectivePeriodGroupBox.ContentPadding.Bottom = 3

        PanelBorderDateRange.BorderStyle = UIElementBorderStyle.Default
        PanelPaddingInternalEffectivePeriod.Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
        PanelPaddingDateRange.Padding = New System.Windows.Forms.Padding(0, 0, 0, 0)
        ' Only the date range month panel keeps side padding (2 px each side); the surrounding
        ' panels are set to zero.
        PanelPaddingDateRangeMonth.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        EffectiveDateRangeProperties.Padding = New System.Windows.Forms.Padding(0, 1, 0, 1)
    End Sub

#End Region

#Region " Control Events "

    ''' <summary>
    ''' Fits the detail columns to the list width by resizing only the visible column with the
    ''' highest VisiblePositionInDetailsView. For example, with a main column of 100, visible
    ''' columns of 80 and 120 and a client width of 250, the overflow is 50, so the 120 column at
    ''' the higher position shrinks to 70. At a client width of 350 the value is -50, and the same
    ''' column grows to 170.
    ''' </summary>
    Private Sub UltraListView1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraListView1.SizeChanged
        ' With no sub-item columns there is nothing to resize, and MainColumn alone is left as it
        ' is.
        If UltraListView1.SubItemColumns.Count = 0 Then Exit Sub
        Dim requiredWidth As Integer = UltraListView1.MainColumn.Width

        ' Starting at 0 with a strict greater-than means a column at position 0 is never chosen.
        ' If every visible column sits at position 0, no column is resized.
        Dim maxVisiblePositionInDetailsView As Integer = 0
        Dim maxWidthColumn As UltraListViewSubItemColumn = Nothing
        For Each column As UltraListViewSubItemColumn In UltraListView1.SubItemColumns
            ' A Default setting counts as visible; only an explicit False leaves a column out of
            ' the width sum.
            If column.VisibleInDetailsView <> Infragistics.Win.DefaultableBoolean.False Then
                requiredWidth = requiredWidth + column.Width
                If column.VisiblePositionInDetailsView > maxVisiblePositionInDetailsView Then
                    maxVisiblePositionInDetailsView = column.VisiblePositionInDetailsView
                    maxWidthColumn = column
                End If
            End If
        Next
        ' A positive result is overflow past the client area; a negative result is spare room that
        ' the chosen column absorbs.
        requiredWidth = requiredWidth - UltraListView1.ClientSize.Width
        ' The change is skipped when it would leave the column with zero or negative width, so a
        ' large overflow leaves every width unchanged.
        If maxWidthColumn IsNot Nothing AndAlso maxWidthColumn.Width - requiredWidth > 0 Then
            maxWidthColumn.Width = maxWidthColumn.Width - requiredWidth
        End If
    End Sub

#End Region

End Class
