Namespace Lon

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormatSelector
    Inherits System.Windows.Forms.UserControl

    'Control remplace la méthode de suppression pour nettoyer la liste des composants.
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
        Me.cboFormatFile = New System.Windows.Forms.ComboBox()
        Me.lvwFormats = New Braretix.Win.Controls.ListView()
        Me.ColumnHeaderName = CType(New System.Windows.Forms.ColumnHeader(1), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderField = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderLength = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.grpOptions = New System.Windows.Forms.GroupBox()
        Me.lblFormatsToDisplay = New System.Windows.Forms.Label()
        Me.cboDisplayMode = New System.Windows.Forms.ComboBox()
        Me.chkFormatMatchingLength = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboFormatFile
        '
        Me.cboFormatFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFormatFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFormatFile.FormattingEnabled = True
        Me.cboFormatFile.Location = New System.Drawing.Point(8, 19)
        Me.cboFormatFile.Name = "cboFormatFile"
        Me.cboFormatFile.Size = New System.Drawing.Size(473, 21)
        Me.cboFormatFile.TabIndex = 0
        '
        'lvwFormats
        '
        Me.lvwFormats.Alignment = System.Windows.Forms.ListViewAlignment.SnapToGrid
        Me.lvwFormats.AllowColumnReorder = True
        Me.lvwFormats.AutoArrange = False
        Me.lvwFormats.AutoSortColumns = True
        Me.lvwFormats.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderName, Me.ColumnHeaderField, Me.ColumnHeaderLength})
        Me.lvwFormats.Cursor = System.Windows.Forms.Cursors.Default
        Me.lvwFormats.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwFormats.FullRowSelect = True
        Me.lvwFormats.HideSelection = False
        Me.lvwFormats.Location = New System.Drawing.Point(8, 21)
        Me.lvwFormats.MultiSelect = False
        Me.lvwFormats.Name = "lvwFormats"
        Me.lvwFormats.ShowGroups = False
        Me.lvwFormats.Size = New System.Drawing.Size(473, 181)
        Me.lvwFormats.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwFormats.TabIndex = 2
        Me.lvwFormats.UseCompatibleStateImageBehavior = False
        Me.lvwFormats.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderName
        '
        Me.ColumnHeaderName.Text = "Name"
        Me.ColumnHeaderName.Width = 241
        '
        'ColumnHeaderField
        '
        Me.ColumnHeaderField.Text = "Field"
        Me.ColumnHeaderField.Width = 119
        '
        'ColumnHeaderLength
        '
        Me.ColumnHeaderLength.Text = "Length"
        Me.ColumnHeaderLength.Width = 86
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lvwFormats)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 170)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBox1.Size = New System.Drawing.Size(489, 210)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Formats"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cboFormatFile)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Location = New System.Drawing.Point(0, 109)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(489, 46)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Format File"
        '
        'grpOptions
        '
        Me.grpOptions.Controls.Add(Me.lblFormatsToDisplay)
        Me.grpOptions.Controls.Add(Me.cboDisplayMode)
        Me.grpOptions.Controls.Add(Me.chkFormatMatchingLength)
        Me.grpOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpOptions.Location = New System.Drawing.Point(0, 0)
        Me.grpOptions.Name = "grpOptions"
        Me.grpOptions.Size = New System.Drawing.Size(489, 94)
        Me.grpOptions.TabIndex = 5
        Me.grpOptions.TabStop = False
        Me.grpOptions.Text = "Options"
        '
        'lblFormatsToDisplay
        '
        Me.lblFormatsToDisplay.AutoSize = True
        Me.lblFormatsToDisplay.Location = New System.Drawing.Point(5, 44)
        Me.lblFormatsToDisplay.Name = "lblFormatsToDisplay"
        Me.lblFormatsToDisplay.Size = New System.Drawing.Size(94, 13)
        Me.lblFormatsToDisplay.TabIndex = 5
        Me.lblFormatsToDisplay.Text = "Formats to display:"
        '
        'cboDisplayMode
        '
        Me.cboDisplayMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDisplayMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDisplayMode.FormattingEnabled = True
        Me.cboDisplayMode.Items.AddRange(New Object() {"Network Variables Formats", "Configuration Property Formats", "Both"})
        Me.cboDisplayMode.Location = New System.Drawing.Point(8, 60)
        Me.cboDisplayMode.Name = "cboDisplayMode"
        Me.cboDisplayMode.Size = New System.Drawing.Size(472, 21)
        Me.cboDisplayMode.TabIndex = 0
        '
        'chkFormatMatchingLength
        '
        Me.chkFormatMatchingLength.AutoSize = True
        Me.chkFormatMatchingLength.Location = New System.Drawing.Point(8, 19)
        Me.chkFormatMatchingLength.Name = "chkFormatMatchingLength"
        Me.chkFormatMatchingLength.Size = New System.Drawing.Size(296, 17)
        Me.chkFormatMatchingLength.TabIndex = 4
        Me.chkFormatMatchingLength.Text = "Show only the formats with the same length to the current"
        Me.chkFormatMatchingLength.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 94)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(489, 15)
        Me.Panel1.TabIndex = 6
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 155)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(489, 15)
        Me.Panel2.TabIndex = 7
        '
        'FormatSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.grpOptions)
        Me.Name = "FormatSelector"
        Me.Size = New System.Drawing.Size(489, 380)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.grpOptions.ResumeLayout(False)
        Me.grpOptions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cboFormatFile As System.Windows.Forms.ComboBox
    Friend WithEvents lvwFormats As Braretix.Win.Controls.ListView
    Friend WithEvents ColumnHeaderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderField As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderLength As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkFormatMatchingLength As System.Windows.Forms.CheckBox
    Friend WithEvents lblFormatsToDisplay As System.Windows.Forms.Label
    Friend WithEvents cboDisplayMode As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

End Class
End Namespace
