Namespace UI.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableEventEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.PanelPaddingDayView = New System.Windows.Forms.Panel()
        Me.UltraDayView1 = New Infragistics.Win.UltraWinSchedule.UltraDayView()
        Me.UltraCalendarInfo1 = New Infragistics.Win.UltraWinSchedule.UltraCalendarInfo(Me.components)
        Me.UltraCalendarLook1 = New Infragistics.Win.UltraWinSchedule.UltraCalendarLook(Me.components)
        Me.PanelPaddingGroupDateTime = New System.Windows.Forms.Panel()
        Me.AppointmentEditor1 = New Braretix.Scheduler.AppointmentEditor()
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.CalendarEntryProperties1 = New Braretix.Scheduler.UI.Controls.CalendarEntryProperties()
        Me.UltraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.PanelPaddingBacground = New System.Windows.Forms.Panel()
        Me.UltraTabPageControl1.SuspendLayout()
        Me.PanelPaddingDayView.SuspendLayout()
        CType(Me.UltraDayView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPaddingGroupDateTime.SuspendLayout()
        Me.UltraTabPageControl2.SuspendLayout()
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabControl1.SuspendLayout()
        Me.PanelPaddingBacground.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.PanelPaddingDayView)
        Me.UltraTabPageControl1.Controls.Add(Me.PanelPaddingGroupDateTime)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(1, 26)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(201, 590)
        '
        'PanelPaddingDayView
        '
        Me.PanelPaddingDayView.Controls.Add(Me.UltraDayView1)
        Me.PanelPaddingDayView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingDayView.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingDayView.Name = "PanelPaddingDayView"
        Me.PanelPaddingDayView.Padding = New System.Windows.Forms.Padding(3)
        Me.PanelPaddingDayView.Size = New System.Drawing.Size(201, 470)
        Me.PanelPaddingDayView.TabIndex = 0
        '
        'UltraDayView1
        '
        Me.UltraDayView1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraDayView1.CalendarInfo = Me.UltraCalendarInfo1
        Me.UltraDayView1.CalendarLook = Me.UltraCalendarLook1
        Me.UltraDayView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraDayView1.Location = New System.Drawing.Point(3, 3)
        Me.UltraDayView1.Name = "UltraDayView1"
        Me.UltraDayView1.Size = New System.Drawing.Size(195, 464)
        Me.UltraDayView1.TabIndex = 0
        Me.UltraDayView1.Text = "DayView"
        Me.UltraDayView1.TimeSlotDescriptorLabelStyle = Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.ShowOnlyAM_PM
        Me.UltraDayView1.TimeSlotInterval = Infragistics.Win.UltraWinSchedule.TimeSlotInterval.OneMinute
        '
        'UltraCalendarInfo1
        '
        Me.UltraCalendarInfo1.DataBindingsForAppointments.BindingContextControl = Me
        Me.UltraCalendarInfo1.DataBindingsForOwners.BindingContextControl = Me
        '
        'UltraCalendarLook1
        '
        Me.UltraCalendarLook1.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.MicrosoftOutlook2003
        '
        'PanelPaddingGroupDateTime
        '
        Me.PanelPaddingGroupDateTime.Controls.Add(Me.AppointmentEditor1)
        Me.PanelPaddingGroupDateTime.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelPaddingGroupDateTime.Location = New System.Drawing.Point(0, 470)
        Me.PanelPaddingGroupDateTime.Name = "PanelPaddingGroupDateTime"
        Me.PanelPaddingGroupDateTime.Padding = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.PanelPaddingGroupDateTime.Size = New System.Drawing.Size(201, 120)
        Me.PanelPaddingGroupDateTime.TabIndex = 7
        '
        'AppointmentEditor1
        '
        Me.AppointmentEditor1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.AppointmentEditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AppointmentEditor1.EnableTimeValue = True
        Me.AppointmentEditor1.Location = New System.Drawing.Point(3, 0)
        Me.AppointmentEditor1.Name = "AppointmentEditor1"
        Me.AppointmentEditor1.Size = New System.Drawing.Size(195, 117)
        Me.AppointmentEditor1.TabIndex = 0
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.CalendarEntryProperties1)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Padding = New System.Windows.Forms.Padding(3)
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(201, 590)
        '
        'CalendarEntryProperties1
        '
        Me.CalendarEntryProperties1.BackColor = System.Drawing.Color.FromArgb(CType(CType(93, Byte), Integer), CType(CType(139, Byte), Integer), CType(CType(201, Byte), Integer))
        Me.CalendarEntryProperties1.DefaultValueVisible = True
        Me.CalendarEntryProperties1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CalendarEntryProperties1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.CalendarEntryProperties1.Location = New System.Drawing.Point(3, 3)
        Me.CalendarEntryProperties1.Name = "CalendarEntryProperties1"
        Me.CalendarEntryProperties1.Padding = New System.Windows.Forms.Padding(1)
        Me.CalendarEntryProperties1.PriorityVisible = False
        Me.CalendarEntryProperties1.Size = New System.Drawing.Size(195, 584)
        Me.CalendarEntryProperties1.TabIndex = 0
        '
        'UltraTabControl1
        '
        Me.UltraTabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl2)
        Me.UltraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraTabControl1.Location = New System.Drawing.Point(0, 3)
        Me.UltraTabControl1.Name = "UltraTabControl1"
        Me.UltraTabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.UltraTabControl1.Size = New System.Drawing.Size(203, 617)
        Me.UltraTabControl1.TabIndex = 0
        Me.UltraTabControl1.TabPadding = New System.Drawing.Size(3, 3)
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "Events"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "Properties"
        Me.UltraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        Me.UltraTabControl1.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(201, 590)
        '
        'PanelPaddingBacground
        '
        Me.PanelPaddingBacground.Controls.Add(Me.UltraTabControl1)
        Me.PanelPaddingBacground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelPaddingBacground.Location = New System.Drawing.Point(0, 0)
        Me.PanelPaddingBacground.Name = "PanelPaddingBacground"
        Me.PanelPaddingBacground.Padding = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.PanelPaddingBacground.Size = New System.Drawing.Size(206, 623)
        Me.PanelPaddingBacground.TabIndex = 1
        '
        'TableEventEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PanelPaddingBacground)
        Me.Name = "TableEventEditor"
        Me.Size = New System.Drawing.Size(206, 623)
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.PanelPaddingDayView.ResumeLayout(False)
        CType(Me.UltraDayView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPaddingGroupDateTime.ResumeLayout(False)
        Me.UltraTabPageControl2.ResumeLayout(False)
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabControl1.ResumeLayout(False)
        Me.PanelPaddingBacground.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UltraTabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents PanelPaddingDayView As System.Windows.Forms.Panel
    Friend WithEvents UltraDayView1 As Infragistics.Win.UltraWinSchedule.UltraDayView
    Friend WithEvents UltraCalendarInfo1 As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo
    Friend WithEvents UltraCalendarLook1 As Infragistics.Win.UltraWinSchedule.UltraCalendarLook
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents PanelPaddingGroupDateTime As System.Windows.Forms.Panel
    Friend WithEvents PanelPaddingBacground As System.Windows.Forms.Panel
    Friend WithEvents AppointmentEditor1 As Braretix.Scheduler.AppointmentEditor
    Friend WithEvents CalendarEntryProperties1 As CalendarEntryProperties
End Class
End Namespace
