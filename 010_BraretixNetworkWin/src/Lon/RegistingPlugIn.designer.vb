Namespace Lon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistingPlugIn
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
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"1", "ECL600", "800083040A840400", "ECL600_gfx_v400", "C:\LonWorks\Import\Braretix"}, -1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"1", "GFX", "Braretix Controls Test", "C:\LNS\GFX"}, -1)
        Me.PanelProgressDatabases = New System.Windows.Forms.Panel()
        Me.LabelDatabasePercent = New System.Windows.Forms.Label()
        Me.LabelDatabase = New System.Windows.Forms.Label()
        Me.ProgressBarDatabase = New System.Windows.Forms.ProgressBar()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.GroupBoxDevices = New System.Windows.Forms.GroupBox()
        Me.CheckBoxDevices = New System.Windows.Forms.CheckBox()
        Me.ListViewDevices = New System.Windows.Forms.ListView()
        Me.ColumnNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnProgramId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnXif = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBoxDatabases = New System.Windows.Forms.GroupBox()
        Me.CheckBoxDatabases = New System.Windows.Forms.CheckBox()
        Me.ListViewDatabases = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PanelProgressTypes = New System.Windows.Forms.Panel()
        Me.LabelDevicePercent = New System.Windows.Forms.Label()
        Me.LabelDevices = New System.Windows.Forms.Label()
        Me.ProgressBarDevices = New System.Windows.Forms.ProgressBar()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.PanelSpliter = New System.Windows.Forms.Panel()
        Me.PanelProgressDatabases.SuspendLayout
        Me.PanelButtons.SuspendLayout
        Me.GroupBoxDevices.SuspendLayout
        Me.GroupBoxDatabases.SuspendLayout
        Me.PanelProgressTypes.SuspendLayout
        Me.SplitContainer1.Panel1.SuspendLayout
        Me.SplitContainer1.Panel2.SuspendLayout
        Me.SplitContainer1.SuspendLayout
        Me.PanelSpliter.SuspendLayout
        Me.SuspendLayout
        '
        'PanelProgressDatabases
        '
        Me.PanelProgressDatabases.Controls.Add(Me.LabelDatabasePercent)
        Me.PanelProgressDatabases.Controls.Add(Me.LabelDatabase)
        Me.PanelProgressDatabases.Controls.Add(Me.ProgressBarDatabase)
        Me.PanelProgressDatabases.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelProgressDatabases.Location = New System.Drawing.Point(0, 375)
        Me.PanelProgressDatabases.Name = "PanelProgressDatabases"
        Me.PanelProgressDatabases.Size = New System.Drawing.Size(707, 58)
        Me.PanelProgressDatabases.TabIndex = 0
        Me.PanelProgressDatabases.Tag = ""
        '
        'LabelDatabasePercent
        '
        Me.LabelDatabasePercent.AutoSize = true
        Me.LabelDatabasePercent.Location = New System.Drawing.Point(19, 3)
        Me.LabelDatabasePercent.Name = "LabelDatabasePercent"
        Me.LabelDatabasePercent.Size = New System.Drawing.Size(24, 13)
        Me.LabelDatabasePercent.TabIndex = 2
        Me.LabelDatabasePercent.Text = "0%:"
        '
        'LabelDatabase
        '
        Me.LabelDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LabelDatabase.Location = New System.Drawing.Point(61, 3)
        Me.LabelDatabase.Margin = New System.Windows.Forms.Padding(3)
        Me.LabelDatabase.Name = "LabelDatabase"
        Me.LabelDatabase.Size = New System.Drawing.Size(613, 13)
        Me.LabelDatabase.TabIndex = 1
        Me.LabelDatabase.Text = "Database:"
        '
        'ProgressBarDatabase
        '
        Me.ProgressBarDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ProgressBarDatabase.Location = New System.Drawing.Point(19, 22)
        Me.ProgressBarDatabase.Name = "ProgressBarDatabase"
        Me.ProgressBarDatabase.Size = New System.Drawing.Size(666, 23)
        Me.ProgressBarDatabase.TabIndex = 0
        Me.ProgressBarDatabase.Value = 100
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.ButtonOK)
        Me.PanelButtons.Controls.Add(Me.ButtonCancel)
        Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButtons.Location = New System.Drawing.Point(0, 433)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(707, 36)
        Me.PanelButtons.TabIndex = 0
        Me.PanelButtons.Tag = ""
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(528, 6)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "&OK"
        Me.ButtonOK.UseVisualStyleBackColor = true
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(609, 6)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = true
        '
        'GroupBoxDevices
        '
        Me.GroupBoxDevices.Controls.Add(Me.CheckBoxDevices)
        Me.GroupBoxDevices.Controls.Add(Me.ListViewDevices)
        Me.GroupBoxDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxDevices.Location = New System.Drawing.Point(8, 8)
        Me.GroupBoxDevices.Name = "GroupBoxDevices"
        Me.GroupBoxDevices.Size = New System.Drawing.Size(691, 168)
        Me.GroupBoxDevices.TabIndex = 2
        Me.GroupBoxDevices.TabStop = false
        Me.GroupBoxDevices.Tag = ""
        Me.GroupBoxDevices.Text = "Device Types Selection"
        '
        'CheckBoxDevices
        '
        Me.CheckBoxDevices.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.CheckBoxDevices.AutoSize = true
        Me.CheckBoxDevices.Location = New System.Drawing.Point(11, 147)
        Me.CheckBoxDevices.Name = "CheckBoxDevices"
        Me.CheckBoxDevices.Size = New System.Drawing.Size(101, 17)
        Me.CheckBoxDevices.TabIndex = 1
        Me.CheckBoxDevices.Text = "Select All/None"
        Me.CheckBoxDevices.UseVisualStyleBackColor = true
        '
        'ListViewDevices
        '
        Me.ListViewDevices.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top  _
            Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ListViewDevices.CheckBoxes = true
        Me.ListViewDevices.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnNumber, Me.ColumnName, Me.ColumnProgramId, Me.ColumnXif, Me.ColumnPath})
        Me.ListViewDevices.FullRowSelect = true
        ListViewItem1.StateImageIndex = 0
        Me.ListViewDevices.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.ListViewDevices.Location = New System.Drawing.Point(11, 19)
        Me.ListViewDevices.Name = "ListViewDevices"
        Me.ListViewDevices.Size = New System.Drawing.Size(668, 122)
        Me.ListViewDevices.TabIndex = 0
        Me.ListViewDevices.UseCompatibleStateImageBehavior = false
        Me.ListViewDevices.View = System.Windows.Forms.View.Details
        '
        'ColumnNumber
        '
        Me.ColumnNumber.Text = "#"
        Me.ColumnNumber.Width = 45
        '
        'ColumnName
        '
        Me.ColumnName.Text = "Name"
        Me.ColumnName.Width = 180
        '
        'ColumnProgramId
        '
        Me.ColumnProgramId.Text = "Program Id"
        Me.ColumnProgramId.Width = 110
        '
        'ColumnXif
        '
        Me.ColumnXif.Text = "Xif"
        Me.ColumnXif.Width = 160
        '
        'ColumnPath
        '
        Me.ColumnPath.Text = "Xif Path"
        Me.ColumnPath.Width = 200
        '
        'GroupBoxDatabases
        '
        Me.GroupBoxDatabases.Controls.Add(Me.CheckBoxDatabases)
        Me.GroupBoxDatabases.Controls.Add(Me.ListViewDatabases)
        Me.GroupBoxDatabases.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxDatabases.Location = New System.Drawing.Point(8, 8)
        Me.GroupBoxDatabases.Name = "GroupBoxDatabases"
        Me.GroupBoxDatabases.Size = New System.Drawing.Size(691, 100)
        Me.GroupBoxDatabases.TabIndex = 3
        Me.GroupBoxDatabases.TabStop = false
        Me.GroupBoxDatabases.Text = "Databases Selection"
        '
        'CheckBoxDatabases
        '
        Me.CheckBoxDatabases.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.CheckBoxDatabases.AutoSize = true
        Me.CheckBoxDatabases.Location = New System.Drawing.Point(11, 77)
        Me.CheckBoxDatabases.Name = "CheckBoxDatabases"
        Me.CheckBoxDatabases.Size = New System.Drawing.Size(101, 17)
        Me.CheckBoxDatabases.TabIndex = 1
        Me.CheckBoxDatabases.Text = "Select All/None"
        Me.CheckBoxDatabases.UseVisualStyleBackColor = true
        '
        'ListViewDatabases
        '
        Me.ListViewDatabases.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top  _
            Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ListViewDatabases.CheckBoxes = true
        Me.ListViewDatabases.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListViewDatabases.FullRowSelect = true
        ListViewItem2.StateImageIndex = 0
        Me.ListViewDatabases.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem2})
        Me.ListViewDatabases.Location = New System.Drawing.Point(11, 19)
        Me.ListViewDatabases.Name = "ListViewDatabases"
        Me.ListViewDatabases.Size = New System.Drawing.Size(668, 52)
        Me.ListViewDatabases.TabIndex = 0
        Me.ListViewDatabases.UseCompatibleStateImageBehavior = false
        Me.ListViewDatabases.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "#"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 120
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Description"
        Me.ColumnHeader3.Width = 120
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Path"
        Me.ColumnHeader4.Width = 260
        '
        'PanelProgressTypes
        '
        Me.PanelProgressTypes.Controls.Add(Me.LabelDevicePercent)
        Me.PanelProgressTypes.Controls.Add(Me.LabelDevices)
        Me.PanelProgressTypes.Controls.Add(Me.ProgressBarDevices)
        Me.PanelProgressTypes.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelProgressTypes.Location = New System.Drawing.Point(0, 304)
        Me.PanelProgressTypes.Name = "PanelProgressTypes"
        Me.PanelProgressTypes.Size = New System.Drawing.Size(707, 71)
        Me.PanelProgressTypes.TabIndex = 4
        Me.PanelProgressTypes.Tag = ""
        '
        'LabelDevicePercent
        '
        Me.LabelDevicePercent.Location = New System.Drawing.Point(19, 5)
        Me.LabelDevicePercent.Name = "LabelDevicePercent"
        Me.LabelDevicePercent.Size = New System.Drawing.Size(36, 27)
        Me.LabelDevicePercent.TabIndex = 2
        Me.LabelDevicePercent.Text = "0%:"
        Me.LabelDevicePercent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelDevices
        '
        Me.LabelDevices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LabelDevices.Location = New System.Drawing.Point(61, 5)
        Me.LabelDevices.Margin = New System.Windows.Forms.Padding(3)
        Me.LabelDevices.Name = "LabelDevices"
        Me.LabelDevices.Size = New System.Drawing.Size(612, 27)
        Me.LabelDevices.TabIndex = 1
        Me.LabelDevices.Text = "Device: "
        Me.LabelDevices.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressBarDevices
        '
        Me.ProgressBarDevices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ProgressBarDevices.Location = New System.Drawing.Point(19, 38)
        Me.ProgressBarDevices.Name = "ProgressBarDevices"
        Me.ProgressBarDevices.Size = New System.Drawing.Size(666, 23)
        Me.ProgressBarDevices.TabIndex = 0
        Me.ProgressBarDevices.Value = 100
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBoxDevices)
        Me.SplitContainer1.Panel1.Padding = New System.Windows.Forms.Padding(8)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBoxDatabases)
        Me.SplitContainer1.Panel2.Padding = New System.Windows.Forms.Padding(8)
        Me.SplitContainer1.Panel2.Tag = "2"
        Me.SplitContainer1.Size = New System.Drawing.Size(707, 304)
        Me.SplitContainer1.SplitterDistance = 184
        Me.SplitContainer1.TabIndex = 5
        Me.SplitContainer1.Tag = ""
        '
        'PanelSpliter
        '
        Me.PanelSpliter.Controls.Add(Me.SplitContainer1)
        Me.PanelSpliter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelSpliter.Location = New System.Drawing.Point(0, 0)
        Me.PanelSpliter.Name = "PanelSpliter"
        Me.PanelSpliter.Size = New System.Drawing.Size(707, 304)
        Me.PanelSpliter.TabIndex = 6
        '
        'RegistingPlugIn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(707, 469)
        Me.Controls.Add(Me.PanelSpliter)
        Me.Controls.Add(Me.PanelProgressTypes)
        Me.Controls.Add(Me.PanelProgressDatabases)
        Me.Controls.Add(Me.PanelButtons)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.MinimumSize = New System.Drawing.Size(300, 210)
        Me.Name = "RegistingPlugIn"
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.Text = "Plug-In Registration"
        Me.TopMost = true
        Me.PanelProgressDatabases.ResumeLayout(false)
        Me.PanelProgressDatabases.PerformLayout
        Me.PanelButtons.ResumeLayout(false)
        Me.GroupBoxDevices.ResumeLayout(false)
        Me.GroupBoxDevices.PerformLayout
        Me.GroupBoxDatabases.ResumeLayout(false)
        Me.GroupBoxDatabases.PerformLayout
        Me.PanelProgressTypes.ResumeLayout(false)
        Me.SplitContainer1.Panel1.ResumeLayout(false)
        Me.SplitContainer1.Panel2.ResumeLayout(false)
        Me.SplitContainer1.ResumeLayout(false)
        Me.PanelSpliter.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents PanelProgressDatabases As System.Windows.Forms.Panel
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelDatabase As System.Windows.Forms.Label
    Friend WithEvents ProgressBarDatabase As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBoxDevices As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxDevices As System.Windows.Forms.CheckBox
    Friend WithEvents ListViewDevices As System.Windows.Forms.ListView
    Friend WithEvents ColumnNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnProgramId As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnXif As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBoxDatabases As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxDatabases As System.Windows.Forms.CheckBox
    Friend WithEvents ListViewDatabases As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents PanelProgressTypes As System.Windows.Forms.Panel
    Friend WithEvents LabelDevices As System.Windows.Forms.Label
    Friend WithEvents ProgressBarDevices As System.Windows.Forms.ProgressBar
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents PanelSpliter As System.Windows.Forms.Panel
    Friend WithEvents LabelDatabasePercent As System.Windows.Forms.Label
    Friend WithEvents LabelDevicePercent As System.Windows.Forms.Label

End Class
End Namespace
