''' <summary>
''' Holds a schedule-type manager supplied by the caller and, on load, points its help provider at
''' the application's help file.
''' </summary>
Public Class ChangeType

#Region "Private variables"
    Private m_Manager As UI.Managers.ChangeScheduleTypeManager
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Set by the caller and returned unchanged, without validation.
    ''' </summary>
    Public Property Manager As UI.Managers.ChangeScheduleTypeManager
        Get
            Return m_Manager
        End Get
        Set(value As UI.Managers.ChangeScheduleTypeManager)
            m_Manager = value

        End Set
    End Property


#End Region

#Region "Event handlers"

    Private Sub ChangeType_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Read at each load, so later path changes reach newly loaded instances.
        HelpProvider1.HelpNamespace = SchedulerApplication.HelpFileNamePath
    End Sub

#End Region
End Class
