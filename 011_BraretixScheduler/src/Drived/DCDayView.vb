' Extends the day view with a settable Manager holding an EventAgent, which this class stores
' without reading or checking it.
Imports Infragistics.Win.UltraWinSchedule
Imports Braretix.Scheduler.UI.Managers

Namespace Drived
Public Class DCDayView
    Inherits Infragistics.Win.UltraWinSchedule.UltraDayView

#Region "Attributes"

    Private m_Manager As EventAgent

#End Region

#Region "Properties"

    Public Property Manager As EventAgent
        Get
            Return m_Manager
        End Get
        Set(ByVal value As EventAgent)
            m_Manager = value
        End Set
    End Property

#End Region

End Class
End Namespace
