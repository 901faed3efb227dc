Imports Braretix.Network.Win

Namespace UIPlatforms.Common
Public Class LabeledPropertyGroupPanelEventArgs
    Inherits EventArgs

    Public Sub New(ByVal group As LabeledPropertyGroupPanel)
        Me.m_Group = group
    End Sub

    Private m_Group As LabeledPropertyGroupPanel
    Public ReadOnly Property Group() As LabeledPropertyGroupPanel
        Get
            Return Me.m_Group
        End Get
    End Property
End Class
End Namespace
