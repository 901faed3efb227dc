Namespace Utils

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class SelectDeviceMultiple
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

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectDeviceMultiple))
            Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
            Me.OK_Button = New System.Windows.Forms.Button()
            Me.Cancel_Button = New System.Windows.Forms.Button()
            Me.lblNumberOfDevices = New System.Windows.Forms.Label()
            Me.chkFilter = New System.Windows.Forms.CheckBox()
            Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
            Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
            Me.utwNetwork = New Gpl.UI.Utils.NetworkExplorer()
            Me.TableLayoutPanel1.SuspendLayout()
            CType(Me.utwNetwork, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'TableLayoutPanel1
            '
            Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TableLayoutPanel1.ColumnCount = 2
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
            Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
            Me.TableLayoutPanel1.Location = New System.Drawing.Point(309, 404)
            Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
            Me.TableLayoutPanel1.RowCount = 1
            Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
            Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
            Me.TableLayoutPanel1.TabIndex = 3
            '
            'OK_Button
            '
            Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.OK_Button.Location = New System.Drawing.Point(3, 3)
            Me.OK_Button.Name = "OK_Button"
            Me.OK_Button.Size = New System.Drawing.Size(67, 23)
            Me.OK_Button.TabIndex = 0
            Me.OK_Button.Text = "OK"
            '
            'Cancel_Button
            '
            Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
            Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
            Me.Cancel_Button.Name = "Cancel_Button"
            Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
            Me.Cancel_Button.TabIndex = 1
            Me.Cancel_Button.Text = "Cancel"
            '
            'lblNumberOfDevices
            '
            Me.lblNumberOfDevices.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblNumberOfDevices.AutoSize = True
            Me.lblNumberOfDevices.Location = New System.Drawing.Point(9, 396)
            Me.lblNumberOfDevices.Name = "lblNumberOfDevices"
            Me.lblNumberOfDevices.Size = New System.Drawing.Size(91, 13)
            Me.lblNumberOfDevices.TabIndex = 1
            Me.lblNumberOfDevices.Text = "0 device selected"
            '
            'chkFilter
            '
            Me.chkFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.chkFilter.AutoSize = True
            Me.chkFilter.Checked = True
            Me.chkFilter.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkFilter.Location = New System.Drawing.Point(12, 417)
            Me.chkFilter.Name = "chkFilter"
            Me.chkFilter.Size = New System.Drawing.Size(169, 17)
            Me.chkFilter.TabIndex = 2
            Me.chkFilter.Text = "Show only current device type"
            Me.chkFilter.UseVisualStyleBackColor = True
            '
            'ImageList1
            '
            Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
            Me.ImageList1.Images.SetKeyName(0, "Network")
            Me.ImageList1.Images.SetKeyName(1, "SubSystem")
            Me.ImageList1.Images.SetKeyName(2, "DeviceOffline")
            Me.ImageList1.Images.SetKeyName(3, "DeviceNotCommissionned")
            Me.ImageList1.Images.SetKeyName(4, "DeviceOnline")
            '
            'HelpProvider1
            '
            Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
            '
            'utwNetwork
            '
            Me.utwNetwork.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.utwNetwork.DeviceQuery = Nothing
            Me.utwNetwork.HideSelection = False
            Me.utwNetwork.Location = New System.Drawing.Point(12, 12)
            Me.utwNetwork.Name = "utwNetwork"
            Me.utwNetwork.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
            Me.utwNetwork.Size = New System.Drawing.Size(440, 378)
            Me.utwNetwork.TabIndex = 0
            '
            'SelectDeviceMultiple
            '
            Me.AcceptButton = Me.OK_Button
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.Cancel_Button
            Me.ClientSize = New System.Drawing.Size(467, 445)
            Me.Controls.Add(Me.utwNetwork)
            Me.Controls.Add(Me.chkFilter)
            Me.Controls.Add(Me.lblNumberOfDevices)
            Me.Controls.Add(Me.TableLayoutPanel1)
            Me.HelpButton = True
            Me.HelpProvider1.SetHelpKeyword(Me, "54")
            Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(374, 329)
            Me.Name = "SelectDeviceMultiple"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.TableLayoutPanel1.ResumeLayout(False)
            CType(Me.utwNetwork, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents OK_Button As System.Windows.Forms.Button
        Friend WithEvents Cancel_Button As System.Windows.Forms.Button
        Friend WithEvents lblNumberOfDevices As System.Windows.Forms.Label
        Friend WithEvents chkFilter As System.Windows.Forms.CheckBox
        Friend WithEvents utwNetwork As Gpl.UI.Utils.NetworkExplorer
        Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
        Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider

    End Class
End Namespace
