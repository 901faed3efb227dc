<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnumerationPicker
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ScrollBarLook1 As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook()
        Dim SubItemColumn1 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 0")
        Dim SubItemColumn2 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("SubItemColumn 1")
        Me.TextBoxAssembly = New System.Windows.Forms.TextBox()
        Me.GroupBoxAssembly = New Infragistics.Win.Misc.UltraGroupBox()
        Me.ButtonBrowse = New Infragistics.Win.Misc.UltraButton()
        Me.UltraPanel1 = New Infragistics.Win.Misc.UltraPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBoxEnumList = New Infragistics.Win.Misc.UltraGroupBox()
        Me.ListView1 = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.UltraPanel2 = New Infragistics.Win.Misc.UltraPanel()
        Me.ButtonOK = New Infragistics.Win.Misc.UltraButton()
        Me.ButtonCancel = New Infragistics.Win.Misc.UltraButton()
        Me.TimerSelection = New System.Windows.Forms.Timer(Me.components)
        CType(Me.GroupBoxAssembly, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxAssembly.SuspendLayout()
        Me.UltraPanel1.ClientArea.SuspendLayout()
        Me.UltraPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.GroupBoxEnumList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxEnumList.SuspendLayout()
        CType(Me.ListView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel2.ClientArea.SuspendLayout()
        Me.UltraPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxAssembly
        '
        Me.TextBoxAssembly.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAssembly.Location = New System.Drawing.Point(15, 21)
        Me.TextBoxAssembly.Name = "TextBoxAssembly"
        Me.TextBoxAssembly.Size = New System.Drawing.Size(593, 20)
        Me.TextBoxAssembly.TabIndex = 1
        '
        'GroupBoxAssembly
        '
        Me.GroupBoxAssembly.Controls.Add(Me.ButtonBrowse)
        Me.GroupBoxAssembly.Controls.Add(Me.TextBoxAssembly)
        Me.GroupBoxAssembly.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBoxAssembly.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxAssembly.Margin = New System.Windows.Forms.Padding(12)
        Me.GroupBoxAssembly.Name = "GroupBoxAssembly"
        Me.GroupBoxAssembly.Size = New System.Drawing.Size(706, 55)
        Me.GroupBoxAssembly.TabIndex = 4
        Me.GroupBoxAssembly.Text = "Assembly"
        Me.GroupBoxAssembly.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.Location = New System.Drawing.Point(615, 19)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(75, 23)
        Me.ButtonBrowse.TabIndex = 4
        Me.ButtonBrowse.Text = "Browse..."
        '
        'UltraPanel1
        '
        Me.UltraPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'UltraPanel1.ClientArea
        '
        Me.UltraPanel1.ClientArea.Controls.Add(Me.Panel1)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.UltraPanel2)
        Me.UltraPanel1.ClientArea.Controls.Add(Me.GroupBoxAssembly)
        Me.UltraPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraPanel1.Location = New System.Drawing.Point(6, 6)
        Me.UltraPanel1.Margin = New System.Windows.Forms.Padding(12)
        Me.UltraPanel1.Name = "UltraPanel1"
        ScrollBarLook1.ViewStyle = Infragistics.Win.UltraWinScrollBar.ScrollBarViewStyle.Office2007
        Me.UltraPanel1.ScrollBarLook = ScrollBarLook1
        Me.UltraPanel1.Size = New System.Drawing.Size(706, 321)
        Me.UltraPanel1.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBoxEnumList)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 55)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.Panel1.Size = New System.Drawing.Size(706, 230)
        Me.Panel1.TabIndex = 7
        '
        'GroupBoxEnumList
        '
        Me.GroupBoxEnumList.ContentPadding.Bottom = 12
        Me.GroupBoxEnumList.ContentPadding.Left = 12
        Me.GroupBoxEnumList.ContentPadding.Right = 12
        Me.GroupBoxEnumList.ContentPadding.Top = 12
        Me.GroupBoxEnumList.Controls.Add(Me.ListView1)
        Me.GroupBoxEnumList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxEnumList.Location = New System.Drawing.Point(0, 10)
        Me.GroupBoxEnumList.Name = "GroupBoxEnumList"
        Me.GroupBoxEnumList.Size = New System.Drawing.Size(706, 210)
        Me.GroupBoxEnumList.TabIndex = 6
        Me.GroupBoxEnumList.Text = "Enumeration List"
        Me.GroupBoxEnumList.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
        '
        'ListView1
        '
        Me.ListView1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.GroupHeaderMargins.Bottom = 3
        Me.ListView1.GroupHeaderMargins.Left = 12
        Me.ListView1.GroupHeaderMargins.Right = 6
        Me.ListView1.GroupHeaderMargins.Top = 6
        Me.ListView1.GroupHeadersVisible = Infragistics.Win.DefaultableBoolean.[True]
        Me.ListView1.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.[False]
        Me.ListView1.ItemSettings.HideSelection = False
        Me.ListView1.ItemSettings.HotTracking = True
        Me.ListView1.Location = New System.Drawing.Point(15, 28)
        Me.ListView1.MainColumn.Key = "Name"
        Me.ListView1.MainColumn.NullText = "N/A"
        Me.ListView1.MainColumn.Text = "Name"
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(676, 167)
        SubItemColumn1.Key = "SubItemColumn 0"
        SubItemColumn1.Text = "Index"
        SubItemColumn2.Key = "SubItemColumn 1"
        SubItemColumn2.Text = "Display Name"
        Me.ListView1.SubItemColumns.AddRange(New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn() {SubItemColumn1, SubItemColumn2})
        Me.ListView1.TabIndex = 5
        Me.ListView1.Text = "UltraListView1"
        Me.ListView1.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
        Me.ListView1.ViewSettingsDetails.FullRowSelect = True
        '
        'UltraPanel2
        '
        '
        'UltraPanel2.ClientArea
        '
        Me.UltraPanel2.ClientArea.Controls.Add(Me.ButtonOK)
        Me.UltraPanel2.ClientArea.Controls.Add(Me.ButtonCancel)
        Me.UltraPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.UltraPanel2.Location = New System.Drawing.Point(0, 285)
        Me.UltraPanel2.Name = "UltraPanel2"
        Me.UltraPanel2.Size = New System.Drawing.Size(706, 36)
        Me.UltraPanel2.TabIndex = 8
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(534, 7)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "&OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(616, 6)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "&Cancel"
        '
        'TimerSelection
        '
        Me.TimerSelection.Interval = 5
        '
        'EnumerationPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(718, 333)
        Me.Controls.Add(Me.UltraPanel1)
        Me.Name = "EnumerationPicker"
        Me.Padding = New System.Windows.Forms.Padding(6)
        Me.Text = "EnumerationPicker"
        CType(Me.GroupBoxAssembly, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxAssembly.ResumeLayout(False)
        Me.GroupBoxAssembly.PerformLayout()
        Me.UltraPanel1.ClientArea.ResumeLayout(False)
        Me.UltraPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.GroupBoxEnumList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxEnumList.ResumeLayout(False)
        CType(Me.ListView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel2.ClientArea.ResumeLayout(False)
        Me.UltraPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TextBoxAssembly As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxAssembly As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents UltraPanel1 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents ListView1 As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents GroupBoxEnumList As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents UltraPanel2 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents ButtonOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ButtonCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ButtonBrowse As Infragistics.Win.Misc.UltraButton
    Friend WithEvents TimerSelection As System.Windows.Forms.Timer
End Class
