' Keeps an ImportItemManager assigned by the caller and, when loaded, points its help provider at
' the application's help file.
Imports Braretix.Scheduler.UI.Managers

Public Class ImportItem

    Public Property Manager() As ImportItemManager
        Get
            Return m_Manager
        End Get
        Set(ByVal value As ImportItemManager)
            m_Manager = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing here assigns this field, so Manager stays Nothing until a caller sets it.
    ''' </summary>
    Private m_Manager As ImportItemManager

    Private Sub ImportItem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This is done in the Load handler, so help requests from this item open the
        ' application-wide help file.
        Me.HelpProvider1.HelpNamespace = Braretix.Scheduler.SchedulerApplication.HelpFileNamePath
    End Sub
End Class
