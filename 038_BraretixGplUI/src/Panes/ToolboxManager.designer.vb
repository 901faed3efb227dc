Namespace Panes
Partial Class ToolboxManager
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        m_CursorManager.Dispose()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ToolboxManager))
        Me.UltraExplorerBar1 = New Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnToolboxInfo = New System.Windows.Forms.Button()
        Me.cboLibrary = New System.Windows.Forms.ComboBox()
        CType(Me.UltraExplorerBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraExplorerBar1
        '
        Me.UltraExplorerBar1.AcceptsFocus = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraExplorerBar1.AllowDrop = True
        Me.UltraExplorerBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraExplorerBar1.DrawFilter = New NoFocusDrawFilter()
        Me.UltraExplorerBar1.GroupSettings.AllowDrag = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraExplorerBar1.GroupSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraExplorerBar1.GroupSettings.ItemSort = Infragistics.Win.UltraWinExplorerBar.ItemSortType.None
        Me.UltraExplorerBar1.ItemSettings.AllowDragCopy = Infragistics.Win.UltraWinExplorerBar.ItemDragStyle.None
        Me.UltraExplorerBar1.ItemSettings.AllowDragMove = Infragistics.Win.UltraWinExplorerBar.ItemDragStyle.None
        Me.UltraExplorerBar1.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraExplorerBar1.ItemSettings.Style = Infragistics.Win.UltraWinExplorerBar.ItemStyle.Button
        Me.UltraExplorerBar1.Location = New System.Drawing.Point(0, 27)
        Me.UltraExplorerBar1.Name = "UltraExplorerBar1"
        Me.UltraExplorerBar1.ShowDefaultContextMenu = False
        Me.UltraExplorerBar1.Size = New System.Drawing.Size(230, 448)
        Me.UltraExplorerBar1.Style = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarStyle.Toolbox
        Me.UltraExplorerBar1.TabIndex = 0
        Me.UltraExplorerBar1.ViewStyle = Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarViewStyle.Office2007
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.btnToolboxInfo)
        Me.Panel1.Controls.Add(Me.cboLibrary)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(230, 27)
        Me.Panel1.TabIndex = 1
        Me.Panel1.Text = "Panel1"
        '
        'btnToolboxInfo
        '
        Me.btnToolboxInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnToolboxInfo.FlatAppearance.BorderSize = 0
        Me.btnToolboxInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToolboxInfo.Image = CType(resources.GetObject("btnToolboxInfo.Image"), System.Drawing.Image)
        Me.btnToolboxInfo.Location = New System.Drawing.Point(206, 2)
        Me.btnToolboxInfo.Name = "btnToolboxInfo"
        Me.btnToolboxInfo.Padding = New System.Windows.Forms.Padding(0, 0, 2, 2)
        Me.btnToolboxInfo.Size = New System.Drawing.Size(22, 21)
        Me.btnToolboxInfo.TabIndex = 1
        Me.btnToolboxInfo.TabStop = False
        Me.btnToolboxInfo.UseVisualStyleBackColor = True
        '
        'cboLibrary
        '
        Me.cboLibrary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboLibrary.DisplayMember = "Name"
        Me.cboLibrary.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLibrary.FormattingEnabled = True
        Me.cboLibrary.Location = New System.Drawing.Point(2, 2)
        Me.cboLibrary.Name = "cboLibrary"
        Me.cboLibrary.Size = New System.Drawing.Size(198, 21)
        Me.cboLibrary.TabIndex = 0
        Me.cboLibrary.TabStop = False
        '
        'ToolboxManager
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.UltraExplorerBar1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ToolboxManager"
        Me.Size = New System.Drawing.Size(230, 475)
        CType(Me.UltraExplorerBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UltraExplorerBar1 As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cboLibrary As System.Windows.Forms.ComboBox
    Friend WithEvents btnToolboxInfo As Button
End Class
End Namespace
