Namespace Documents.Views
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Class DrawingForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not Me.m_DocumentController Is Nothing Then
                Me.m_DocumentController.Application.RemoveContextMenu(Me.editor)
                RemoveHandler DirectCast(Me.m_DocumentController.Document, Braretix.Gpl.Model.INotifyPropertyChanged).PropertyChanged, AddressOf Me.OnDocumentNameChanged
                If Me.m_DocumentController.Application.DebugActive Then

                    Me.m_DocumentController.Application.DevicePlatform.Debugger.RemoveMonitoredDocument(Me.DocumentController.Document)
                End If
            End If
            Me.m_DocumentController = Nothing
            editor = Nothing

            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
    <System.Diagnostics.DebuggerStepThrough()>  _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DrawingForm))
        Me.editor = New Braretix.Gpl.Graphics.GraphEdit()
        Me.ThumbnailBox1 = New Braretix.Gpl.Graphics.ThumbnailBox()
        Me.lblRunningIndicator = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'editor
        '
        Me.editor.AllowDrop = True
        Me.editor.BackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(174, Byte), Integer))
        Me.editor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.editor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.editor.GridColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.editor.IsBasicLinkMode = False
        Me.editor.Location = New System.Drawing.Point(0, 0)
        Me.editor.LockType = Braretix.Gpl.Graphics.EditorLockType.NoLock
        Me.editor.Name = "editor"
        Me.editor.PageSize = New System.Drawing.Size(1000, 1200)
        Me.editor.ScrollBarLargeChangeRatio = 0.3!
        Me.editor.ScrollBarSmallChangeRatio = 0.5!
        Me.editor.ShapeBackColor = System.Drawing.Color.CornflowerBlue
        Me.editor.ShapeFieldBackColor = System.Drawing.Color.White
        Me.editor.Size = New System.Drawing.Size(599, 565)
        Me.editor.TabIndex = 0
        Me.editor.Visible = False
        '
        'ThumbnailBox1
        '
        Me.ThumbnailBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThumbnailBox1.AutoSize = True
        Me.ThumbnailBox1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.ThumbnailBox1.EditorRegionColor = System.Drawing.Color.FromArgb(CType(CType(50, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ThumbnailBox1.Location = New System.Drawing.Point(458, 0)
        Me.ThumbnailBox1.Name = "ThumbnailBox1"
        Me.ThumbnailBox1.Size = New System.Drawing.Size(114, 107)
        Me.ThumbnailBox1.TabIndex = 1
        '
        'lblRunningIndicator
        '
        Me.lblRunningIndicator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblRunningIndicator.AutoSize = True
        Me.lblRunningIndicator.BackColor = System.Drawing.Color.White
        Me.lblRunningIndicator.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRunningIndicator.ForeColor = System.Drawing.Color.Red
        Me.lblRunningIndicator.Location = New System.Drawing.Point(3, 526)
        Me.lblRunningIndicator.Name = "lblRunningIndicator"
        Me.lblRunningIndicator.Padding = New System.Windows.Forms.Padding(2)
        Me.lblRunningIndicator.Size = New System.Drawing.Size(333, 17)
        Me.lblRunningIndicator.TabIndex = 2
        Me.lblRunningIndicator.Text = "This logic is not currently executed by the device"
        Me.lblRunningIndicator.Visible = False
        '
        'DrawingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(599, 565)
        Me.Controls.Add(Me.lblRunningIndicator)
        Me.Controls.Add(Me.ThumbnailBox1)
        Me.Controls.Add(Me.editor)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DrawingForm"
        Me.Text = "DrawingForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents editor As Graphics.GraphEdit
    Friend WithEvents ThumbnailBox1 As Graphics.ThumbnailBox
    Friend WithEvents lblRunningIndicator As System.Windows.Forms.Label
End Class
End Namespace
