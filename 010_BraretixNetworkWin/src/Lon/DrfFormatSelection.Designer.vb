Imports Infragistics.Win.UltraWinEditors

Namespace Lon
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class DrfFormatSelection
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
			Me.Panel2 = New System.Windows.Forms.Panel()
			Me.btnOK = New System.Windows.Forms.Button()
			Me.btnCancel = New System.Windows.Forms.Button()
			Me.FormatSelector1 = New Braretix.Network.Win.Lon.FormatSelector()
			Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
			Me.Panel2.SuspendLayout()
			Me.SuspendLayout()
			'
			'Panel2
			'
			Me.Panel2.Controls.Add(Me.btnOK)
			Me.Panel2.Controls.Add(Me.btnCancel)
			Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
			Me.Panel2.Location = New System.Drawing.Point(0, 427)
			Me.Panel2.Name = "Panel2"
			Me.Panel2.Size = New System.Drawing.Size(550, 45)
			Me.Panel2.TabIndex = 2
			'
			'btnOK
			'
			Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOK.Location = New System.Drawing.Point(384, 10)
			Me.btnOK.Name = "btnOK"
			Me.btnOK.Size = New System.Drawing.Size(75, 23)
			Me.btnOK.TabIndex = 0
			Me.btnOK.Text = "OK"
			Me.btnOK.UseVisualStyleBackColor = True
			'
			'btnCancel
			'
			Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.Location = New System.Drawing.Point(465, 10)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.Size = New System.Drawing.Size(75, 23)
			Me.btnCancel.TabIndex = 1
			Me.btnCancel.Text = "Cancel"
			Me.btnCancel.UseVisualStyleBackColor = True
			'
			'FormatSelector1
			'
			Me.FormatSelector1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
									Or System.Windows.Forms.AnchorStyles.Left) _
									Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.FormatSelector1.Location = New System.Drawing.Point(12, 12)
			Me.FormatSelector1.Name = "FormatSelector1"
			Me.FormatSelector1.ShowCurrentLengthOption = False
			Me.FormatSelector1.Size = New System.Drawing.Size(526, 416)
			Me.FormatSelector1.TabIndex = 3
			Me.FormatSelector1.UseNodeTypeFilter = True
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.Type)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.TypeSet)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.Enumeration)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.EnumerationSet)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.Union)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.UnionSet)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.NVType)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.NVTypeSet)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.SNVTClass)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.SCPTClass)
			Me.FormatSelector1.ValidNodeTypes.Add(Braretix.Network.Data.Lon.Drf.NodeType.SNVTClass)
			'
			'HelpProvider1
			'
			Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
			'
			'DrfFormatSelection
			'
			Me.AcceptButton = Me.btnOK
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.btnCancel
			Me.ClientSize = New System.Drawing.Size(550, 472)
			Me.Controls.Add(Me.FormatSelector1)
			Me.Controls.Add(Me.Panel2)
			Me.HelpButton = True
			Me.HelpProvider1.SetHelpKeyword(Me, "78")
			Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "DrfFormatSelection"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Format Selection"
			Me.Panel2.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub
		Friend WithEvents Panel2 As System.Windows.Forms.Panel
		Friend WithEvents btnOK As System.Windows.Forms.Button
		Friend WithEvents btnCancel As System.Windows.Forms.Button
		Friend WithEvents FormatSelector1 As FormatSelector
		Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider

    End Class

End Namespace
