Namespace UIPlatforms.Bacnet
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotificationClassConfiguration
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim UltraToolbar7 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Main")
        Dim ButtonTool14 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Dim Appearance59 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NotificationClassConfiguration))
        Dim PopupMenuTool3 As Infragistics.Win.UltraWinToolbars.PopupMenuTool = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("NotificationClassesPopupMenu")
        Dim ButtonTool15 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Rename")
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.pnlConfiguration = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.utvNotificationClass = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.ogbClassConfiguration = New Braretix.Network.Win.ObjectGroupBox()
        Me.opClassConfiguration = New Braretix.Network.Win.ObjectPanel()
        Me.npeOffnormalPriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.pnlEventEnable = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BooleanPropertyEditor1 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor3 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.BooleanPropertyEditor2 = New Braretix.Network.Win.BooleanPropertyEditor()
        Me.npeNormalPriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.npeFaultPriority = New Braretix.Network.Win.NumericPropertyEditor()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.opRecipientList = New Braretix.Network.Win.ObjectPanel()
        Me.lnklAddRecipient = New System.Windows.Forms.LinkLabel()
        Me.dgvRecipient = New System.Windows.Forms.DataGridView()
        Me.ClassName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Edit = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Delete = New System.Windows.Forms.DataGridViewImageColumn()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.utmMain = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlConfiguration.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.utvNotificationClass, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.ogbClassConfiguration.SuspendLayout()
        Me.opClassConfiguration.SuspendLayout()
        CType(Me.npeOffnormalPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlEventEnable.SuspendLayout()
        CType(Me.npeNormalPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.npeFaultPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.opRecipientList.SuspendLayout()
        CType(Me.dgvRecipient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(429, 341)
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
        'pnlConfiguration
        '
        Me.pnlConfiguration.Controls.Add(Me.SplitContainer1)
        Me.pnlConfiguration.Controls.Add(Me.ButtonOK)
        Me.pnlConfiguration.Controls.Add(Me.ButtonCancel)
        Me.pnlConfiguration.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlConfiguration.Location = New System.Drawing.Point(0, 0)
        Me.pnlConfiguration.Name = "pnlConfiguration"
        Me.pnlConfiguration.Size = New System.Drawing.Size(594, 382)
        Me.pnlConfiguration.TabIndex = 1
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(13, 12)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        Me.SplitContainer1.Panel1MinSize = 100
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Panel2MinSize = 140
        Me.SplitContainer1.Size = New System.Drawing.Size(569, 323)
        Me.SplitContainer1.SplitterDistance = 178
        Me.SplitContainer1.TabIndex = 1
        Me.SplitContainer1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.utvNotificationClass)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(12, 8, 12, 12)
        Me.GroupBox1.Size = New System.Drawing.Size(178, 323)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Notification Classes"
        '
        'utvNotificationClass
        '
        Me.utmMain.SetContextMenuUltra(Me.utvNotificationClass, "NotificationClassesPopupMenu")
        Me.utvNotificationClass.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utvNotificationClass.HideSelection = False
        Me.utvNotificationClass.Indent = 8
        Me.utvNotificationClass.Location = New System.Drawing.Point(12, 21)
        Me.utvNotificationClass.Name = "utvNotificationClass"
        Me.utvNotificationClass.ShowLines = False
        Me.utvNotificationClass.Size = New System.Drawing.Size(154, 290)
        Me.utvNotificationClass.TabIndex = 0
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.IsSplitterFixed = True
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.ogbClassConfiguration)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.GroupBox3)
        Me.SplitContainer2.Size = New System.Drawing.Size(387, 323)
        Me.SplitContainer2.SplitterDistance = 136
        Me.SplitContainer2.TabIndex = 0
        '
        'ogbClassConfiguration
        '
        Me.ogbClassConfiguration.Controls.Add(Me.opClassConfiguration)
        Me.ogbClassConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ogbClassConfiguration.Location = New System.Drawing.Point(0, 0)
        Me.ogbClassConfiguration.Name = "ogbClassConfiguration"
        Me.ogbClassConfiguration.Size = New System.Drawing.Size(387, 136)
        Me.ogbClassConfiguration.TabIndex = 0
        Me.ogbClassConfiguration.TabStop = False
        Me.ogbClassConfiguration.Text = "Class Configuration"
        '
        'opClassConfiguration
        '
        Me.opClassConfiguration.Controls.Add(Me.npeOffnormalPriority)
        Me.opClassConfiguration.Controls.Add(Me.pnlEventEnable)
        Me.opClassConfiguration.Controls.Add(Me.npeNormalPriority)
        Me.opClassConfiguration.Controls.Add(Me.npeFaultPriority)
        Me.opClassConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.opClassConfiguration.Location = New System.Drawing.Point(3, 16)
        Me.opClassConfiguration.Name = "opClassConfiguration"
        Me.opClassConfiguration.Size = New System.Drawing.Size(381, 117)
        Me.opClassConfiguration.TabIndex = 15
        '
        'npeOffnormalPriority
        '
        Me.npeOffnormalPriority.DesignEditingControlsLeftOffset = 115
        Me.npeOffnormalPriority.EditingControlWidth = 80
        Me.npeOffnormalPriority.Location = New System.Drawing.Point(8, 5)
        Me.npeOffnormalPriority.MaximumValue = 255.0R
        Me.npeOffnormalPriority.MinimumValue = 0R
        Me.npeOffnormalPriority.Name = "npeOffnormalPriority"
        Me.npeOffnormalPriority.ObjectQuery = "Priority/Elements(2)"
        Me.npeOffnormalPriority.PropertyName = "To offnormal priority:"
        Me.npeOffnormalPriority.Size = New System.Drawing.Size(342, 23)
        Me.npeOffnormalPriority.TabIndex = 0
        Me.npeOffnormalPriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
        '
        'pnlEventEnable
        '
        Me.pnlEventEnable.Controls.Add(Me.Label3)
        Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor1)
        Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor3)
        Me.pnlEventEnable.Controls.Add(Me.BooleanPropertyEditor2)
        Me.pnlEventEnable.Location = New System.Drawing.Point(8, 85)
        Me.pnlEventEnable.Name = "pnlEventEnable"
        Me.pnlEventEnable.Size = New System.Drawing.Size(370, 24)
        Me.pnlEventEnable.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Ack required:"
        '
        'BooleanPropertyEditor1
        '
        Me.BooleanPropertyEditor1.AutoSizePropertyName = False
        Me.BooleanPropertyEditor1.DesignEditingControlsLeftOffset = 71
        Me.BooleanPropertyEditor1.Location = New System.Drawing.Point(113, -3)
        Me.BooleanPropertyEditor1.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor1.Name = "BooleanPropertyEditor1"
        Me.BooleanPropertyEditor1.ObjectQuery = "AckRequired/Bits(7)"
        Me.BooleanPropertyEditor1.PropertyName = "To offnormal"
        Me.BooleanPropertyEditor1.Size = New System.Drawing.Size(94, 25)
        Me.BooleanPropertyEditor1.TabIndex = 1
        '
        'BooleanPropertyEditor3
        '
        Me.BooleanPropertyEditor3.AutoSizePropertyName = False
        Me.BooleanPropertyEditor3.DesignEditingControlsLeftOffset = 57
        Me.BooleanPropertyEditor3.Location = New System.Drawing.Point(288, -3)
        Me.BooleanPropertyEditor3.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor3.Name = "BooleanPropertyEditor3"
        Me.BooleanPropertyEditor3.ObjectQuery = "AckRequired/Bits(5)"
        Me.BooleanPropertyEditor3.PropertyName = "To normal "
        Me.BooleanPropertyEditor3.Size = New System.Drawing.Size(76, 25)
        Me.BooleanPropertyEditor3.TabIndex = 3
        '
        'BooleanPropertyEditor2
        '
        Me.BooleanPropertyEditor2.AutoSizePropertyName = False
        Me.BooleanPropertyEditor2.DesignEditingControlsLeftOffset = 47
        Me.BooleanPropertyEditor2.Location = New System.Drawing.Point(213, -3)
        Me.BooleanPropertyEditor2.Margin = New System.Windows.Forms.Padding(6, 0, 3, 0)
        Me.BooleanPropertyEditor2.Name = "BooleanPropertyEditor2"
        Me.BooleanPropertyEditor2.ObjectQuery = "AckRequired/Bits(6)"
        Me.BooleanPropertyEditor2.PropertyName = "To fault"
        Me.BooleanPropertyEditor2.Size = New System.Drawing.Size(74, 25)
        Me.BooleanPropertyEditor2.TabIndex = 2
        '
        'npeNormalPriority
        '
        Me.npeNormalPriority.EditingControlWidth = 80
        Me.npeNormalPriority.Location = New System.Drawing.Point(8, 56)
        Me.npeNormalPriority.MaximumValue = 255.0R
        Me.npeNormalPriority.MinimumValue = 0R
        Me.npeNormalPriority.Name = "npeNormalPriority"
        Me.npeNormalPriority.ObjectQuery = "Priority/Elements(0)"
        Me.npeNormalPriority.PropertyName = "To normal priority:"
        Me.npeNormalPriority.Size = New System.Drawing.Size(342, 23)
        Me.npeNormalPriority.TabIndex = 1
        Me.npeNormalPriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
        '
        'npeFaultPriority
        '
        Me.npeFaultPriority.EditingControlWidth = 80
        Me.npeFaultPriority.Location = New System.Drawing.Point(8, 30)
        Me.npeFaultPriority.MaximumValue = 255.0R
        Me.npeFaultPriority.MinimumValue = 0R
        Me.npeFaultPriority.Name = "npeFaultPriority"
        Me.npeFaultPriority.ObjectQuery = "Priority/Elements(1)"
        Me.npeFaultPriority.PropertyName = "To fault priority:"
        Me.npeFaultPriority.Size = New System.Drawing.Size(342, 23)
        Me.npeFaultPriority.TabIndex = 2
        Me.npeFaultPriority.UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.Hidden
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.opRecipientList)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(12, 8, 12, 12)
        Me.GroupBox3.Size = New System.Drawing.Size(387, 183)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Recipient List"
        '
        'opRecipientList
        '
        Me.opRecipientList.Controls.Add(Me.lnklAddRecipient)
        Me.opRecipientList.Controls.Add(Me.dgvRecipient)
        Me.opRecipientList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.opRecipientList.Location = New System.Drawing.Point(12, 21)
        Me.opRecipientList.Name = "opRecipientList"
        Me.opRecipientList.Size = New System.Drawing.Size(363, 150)
        Me.opRecipientList.TabIndex = 2
        '
        'lnklAddRecipient
        '
        Me.lnklAddRecipient.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnklAddRecipient.AutoSize = True
        Me.lnklAddRecipient.Font = New System.Drawing.Font("Tahoma", 7.0!)
        Me.lnklAddRecipient.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnklAddRecipient.Location = New System.Drawing.Point(272, 137)
        Me.lnklAddRecipient.Name = "lnklAddRecipient"
        Me.lnklAddRecipient.Size = New System.Drawing.Size(87, 12)
        Me.lnklAddRecipient.TabIndex = 3
        Me.lnklAddRecipient.TabStop = True
        Me.lnklAddRecipient.Text = "Add new recipient"
        '
        'dgvRecipient
        '
        Me.dgvRecipient.AllowUserToAddRows = False
        Me.dgvRecipient.AllowUserToDeleteRows = False
        Me.dgvRecipient.AllowUserToResizeColumns = False
        Me.dgvRecipient.AllowUserToResizeRows = False
        Me.dgvRecipient.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvRecipient.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvRecipient.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRecipient.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ClassName, Me.Edit, Me.Delete})
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvRecipient.DefaultCellStyle = DataGridViewCellStyle9
        Me.dgvRecipient.Location = New System.Drawing.Point(2, 2)
        Me.dgvRecipient.MultiSelect = False
        Me.dgvRecipient.Name = "dgvRecipient"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvRecipient.RowHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.dgvRecipient.RowHeadersVisible = False
        Me.dgvRecipient.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRecipient.Size = New System.Drawing.Size(357, 131)
        Me.dgvRecipient.TabIndex = 2
        '
        'ClassName
        '
        Me.ClassName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ClassName.HeaderText = "Name"
        Me.ClassName.Name = "ClassName"
        Me.ClassName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Edit
        '
        Me.Edit.HeaderText = ""
        Me.Edit.Image = CType(resources.GetObject("Edit.Image"), System.Drawing.Image)
        Me.Edit.Name = "Edit"
        Me.Edit.ReadOnly = True
        Me.Edit.Width = 25
        '
        'Delete
        '
        Me.Delete.HeaderText = ""
        Me.Delete.Image = CType(resources.GetObject("Delete.Image"), System.Drawing.Image)
        Me.Delete.Name = "Delete"
        Me.Delete.ReadOnly = True
        Me.Delete.Width = 25
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(426, 347)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "&OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(507, 347)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Top
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Top"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(594, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmMain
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
        Me.utmMain.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.WindowsXPCommandBar
        UltraToolbar7.DockedColumn = 0
        UltraToolbar7.DockedRow = 0
        UltraToolbar7.Settings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar7.Settings.AllowDockBottom = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar7.Settings.AllowDockLeft = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar7.Settings.AllowDockRight = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar7.Settings.AllowFloating = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar7.Settings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        UltraToolbar7.Settings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        UltraToolbar7.Text = "Main"
        UltraToolbar7.Visible = False
        Me.utmMain.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar7})
        Appearance59.Image = CType(resources.GetObject("Appearance44.Image"), Object)
        ButtonTool14.SharedPropsInternal.AppearancesSmall.Appearance = Appearance59
        ButtonTool14.SharedPropsInternal.Caption = "Rename"
        ButtonTool14.SharedPropsInternal.Shortcut = System.Windows.Forms.Shortcut.F2
        PopupMenuTool3.SharedPropsInternal.Caption = "NotificationClasses"
        PopupMenuTool3.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool15})
        Me.utmMain.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool14, PopupMenuTool3})
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 382)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(594, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmMain
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Left"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 382)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmMain
        '
        '_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right
        '
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(594, 0)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Name = "_ConfigureCustomEnumerations_Toolbars_Dock_Area_Right"
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 382)
        Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmMain
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'NotificationClassConfiguration
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(594, 382)
        Me.Controls.Add(Me.pnlConfiguration)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "991")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NotificationClassConfiguration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Notification Class Configuration"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnlConfiguration.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.utvNotificationClass, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.ogbClassConfiguration.ResumeLayout(False)
        Me.opClassConfiguration.ResumeLayout(False)
        CType(Me.npeOffnormalPriority, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlEventEnable.ResumeLayout(False)
        Me.pnlEventEnable.PerformLayout()
        CType(Me.npeNormalPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.npeFaultPriority, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.opRecipientList.ResumeLayout(False)
        Me.opRecipientList.PerformLayout()
        CType(Me.dgvRecipient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utmMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents pnlConfiguration As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents utmMain As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ConfigureCustomEnumerations_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ogbClassConfiguration As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents npeFaultPriority As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeNormalPriority As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeOffnormalPriority As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents pnlEventEnable As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor1 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor3 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents BooleanPropertyEditor2 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents utvNotificationClass As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents opClassConfiguration As Braretix.Network.Win.ObjectPanel
    Friend WithEvents opRecipientList As Braretix.Network.Win.ObjectPanel
    Friend WithEvents lnklAddRecipient As System.Windows.Forms.LinkLabel
    Friend WithEvents dgvRecipient As System.Windows.Forms.DataGridView
    Friend WithEvents ClassName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Edit As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Delete As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
End Class
End Namespace
