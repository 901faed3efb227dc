Imports Braretix.Gpl.Model
Namespace Global.Braretix.Gpl.UIPlatforms.ResourceViewers.IP.SmartSense
  Partial Class SmartSenseConfigurationErrorViewer
    Inherits UserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
      MyBase.Dispose(disposing)
      If Me.m_ErrorGrid IsNot Nothing Then
        Me.m_ErrorGrid = Nothing
      End If

      If Me.m_TreeManager IsNot Nothing Then
        Me.m_TreeManager = Nothing
      End If

    End Sub

    Private WithEvents m_ErrorGrid As DataGridView

  End Class
End Namespace
