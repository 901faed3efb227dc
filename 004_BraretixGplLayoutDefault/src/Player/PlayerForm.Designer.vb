Imports Infragistics.Win.UltraWinToolbars

Namespace Player
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class PlayerForm
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Me.components IsNot Nothing Then
                        Me.components.Dispose()
                    End If
                End If


                If Me.Application IsNot Nothing _
                    AndAlso Me.Application.ProjectManager IsNot Nothing _
                    AndAlso Me.Application.ProjectManager.Project IsNot Nothing Then
                    RemoveHandler Me.Application.ProjectManager.Project.ProjectChanged, AddressOf Me.OnProjectModified
                End If

                Me.m_ServerStatus.Dispose()
                Me.m_DeviceStatus.Dispose()
                Me.m_NetworkInterfaceStatus.Dispose()
                Me.Application = Nothing
                Me.m_LayoutTemplate = Nothing
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        ''' <summary>
        ''' Required by the Windows Form Designer
        ''' </summary>
        ''' <remarks></remarks>
        Private components As System.ComponentModel.IContainer

        ' NOTE: The following procedure is required by the Windows Form Designer
        ' It can be modified using the Windows Form Designer.  
        ' Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
            Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
            Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
            Dim UltraStatusPanel6 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
            Me._Player_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me.utmPlayer = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
            Me._Player_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me._Player_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me._Player_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
            Me.panPaddingAndMargin = New System.Windows.Forms.Panel
            Me.panTemplate = New System.Windows.Forms.Panel
            Me.usbPlayer = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar
            CType(Me.utmPlayer, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.panPaddingAndMargin.SuspendLayout()
            CType(Me.usbPlayer, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            '_Player_Toolbars_Dock_Area_Left
            '
            Me._Player_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._Player_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._Player_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
            Me._Player_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Player_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 8
            Me._Player_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 55)
            Me._Player_Toolbars_Dock_Area_Left.Name = "_Player_Toolbars_Dock_Area_Left"
            Me._Player_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(8, 522)
            Me._Player_Toolbars_Dock_Area_Left.ToolbarsManager = Me.utmPlayer
            '
            'utmPlayer
            '
            Me.utmPlayer.DesignerFlags = 1
            Me.utmPlayer.DockWithinContainer = Me
            Me.utmPlayer.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
            Me.utmPlayer.Ribbon.Visible = True
            Me.utmPlayer.ShowFullMenusDelay = 500
            '
            '_Player_Toolbars_Dock_Area_Right
            '
            Me._Player_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._Player_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._Player_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
            Me._Player_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Player_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 8
            Me._Player_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(792, 55)
            Me._Player_Toolbars_Dock_Area_Right.Name = "_Player_Toolbars_Dock_Area_Right"
            Me._Player_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(8, 522)
            Me._Player_Toolbars_Dock_Area_Right.ToolbarsManager = Me.utmPlayer
            '
            '_Player_Toolbars_Dock_Area_Top
            '
            Me._Player_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._Player_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._Player_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
            Me._Player_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Player_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
            Me._Player_Toolbars_Dock_Area_Top.Name = "_Player_Toolbars_Dock_Area_Top"
            Me._Player_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(800, 55)
            Me._Player_Toolbars_Dock_Area_Top.ToolbarsManager = Me.utmPlayer
            '
            '_Player_Toolbars_Dock_Area_Bottom
            '
            Me._Player_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._Player_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
            Me._Player_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
            Me._Player_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
            Me._Player_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 577)
            Me._Player_Toolbars_Dock_Area_Bottom.Name = "_Player_Toolbars_Dock_Area_Bottom"
            Me._Player_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(800, 0)
            Me._Player_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.utmPlayer
            '
            'panPaddingAndMargin
            '
            Me.panPaddingAndMargin.Controls.Add(Me.panTemplate)
            Me.panPaddingAndMargin.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panPaddingAndMargin.Location = New System.Drawing.Point(8, 55)
            Me.panPaddingAndMargin.Margin = New System.Windows.Forms.Padding(16)
            Me.panPaddingAndMargin.Name = "panPaddingAndMargin"
            Me.panPaddingAndMargin.Padding = New System.Windows.Forms.Padding(16)
            Me.panPaddingAndMargin.Size = New System.Drawing.Size(784, 522)
            Me.panPaddingAndMargin.TabIndex = 5
            '
            'panTemplate
            '
            Me.panTemplate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.panTemplate.Dock = System.Windows.Forms.DockStyle.Fill
            Me.panTemplate.Location = New System.Drawing.Point(16, 16)
            Me.panTemplate.Name = "panTemplate"
            Me.panTemplate.Size = New System.Drawing.Size(752, 490)
            Me.panTemplate.TabIndex = 0
            '
            'usbPlayer
            '
            Me.usbPlayer.BorderStylePanel = Infragistics.Win.UIElementBorderStyle.Solid
            Me.usbPlayer.Location = New System.Drawing.Point(0, 577)
            Me.usbPlayer.Name = "usbPlayer"
            UltraStatusPanel1.Key = "Info"
            UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
            UltraStatusPanel2.Key = "ServerStatus"
            UltraStatusPanel2.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer
            UltraStatusPanel5.Key = "NetworkInterface"
            UltraStatusPanel5.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
            UltraStatusPanel5.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer
            UltraStatusPanel5.Visible = False
            UltraStatusPanel6.Key = "DeviceStatus"
            UltraStatusPanel6.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer
            Me.usbPlayer.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel5, UltraStatusPanel6})
            Me.usbPlayer.Size = New System.Drawing.Size(800, 23)
            Me.usbPlayer.TabIndex = 10
            Me.usbPlayer.ViewStyle = Infragistics.Win.UltraWinStatusBar.ViewStyle.Office2007
            '
            'PlayerForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(800, 600)
            Me.Controls.Add(Me.panPaddingAndMargin)
            Me.Controls.Add(Me._Player_Toolbars_Dock_Area_Left)
            Me.Controls.Add(Me._Player_Toolbars_Dock_Area_Right)
            Me.Controls.Add(Me._Player_Toolbars_Dock_Area_Bottom)
            Me.Controls.Add(Me.usbPlayer)
            Me.Controls.Add(Me._Player_Toolbars_Dock_Area_Top)
            Me.Name = "PlayerForm"
            Me.Text = "Player"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            CType(Me.utmPlayer, System.ComponentModel.ISupportInitialize).EndInit()
            Me.panPaddingAndMargin.ResumeLayout(False)
            CType(Me.usbPlayer, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents utmPlayer As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
        Friend WithEvents _Player_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents _Player_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents _Player_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents _Player_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents panPaddingAndMargin As System.Windows.Forms.Panel
        Friend WithEvents panTemplate As System.Windows.Forms.Panel
        Friend WithEvents usbPlayer As Infragistics.Win.UltraWinStatusBar.UltraStatusBar

    End Class
End Namespace
