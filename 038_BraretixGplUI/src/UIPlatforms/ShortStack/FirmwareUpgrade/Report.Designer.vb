Namespace UIPlatforms.ShortStack.FirmwareUpgrade
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Report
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Report))
        Me.dgView = New System.Windows.Forms.DataGridView
        Me.network = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Status = New System.Windows.Forms.DataGridViewImageColumn
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Details = New System.Windows.Forms.DataGridViewLinkColumn
        Me.imgObjects = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSaveFile = New System.Windows.Forms.Button
        Me.sfdUpgradeResults = New System.Windows.Forms.SaveFileDialog
        CType(Me.dgView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgView
        '
        Me.dgView.AllowUserToAddRows = False
        Me.dgView.AllowUserToDeleteRows = False
        Me.dgView.AllowUserToResizeRows = False
        Me.dgView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgView.BackgroundColor = System.Drawing.Color.White
        Me.dgView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.network, Me.Status, Me.Description, Me.Details})
        Me.dgView.Location = New System.Drawing.Point(0, 0)
        Me.dgView.Name = "dgView"
        Me.dgView.ReadOnly = True
        Me.dgView.Size = New System.Drawing.Size(918, 308)
        Me.dgView.TabIndex = 0
        '
        'network
        '
        Me.network.HeaderText = "Device path"
        Me.network.Name = "network"
        Me.network.ReadOnly = True
        '
        'Status
        '
        Me.Status.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Status.HeaderText = "     Update status"
        Me.Status.Name = "Status"
        Me.Status.ReadOnly = True
        Me.Status.Width = 110
        '
        'Description
        '
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        '
        'Details
        '
        Me.Details.HeaderText = "Details"
        Me.Details.Name = "Details"
        Me.Details.ReadOnly = True
        '
        'imgObjects
        '
        Me.imgObjects.ImageStream = CType(resources.GetObject("imgObjects.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgObjects.TransparentColor = System.Drawing.Color.Transparent
        Me.imgObjects.Images.SetKeyName(0, "OK.png")
        Me.imgObjects.Images.SetKeyName(1, "Warning.png")
        Me.imgObjects.Images.SetKeyName(2, "Error.png")
        Me.imgObjects.Images.SetKeyName(3, "Info.png")
        '
        'btnSaveFile
        '
        Me.btnSaveFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveFile.Location = New System.Drawing.Point(843, 314)
        Me.btnSaveFile.Name = "btnSaveFile"
        Me.btnSaveFile.Size = New System.Drawing.Size(75, 23)
        Me.btnSaveFile.TabIndex = 1
        Me.btnSaveFile.Text = "Save to File"
        Me.btnSaveFile.UseVisualStyleBackColor = True
        '
        'Report
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnSaveFile)
        Me.Controls.Add(Me.dgView)
        Me.Name = "Report"
        Me.Size = New System.Drawing.Size(918, 340)
        CType(Me.dgView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgView As System.Windows.Forms.DataGridView
    Friend WithEvents imgObjects As System.Windows.Forms.ImageList
    Friend WithEvents btnSaveFile As System.Windows.Forms.Button
    Friend WithEvents sfdUpgradeResults As System.Windows.Forms.SaveFileDialog
    Friend WithEvents network As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Status As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Details As System.Windows.Forms.DataGridViewLinkColumn
End Class
End Namespace
