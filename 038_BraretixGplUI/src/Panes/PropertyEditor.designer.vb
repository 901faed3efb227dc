Imports VisualHint.SmartPropertyGrid

Namespace Panes
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class PropertyEditor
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
            Me.propertyGrid = New VisualHint.SmartPropertyGrid.PropertyGrid()
            Me.commandsSplitter = New System.Windows.Forms.Splitter()
            Me.actionsPane = New System.Windows.Forms.Panel()
            CType(Me.propertyGrid, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'propertyGrid
            '
            Me.propertyGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.propertyGrid.CommentsHeight = 70
            Me.propertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
            Me.propertyGrid.LazyLoading = True
            Me.propertyGrid.Location = New System.Drawing.Point(0, 0)
            Me.propertyGrid.Name = "propertyGrid"
            Me.propertyGrid.ShowDefaultValues = True
            Me.propertyGrid.Size = New System.Drawing.Size(220, 378)
            Me.propertyGrid.TabIndex = 0
            Me.propertyGrid.ToolbarVisibility = True
            '
            'commandsSplitter
            '
            Me.commandsSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.commandsSplitter.Location = New System.Drawing.Point(0, 378)
            Me.commandsSplitter.Name = "commandsSplitter"
            Me.commandsSplitter.Size = New System.Drawing.Size(220, 3)
            Me.commandsSplitter.TabIndex = 1
            Me.commandsSplitter.TabStop = False
            '
            'actionsPane
            '
            Me.actionsPane.AutoScroll = True
            Me.actionsPane.AutoScrollMargin = New System.Drawing.Size(4, 4)
            Me.actionsPane.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.actionsPane.Location = New System.Drawing.Point(0, 381)
            Me.actionsPane.Name = "actionsPane"
            Me.actionsPane.Size = New System.Drawing.Size(220, 66)
            Me.actionsPane.TabIndex = 2
            '
            'PropertyEditor
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.propertyGrid)
            Me.Controls.Add(Me.commandsSplitter)
            Me.Controls.Add(Me.actionsPane)
            Me.Name = "PropertyEditor"
            Me.Size = New System.Drawing.Size(220, 447)
            CType(Me.propertyGrid, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents propertyGrid As VisualHint.SmartPropertyGrid.PropertyGrid
        Friend WithEvents commandsSplitter As System.Windows.Forms.Splitter
        Friend WithEvents actionsPane As System.Windows.Forms.Panel

    End Class
End Namespace
