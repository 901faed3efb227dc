Imports Braretix.Shared.Runtime

Namespace Utils
Partial Class NetworkExplorer
    Inherits Infragistics.Win.UltraWinTree.UltraTree

    Friend WithEvents m_ImageList As System.Windows.Forms.ImageList
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NetworkExplorer))
        Me.m_ImageList = New System.Windows.Forms.ImageList(Me.components)
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_ImageList
        '
        If CustomizablePropertyManager.Exists(Me.GetType, "ChangeTreeNodeImages") Then
            Me.ChangeImages()
        Else
            Me.m_ImageList.ImageStream = CType(resources.GetObject("m_ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        End If

        Me.m_ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.m_ImageList.Images.SetKeyName(0, "Network")
        Me.m_ImageList.Images.SetKeyName(1, "DeviceFolder")
        Me.m_ImageList.Images.SetKeyName(2, "SubSystem")
        Me.m_ImageList.Images.SetKeyName(3, "DeviceNotCommissionned")
        Me.m_ImageList.Images.SetKeyName(4, "DeviceOnline")
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
