Imports Braretix.Gpl.Model.CodeLibrary

Namespace Panes.CodeLibrary
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeLibraryNodeSelection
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
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.epMain = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New Braretix.Win.Forms.HelpProvider()
        Me.chkKeepNumbers = New System.Windows.Forms.CheckBox()
        Me.uceLibraryFolder = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.clmMain = New Braretix.Gpl.UI.Panes.CodeLibrary.CodeLibraryManager()
        Me.lnkNewFolder = New System.Windows.Forms.LinkLabel()
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uceLibraryFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(235, 120)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(316, 120)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(75, 24)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(316, 20)
        Me.txtName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Create in:"
        '
        'epMain
        '
        Me.epMain.ContainerControl = Me
        '
        'HelpProvider1
        '
        Me.HelpProvider1.ShowHelpOnHelpButtonClicked = True
        '
        'chkKeepNumbers
        '
        Me.chkKeepNumbers.AutoSize = True
        Me.chkKeepNumbers.Location = New System.Drawing.Point(75, 85)
        Me.chkKeepNumbers.Name = "chkKeepNumbers"
        Me.chkKeepNumbers.Size = New System.Drawing.Size(94, 17)
        Me.chkKeepNumbers.TabIndex = 4
        Me.chkKeepNumbers.Text = "Keep numbers"
        Me.chkKeepNumbers.UseVisualStyleBackColor = True
        '
        'uceLibraryFolder
        '
        Me.uceLibraryFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.BackColor = System.Drawing.SystemColors.Window
        Appearance1.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.uceLibraryFolder.Appearance = Appearance1
        Me.uceLibraryFolder.BackColor = System.Drawing.SystemColors.Window
        Me.uceLibraryFolder.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.uceLibraryFolder.Location = New System.Drawing.Point(75, 53)
        Me.uceLibraryFolder.Name = "uceLibraryFolder"
        Me.uceLibraryFolder.ReadOnly = True
        Me.uceLibraryFolder.Size = New System.Drawing.Size(316, 21)
        Me.uceLibraryFolder.TabIndex = 3
        '
        'clmMain
        '
        Me.clmMain.DisplayLockedLibraries = False
        Me.clmMain.HotTracking = True
        Me.clmMain.Location = New System.Drawing.Point(11, 106)
        Me.clmMain.MultiSelect = True
        Me.clmMain.Name = "clmMain"
        Me.clmMain.ProvideContextMenu = False
        Me.clmMain.ShowFoldersOnly = True
        Me.clmMain.Size = New System.Drawing.Size(53, 37)
        Me.clmMain.TabIndex = 4
        Me.clmMain.Visible = False
        Me.clmMain.WatchFileForChange = True
        '
        'lnkNewFolder
        '
        Me.lnkNewFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkNewFolder.AutoSize = True
        Me.lnkNewFolder.LinkColor = System.Drawing.Color.CornflowerBlue
        Me.lnkNewFolder.Location = New System.Drawing.Point(292, 86)
        Me.lnkNewFolder.Name = "lnkNewFolder"
        Me.lnkNewFolder.Size = New System.Drawing.Size(99, 13)
        Me.lnkNewFolder.TabIndex = 7
        Me.lnkNewFolder.TabStop = True
        Me.lnkNewFolder.Text = "Create new folder..."
        '
        'CodeLibraryNodeSelection
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(414, 155)
        Me.Controls.Add(Me.lnkNewFolder)
        Me.Controls.Add(Me.uceLibraryFolder)
        Me.Controls.Add(Me.chkKeepNumbers)
        Me.Controls.Add(Me.clmMain)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "241")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CodeLibraryNodeSelection"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add To Library"
        CType(Me.epMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uceLibraryFolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents clmMain As CodeLibraryManager
    Friend WithEvents epMain As System.Windows.Forms.ErrorProvider
    Friend WithEvents HelpProvider1 As Braretix.Win.Forms.HelpProvider
    Friend WithEvents chkKeepNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents lnkNewFolder As System.Windows.Forms.LinkLabel
    Private WithEvents uceLibraryFolder As Infragistics.Win.UltraWinEditors.UltraComboEditor
End Class
End Namespace
