Imports Infragistics.Win.UltraWinToolTip

''' <summary>
''' The application's tool tips: one tool tip manager serves every control that shows one.
''' </summary>
Public NotInheritable Class TooltipManager

    Private Shared ReadOnly m_Manager As New UltraToolTipManager()

    Private Sub New()
    End Sub

    Public Shared Sub SetUltraToolTip(ByVal control As Control, ByVal info As UltraToolTipInfo)
        m_Manager.SetUltraToolTip(control, info)
    End Sub

    Public Shared Function GetUltraToolTip(ByVal control As Control) As UltraToolTipInfo
        Return m_Manager.GetUltraToolTip(control)
    End Function

End Class
