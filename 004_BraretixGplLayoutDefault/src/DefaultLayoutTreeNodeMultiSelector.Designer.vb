<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultLayoutTreeNodeMultiSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                m_LayoutTree = Nothing
                m_SelectedNodes = Nothing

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
        Me.utLayoutNodes = New Infragistics.Win.UltraWinTree.UltraTree()
        CType(Me.utLayoutNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'utLayoutNodes
        '
        Me.utLayoutNodes.DisplayStyle = Infragistics.Win.UltraWinTree.UltraTreeDisplayStyle.WindowsVista
        Me.utLayoutNodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utLayoutNodes.HideSelection = False
        Me.utLayoutNodes.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.utLayoutNodes.Location = New System.Drawing.Point(0, 0)
        Me.utLayoutNodes.Name = "utLayoutNodes"
        Me.utLayoutNodes.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        Me.utLayoutNodes.ShowLines = False
        Me.utLayoutNodes.Size = New System.Drawing.Size(150, 150)
        Me.utLayoutNodes.TabIndex = 3
        '
        'DefaultLayoutTreeNodeSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.utLayoutNodes)
        Me.Name = "DefaultLayoutTreeNodeSelector"
        CType(Me.utLayoutNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utLayoutNodes As Infragistics.Win.UltraWinTree.UltraTree
End Class
