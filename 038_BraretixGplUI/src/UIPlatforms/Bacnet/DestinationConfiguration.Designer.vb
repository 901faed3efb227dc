Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DestinationConfiguration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DestinationConfiguration))
        Dim PopupMenuTool1 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("NotificationClassesPopupMenu")
        Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.npeProcessId = New Braretix.Network.Win.NumericPropertyEditor
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor
        Me.BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor
        Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlEventEnable = New System.Windows.Forms.Panel
        Me.bpeSat = New Braretix.Network.Win.BooleanPropertyEditor
        Me.bpeFri = New Braretix.Network.Win.BooleanPropertyEditor
        Me.bpeThu = New Braretix.Network.Win.BooleanPropertyEditor
        Me.bpeWed = New Braretix.Network.Win.BooleanPropertyEditor
        Me.bpeTue = New Braretix.Network.Win.BooleanPropertyEditor
        Me.bpeMon = New Braretix.Network.Win.BooleanPropertyEditor
        Me.Label3 = New System.Windows.Forms.Label
        Me.bpeSun = New Braretix.Network.Win.BooleanPropertyEditor
        Me.ogbConfiguration = New Braretix.Network.Win.ObjectGroupBox
        Me.BooleanPropertyEditor4 = New Braretix.Network.Win.BooleanPropertyEditor
        Me.startDateTimePicker = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.endDateTimePicker = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.rcRecipient = New Braretix.Gpl.UI.UIPlatforms.Bacnet.RecipientConfigurator
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeProcessId, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnlEventEnable.SuspendLayout()
        Me.ogbConfiguration.SuspendLayout()
        CType(Me.startDateTimePicker, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.endDateTimePicker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(356, 362)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(153, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(70, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(79, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(70, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        '_DestinationConfiguration_Toolbars_Dock_Area_Top
        '
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.Name = "_DestinationConfiguration_Toolbars_Dock_Area_Top"
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(520, 0)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
        '
        'utmMain
        '
        Me.utmMain.DesignerFlags = 1
        Me.utmMain.DockWithinContainer = Me
        Me.utmMain.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.utmMain.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.utmMain.ShowFullMenusDelay = 500
        Me.utmMain.ShowQuickCustomizeButton = False
        Me.utmMain.ShowToolTips = False
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2007
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar1.Settings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        UltraToolbar1.Text = "Main"
        UltraToolbar1.Visible = False
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Appearance1.Image = CType(resources.GetObject("Appearance1.Image"), Object)
        ButtonTool1.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
        ButtonTool1.SharedPropsInternal.Caption = "Rename"
        ButtonTool1.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F2
        PopupMenuTool1.SharedPropsInternal.Caption = "NotificationClasses"
        PopupMenuTool1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool2})
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, PopupMenuTool1})
        '
        '_DestinationConfiguration_Toolbars_Dock_Area_Bottom
        '
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 403)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.Name = "_DestinationConfiguration_Toolbars_Dock_Area_Bottom"
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(520, 0)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        '_DestinationConfiguration_Toolbars_Dock_Area_Left
        '
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.Name = "_DestinationConfiguration_Toolbars_Dock_Area_Left"
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 403)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_DestinationConfiguration_Toolbars_Dock_Area_Right
        '
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(520, 0)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.Name = "_DestinationConfiguration_Toolbars_Dock_Area_Right"
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 403)
        Me._DestinationConfiguration_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        'npeProcessId
        '
        Me.npeProcessId.EditingControlWidth = 90
        Me.npeProcessId.Location = New System.Drawing.Point(14, 105)
        Me.npeProcessId.MaximumValue = 4294967295.0R
        Me.npeProcessId.MinimumValue = 0
        Me.npeProcessId.Name = "npeProcessId"
        Me.npeProcessId.ObjectQuery = "ProcessIdentifier"
        Me.npeProcessId.PropertyName = "Process identifier:"
        Me.npeProcessId.RangeVisible = False
        Me.npeProcessId.Size = New System.Drawing.Size(448, 23)
        Me.npeProcessId.TabIndex = 24
        Me.npeProcessId.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.BooleanPropertyEditor1)
        Me.Panel1.Controls.Add(Me.BooleanPropertyEditor3)
        Me.Panel1.Controls.Add(Me.BooleanPropertyEditor2)
        Me.Panel1.Location = New System.Drawing.Point(14, 160)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(478, 24)
        Me.Panel1.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(1, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(61, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Transitions:"
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.AutoSizePropertyName = False
        Me.BooleanPropertyEditor1.DesignEditingControlsLeftOffset = 71
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(109, -2)
        Me.BooleanPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "EventTransitionBits/Bits(7)"
        Me.BooleanPropertyEditor1.PropertyName = "To offnormal"
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(94, 25)
        Me.BooleanPropertyEditor1.TabIndex = 1
        '
        'BooleanPropertyEditor3
        '
        Me.BooleanPropertyEditor3.AutoSizePropertyName = False
        Me.BooleanPropertyEditor3.DesignEditingControlsLeftOffset = 58
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(273, -2)
        Me.BooleanPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "EventTransitionBits/Bits(5)"
        Me.BooleanPropertyEditor3.PropertyName = "To normal "
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(76, 25)
        Me.BooleanPropertyEditor3.TabIndex = 3
        '
        'BooleanPropertyEditor2
        '
        Me.BooleanPropertyEditor2.AutoSizePropertyName = False
        Me.BooleanPropertyEditor2.DesignEditingControlsLeftOffset = 47
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(202, -2)
        Me.BooleanPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "EventTransitionBits/Bits(6)"
        Me.BooleanPropertyEditor2.PropertyName = "To fault"
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(74, 25)
        Me.BooleanPropertyEditor2.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "End time:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 57)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Start time:"
        '
        'pnlEventEnable
        '
        Me.pnlEventEnable.Controls.Add(Me.bpeSat)
        Me.pnlEventEnable.Controls.Add(Me.bpeFri)
        Me.pnlEventEnable.Controls.Add(Me.bpeThu)
        Me.pnlEventEnable.Controls.Add(Me.bpeWed)
        Me.pnlEventEnable.Controls.Add(Me.bpeTue)
        Me.pnlEventEnable.Controls.Add(Me.bpeMon)
        Me.pnlEventEnable.Controls.Add(Me.Label3)
        Me.pnlEventEnable.Controls.Add(Me.bpeSun)
        Me.pnlEventEnable.Location = New System.Drawing.Point(11, 25)
        Me.pnlEventEnable.Name = "pnlEventEnable"
        Me.pnlEventEnable.Size = New System.Drawing.Size(481, 24)
        Me.pnlEventEnable.TabIndex = 15
        '
        'bpeSat
        '
        Me.bpeSat.AutoSizePropertyName = False
        Me.bpeSat.DesignEditingControlsLeftOffset = 28
        Me.bpeSat.Location = New System.Drawing.Point(425, -2)
        Me.bpeSat.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeSat.Name = "bpeSat"
        Me.bpeSat.ObjectQuery = "ValidDays/Bits(2)"
        Me.bpeSat.PropertyName = "Sat"
        Me.bpeSat.Size = New System.Drawing.Size(50, 25)
        Me.bpeSat.TabIndex = 7
        '
        'bpeFri
        '
        Me.bpeFri.AutoSizePropertyName = False
        Me.bpeFri.DesignEditingControlsLeftOffset = 23
        Me.bpeFri.Location = New System.Drawing.Point(377, -2)
        Me.bpeFri.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeFri.Name = "bpeFri"
        Me.bpeFri.ObjectQuery = "ValidDays/Bits(3)"
        Me.bpeFri.PropertyName = "Fri"
        Me.bpeFri.Size = New System.Drawing.Size(50, 25)
        Me.bpeFri.TabIndex = 6
        '
        'bpeThu
        '
        Me.bpeThu.AutoSizePropertyName = False
        Me.bpeThu.DesignEditingControlsLeftOffset = 30
        Me.bpeThu.Location = New System.Drawing.Point(323, -2)
        Me.bpeThu.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeThu.Name = "bpeThu"
        Me.bpeThu.ObjectQuery = "ValidDays/Bits(4)"
        Me.bpeThu.PropertyName = "Thu"
        Me.bpeThu.Size = New System.Drawing.Size(47, 25)
        Me.bpeThu.TabIndex = 5
        '
        'bpeWed
        '
        Me.bpeWed.AutoSizePropertyName = False
        Me.bpeWed.DesignEditingControlsLeftOffset = 33
        Me.bpeWed.Location = New System.Drawing.Point(266, -2)
        Me.bpeWed.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeWed.Name = "bpeWed"
        Me.bpeWed.ObjectQuery = "ValidDays/Bits(5)"
        Me.bpeWed.PropertyName = "Wed"
        Me.bpeWed.Size = New System.Drawing.Size(52, 25)
        Me.bpeWed.TabIndex = 4
        '
        'bpeTue
        '
        Me.bpeTue.AutoSizePropertyName = False
        Me.bpeTue.DesignEditingControlsLeftOffset = 30
        Me.bpeTue.Location = New System.Drawing.Point(214, -2)
        Me.bpeTue.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeTue.Name = "bpeTue"
        Me.bpeTue.ObjectQuery = "ValidDays/Bits(6)"
        Me.bpeTue.PropertyName = "Tue"
        Me.bpeTue.Size = New System.Drawing.Size(47, 25)
        Me.bpeTue.TabIndex = 3
        '
        'bpeMon
        '
        Me.bpeMon.AutoSizePropertyName = False
        Me.bpeMon.DesignEditingControlsLeftOffset = 30
        Me.bpeMon.Location = New System.Drawing.Point(162, -2)
        Me.bpeMon.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeMon.Name = "bpeMon"
        Me.bpeMon.ObjectQuery = "ValidDays/Bits(7)"
        Me.bpeMon.PropertyName = "Mon"
        Me.bpeMon.Size = New System.Drawing.Size(47, 25)
        Me.bpeMon.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Days of week:"
        '
        'bpeSun
        '
        Me.bpeSun.AutoSizePropertyName = False
        Me.bpeSun.DesignEditingControlsLeftOffset = 30
        Me.bpeSun.Location = New System.Drawing.Point(110, -2)
        Me.bpeSun.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.bpeSun.Name = "bpeSun"
        Me.bpeSun.ObjectQuery = "ValidDays/Bits(1)"
        Me.bpeSun.PropertyName = "Sun"
        Me.bpeSun.Size = New System.Drawing.Size(47, 25)
        Me.bpeSun.TabIndex = 1
        '
        'ogbConfiguration
        '
        Me.ogbConfiguration.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'BooleanPropertyEditor4
        '
        Me.BooleanPropertyEditor4.EditingStyle = Braretix.Network.Win.BooleanEditingStyle.Combobox
        Me.BooleanPropertyEditor4.Location = New System.Drawing.Point(15, 132)
        Me.BooleanPropertyEditor4.Name = "BooleanPropertyEditor4"
        Me.BooleanPropertyEditor4.ObjectQuery = "IssueConfirmedNotifications"
        Me.BooleanPropertyEditor4.OffText = "Unconfirmed"
        Me.BooleanPropertyEditor4.OnText = "Confirmed"
        Me.BooleanPropertyEditor4.PropertyName = "Notifications:"
        Me.BooleanPropertyEditor4.Size = New System.Drawing.Size(320, 23)
        Me.BooleanPropertyEditor4.TabIndex = 25
        '
        'ogbConfiguration
        '
        Me.ogbConfiguration.Controls.Add(Me.startDateTimePicker)
        Me.ogbConfiguration.Controls.Add(Me.endDateTimePicker)
        Me.ogbConfiguration.Controls.Add(Me.BooleanPropertyEditor4)
        Me.ogbConfiguration.Controls.Add(Me.pnlEventEnable)
        Me.ogbConfiguration.Controls.Add(Me.npeProcessId)
        Me.ogbConfiguration.Controls.Add(Me.Label1)
        Me.ogbConfiguration.Controls.Add(Me.Panel1)
        Me.ogbConfiguration.Controls.Add(Me.Label2)
        Me.ogbConfiguration.Location = New System.Drawing.Point(8, 12)
        Me.ogbConfiguration.Name = "ogbConfiguration"
        Me.ogbConfiguration.Size = New System.Drawing.Size(500, 195)
        Me.ogbConfiguration.TabIndex = 26
        Me.ogbConfiguration.TabStop = False
        Me.ogbConfiguration.Text = "Configuration"
        '
        'startDateTimePicker
        '
        Me.startDateTimePicker.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.startDateTimePicker.FormatString = ""
        Me.startDateTimePicker.Location = New System.Drawing.Point(124, 53)
        Me.startDateTimePicker.MaskInput = "{time}"
        Me.startDateTimePicker.Name = "startDateTimePicker"
        Me.startDateTimePicker.Size = New System.Drawing.Size(90, 21)
        Me.startDateTimePicker.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.startDateTimePicker.TabIndex = 27
        '
        'endDateTimePicker
        '
        Me.endDateTimePicker.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.endDateTimePicker.FormatString = ""
        Me.endDateTimePicker.Location = New System.Drawing.Point(124, 80)
        Me.endDateTimePicker.MaskInput = "{time}"
        Me.endDateTimePicker.Name = "endDateTimePicker"
        Me.endDateTimePicker.Size = New System.Drawing.Size(90, 21)
        Me.endDateTimePicker.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.endDateTimePicker.TabIndex = 26
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(476, 84)
        '
        'rcRecipient
        '
        Me.rcRecipient.Location = New System.Drawing.Point(8, 214)
        Me.rcRecipient.MinimumSize = New System.Drawing.Size(375, 135)
        Me.rcRecipient.Name = "rcRecipient"
        Me.rcRecipient.Size = New System.Drawing.Size(500, 135)
        Me.rcRecipient.TabIndex = 36
        '
        'DestinationConfiguration
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(520, 403)
        Me.Controls.Add(Me.rcRecipient)
        Me.Controls.Add(Me.ogbConfiguration)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me._DestinationConfiguration_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._DestinationConfiguration_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._DestinationConfiguration_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._DestinationConfiguration_Toolbars_Dock_Area_Bottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "906")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DestinationConfiguration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Destination Configuration"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeProcessId, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlEventEnable.ResumeLayout(False)
        Me.pnlEventEnable.PerformLayout()
        Me.ogbConfiguration.ResumeLayout(False)
        Me.ogbConfiguration.PerformLayout()
        CType(Me.startDateTimePicker, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.endDateTimePicker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _DestinationConfiguration_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DestinationConfiguration_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DestinationConfiguration_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _DestinationConfiguration_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents pnlEventEnable As System.Windows.Forms.Panel
    Friend WithEvents bpeFri As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents bpeThu As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents bpeWed As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents bpeTue As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents bpeMon As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bpeSun As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents bpeSat As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor3 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor2 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents npeProcessId As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents bpeIssueNotification As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents ogbConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents BooleanPropertyEditor5 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor4 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents endDateTimePicker As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents startDateTimePicker As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents rcRecipient As Braretix.Gpl.UI.UIPlatforms.Bacnet.RecipientConfigurator
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
End Class
End Namespace
