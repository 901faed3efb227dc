Imports Braretix.Win.Controls
Namespace Runtime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HistoryMessageLogger
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HistoryMessageLogger))
    Me.imgSeverity = New System.Windows.Forms.ImageList(Me.components)
    Me.sfdFile = New System.Windows.Forms.SaveFileDialog()
    Me.chkShowAutomatically = New Braretix.Win.Controls.CheckBox()
    Me.btnClear = New Braretix.Win.Controls.Button()
    Me.btnSaveToFile = New Braretix.Win.Controls.Button()
    Me.btnClose = New Braretix.Win.Controls.Button()
    Me.lvwMessages = New Braretix.Win.Controls.ListView()
    Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
    Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
    Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.btnInfo = New Braretix.Win.Controls.Button()
    Me.SuspendLayout()
    '
    'imgSeverity
    '
    Me.imgSeverity.ImageStream = CType(resources.GetObject("imgSeverity.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.imgSeverity.TransparentColor = System.Drawing.Color.Transparent
    Me.imgSeverity.Images.SetKeyName(0, "INFO.ICO")
    Me.imgSeverity.Images.SetKeyName(1, "warning.ico")
    Me.imgSeverity.Images.SetKeyName(2, "error.ico")
    '
    'sfdFile
    '
    Me.sfdFile.Filter = "Text Files (*.txt)|*.txt|CSV Files (*.csv)|*.csv"
    Me.sfdFile.Title = "Choose File Location"
    '
    'chkShowAutomatically
    '
    Me.chkShowAutomatically.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.chkShowAutomatically.AutoSize = True
    Me.chkShowAutomatically.Checked = True
    Me.chkShowAutomatically.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chkShowAutomatically.Location = New System.Drawing.Point(12, 258)
    Me.chkShowAutomatically.Name = "chkShowAutomatically"
    Me.chkShowAutomatically.Size = New System.Drawing.Size(117, 17)
    Me.chkShowAutomatically.TabIndex = 1
    Me.chkShowAutomatically.Text = "Show automatically"
    Me.ToolTip1.SetToolTip(Me.chkShowAutomatically, resources.GetString("chkShowAutomatically.ToolTip"))
    Me.chkShowAutomatically.UseVisualStyleBackColor = True
    '
    'btnClear
    '
    Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnClear.Location = New System.Drawing.Point(389, 254)
    Me.btnClear.Name = "btnClear"
    Me.btnClear.Size = New System.Drawing.Size(91, 23)
    Me.btnClear.TabIndex = 3
    Me.btnClear.Text = "Clear"
    Me.btnClear.UseVisualStyleBackColor = True
    '
    'btnSaveToFile
    '
    Me.btnSaveToFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnSaveToFile.Location = New System.Drawing.Point(486, 254)
    Me.btnSaveToFile.Name = "btnSaveToFile"
    Me.btnSaveToFile.Size = New System.Drawing.Size(91, 23)
    Me.btnSaveToFile.TabIndex = 4
    Me.btnSaveToFile.Text = "Save To File..."
    Me.btnSaveToFile.UseVisualStyleBackColor = True
    '
    'btnClose
    '
    Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnClose.Location = New System.Drawing.Point(583, 254)
    Me.btnClose.Name = "btnClose"
    Me.btnClose.Size = New System.Drawing.Size(91, 23)
    Me.btnClose.TabIndex = 5
    Me.btnClose.Text = "Close"
    Me.btnClose.UseVisualStyleBackColor = True
    '
    'lvwMessages
    '
    Me.lvwMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lvwMessages.AutoSortColumns = True
    Me.lvwMessages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
    Me.lvwMessages.FullRowSelect = True
    Me.lvwMessages.HideSelection = False
    Me.lvwMessages.Location = New System.Drawing.Point(12, 12)
    Me.lvwMessages.MultiSelect = False
    Me.lvwMessages.Name = "lvwMessages"
    Me.lvwMessages.ShowItemToolTips = True
    Me.lvwMessages.Size = New System.Drawing.Size(662, 236)
    Me.lvwMessages.SmallImageList = Me.imgSeverity
    Me.lvwMessages.TabIndex = 0
    Me.lvwMessages.UseCompatibleStateImageBehavior = False
    Me.lvwMessages.View = System.Windows.Forms.View.Details
    '
    'ColumnHeader1
    '
    Me.ColumnHeader1.Text = "Date"
    Me.ColumnHeader1.Width = 123
    '
    'ColumnHeader2
    '
    Me.ColumnHeader2.Text = "Message"
    Me.ColumnHeader2.Width = 310
    '
    'ColumnHeader3
    '
    Me.ColumnHeader3.Text = "Location"
    Me.ColumnHeader3.Width = 199
    '
    'ToolTip1
    '
    Me.ToolTip1.AutoPopDelay = 60000
    Me.ToolTip1.InitialDelay = 500
    Me.ToolTip1.IsBalloon = True
    Me.ToolTip1.ReshowDelay = 100
    Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
    Me.ToolTip1.ToolTipTitle = "Information"
    '
    'btnInfo
    '
    Me.btnInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnInfo.Enabled = False
    Me.btnInfo.Location = New System.Drawing.Point(292, 254)
    Me.btnInfo.Name = "btnInfo"
    Me.btnInfo.Size = New System.Drawing.Size(91, 23)
    Me.btnInfo.TabIndex = 2
    Me.btnInfo.Text = "Info..."
    Me.btnInfo.UseVisualStyleBackColor = True
    '
    'HistoryMessageLogger
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(686, 283)
    Me.Controls.Add(Me.btnInfo)
    Me.Controls.Add(Me.chkShowAutomatically)
    Me.Controls.Add(Me.btnClear)
    Me.Controls.Add(Me.btnSaveToFile)
    Me.Controls.Add(Me.btnClose)
    Me.Controls.Add(Me.lvwMessages)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MinimumSize = New System.Drawing.Size(450, 200)
    Me.Name = "HistoryMessageLogger"
    Me.Text = "Message History"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lvwMessages As Braretix.Win.Controls.ListView
  Friend WithEvents btnClose As Braretix.Win.Controls.Button
  Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
  Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
  Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
  Friend WithEvents btnSaveToFile As Braretix.Win.Controls.Button
  Friend WithEvents btnClear As Braretix.Win.Controls.Button
  Friend WithEvents chkShowAutomatically As Braretix.Win.Controls.CheckBox
  Friend WithEvents imgSeverity As System.Windows.Forms.ImageList
  Friend WithEvents sfdFile As System.Windows.Forms.SaveFileDialog
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents btnInfo As Braretix.Win.Controls.Button
End Class
End Namespace
