Namespace UIPlatforms.NeuronChip
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ModeEditor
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
            Dim ValueEditorItem1 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
            Dim ValueEditorItem2 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
            Dim ValueEditorItem3 As Braretix.Network.Win.Lon.ValueEditorItem = New Braretix.Network.Win.Lon.ValueEditorItem()
            Me.veValue = New Braretix.Network.Win.Lon.ValueEditor()
            Me.veFloatingState = New Braretix.Network.Win.Lon.ValueEditor()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.panel2 = New System.Windows.Forms.Panel()
            Me.objPanel = New Braretix.Network.Win.ObjectPanel()
            Me.veMode = New Braretix.Network.Win.Lon.BitFieldEditor()
            Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
            CType(Me.veValue, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.veFloatingState, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Panel1.SuspendLayout()
            Me.panel2.SuspendLayout()
            Me.objPanel.SuspendLayout()
            CType(Me.veMode, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'veValue
            '
            Me.veValue.AllowComboEditing = False
            Me.veValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.veValue.EditorLeft = 40
            Me.veValue.EditorSize = New System.Drawing.Size(200, 20)
            Me.veValue.FieldName = "Value:"
            Me.veValue.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.veValue.Location = New System.Drawing.Point(3, 3)
            Me.veValue.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
            Me.veValue.Name = "veValue"
            Me.veValue.ObjectQuery = "Value"
            Me.veValue.Size = New System.Drawing.Size(472, 22)
            Me.veValue.TabIndex = 0
            Me.veValue.UnitsVisible = False
            '
            'veFloatingState
            '
            Me.veFloatingState.AllowComboEditing = False
            Me.veFloatingState.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.veFloatingState.CustomEnumEnabled = True
            ValueEditorItem1.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Text
            ValueEditorItem1.DisplayName = "Off"
            ValueEditorItem2.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Text
            ValueEditorItem2.DisplayName = "Close"
            ValueEditorItem2.NumericValue = 1.0R
            ValueEditorItem3.DisplayMode = Braretix.Network.Win.Lon.ValueEditorMode.Text
            ValueEditorItem3.DisplayName = "Open"
            ValueEditorItem3.NumericValue = 2.0R
            Me.veFloatingState.CustomEnumItems.Add(ValueEditorItem1)
            Me.veFloatingState.CustomEnumItems.Add(ValueEditorItem2)
            Me.veFloatingState.CustomEnumItems.Add(ValueEditorItem3)
            Me.veFloatingState.EditorLeft = 40
            Me.veFloatingState.EditorSize = New System.Drawing.Size(140, 20)
            Me.veFloatingState.FieldName = "State:"
            Me.veFloatingState.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.veFloatingState.Location = New System.Drawing.Point(3, 3)
            Me.veFloatingState.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
            Me.veFloatingState.Name = "veFloatingState"
            Me.veFloatingState.ObjectQuery = "Value"
            Me.veFloatingState.RangeVisible = False
            Me.veFloatingState.Size = New System.Drawing.Size(472, 22)
            Me.veFloatingState.TabIndex = 2
            Me.veFloatingState.UnitsVisible = False
            '
            'Panel1
            '
            Me.Panel1.Controls.Add(Me.btnOK)
            Me.Panel1.Controls.Add(Me.btnCancel)
            Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.Panel1.Location = New System.Drawing.Point(0, 68)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(502, 39)
            Me.Panel1.TabIndex = 1
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOK.Location = New System.Drawing.Point(334, 8)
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
            Me.btnCancel.Location = New System.Drawing.Point(415, 8)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 1
            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'panel2
            '
            Me.panel2.Controls.Add(Me.objPanel)
            Me.panel2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panel2.Location = New System.Drawing.Point(0, 0)
            Me.panel2.Name = "panel2"
            Me.panel2.Padding = New System.Windows.Forms.Padding(20)
            Me.panel2.Size = New System.Drawing.Size(502, 68)
            Me.panel2.TabIndex = 0
            '
            'objPanel
            '
            Me.objPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.objPanel.Controls.Add(Me.veMode)
            Me.objPanel.Controls.Add(Me.veValue)
            Me.objPanel.Controls.Add(Me.veFloatingState)
            Me.objPanel.Location = New System.Drawing.Point(12, 12)
            Me.objPanel.Name = "objPanel"
            Me.objPanel.Size = New System.Drawing.Size(478, 63)
            Me.objPanel.TabIndex = 0
            '
            'veMode
            '
            Me.veMode.EditorLeft = 5
            Me.veMode.EditorStyle = Braretix.Network.Win.Lon.BitFieldEditorStyle.RadioButtonHorizontal
            Me.veMode.FieldNameVisible = False
            Me.veMode.LabelOff = "Automatic"
            Me.veMode.LabelOn = "Manual"
            Me.veMode.Location = New System.Drawing.Point(37, 28)
            Me.veMode.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
            Me.veMode.Name = "veMode"
            Me.veMode.ObjectQuery = "Mode"
            Me.veMode.Size = New System.Drawing.Size(174, 24)
            Me.veMode.TabIndex = 1
            '
            'HelpProvider1
            '
            Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
            '
            'ModeEditor
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(502, 107)
            Me.Controls.Add(Me.panel2)
            Me.Controls.Add(Me.Panel1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.HelpButton = True
            Me.HelpProvider1.SetHelpKeyword(Me, "90")
            Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ModeEditor"
            Me.HelpProvider1.SetShowHelp(Me, True)
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Change Mode and Value"
            CType(Me.veValue, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.veFloatingState, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Panel1.ResumeLayout(False)
            Me.panel2.ResumeLayout(False)
            Me.objPanel.ResumeLayout(False)
            CType(Me.veMode, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents panel2 As System.Windows.Forms.Panel
        Friend WithEvents objPanel As Braretix.Network.Win.ObjectPanel
        Friend WithEvents veMode As Braretix.Network.Win.Lon.BitFieldEditor
        Friend WithEvents veValue As Braretix.Network.Win.Lon.ValueEditor
        Friend WithEvents veFloatingState As Braretix.Network.Win.Lon.ValueEditor
        Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    End Class
End Namespace
