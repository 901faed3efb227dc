' Hosts a four-page synchronization wizard and records whether every device synchronized
' successfully. On load it gives the wizard a shared WizardData carrying the manager creator,
' hands each page the application, and pauses the project's task manager. When the wizard closes,
' the form closes and the task manager is started again. Closing the form first captures the
' success flag, then cancels a running wizard and keeps the form open until the wizard reports it
' has stopped.
Imports Braretix.Gpl.UI.Constants
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Project
Imports Braretix.Gpl.Model.Synchronization
Imports NLog
Namespace UIPlatforms.Synchronization
Partial Public Class Synchronization
    ''' <summary>
    ''' Shared with every wizard page during Load, so it must be set before the form is shown.
    ''' </summary>
    Private m_Application As GplApplication

    Private m_SelectionPage As Selection
    Private m_LastScreen As LastScreen
    Private m_Progress As SynchronizationProgress
    Private m_Results As SynchronizationResults
    ''' <summary>
    ''' Re-entrancy guard for Synchronization_FormClosing.
    ''' </summary>
    Private m_Closing As Boolean
    Private m_SynchronizationDoneSuccessfully As Boolean
    Private m_SynchronizationManagerCreator As ISynchronizationManagerCreator

#Region "Properties"

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Property SynchronizationManagerCreator As ISynchronizationManagerCreator
        Get
            ' With no creator assigned, each read builds a new
            ' DefaultSynchronizationManagerCreator without storing it, so two reads give different
            ' instances.
            If m_SynchronizationManagerCreator Is Nothing Then
                Return New DefaultSynchronizationManagerCreator()
            End If
            Return m_SynchronizationManagerCreator
        End Get
        Set(ByVal value As ISynchronizationManagerCreator)
            m_SynchronizationManagerCreator = value
        End Set
    End Property

    Public ReadOnly Property SynchronizationDoneSuccessfully As Boolean
        Get
            Return m_SynchronizationDoneSuccessfully
        End Get
    End Property

    ''' <summary>
    ''' The ID of the current help topic
    ''' </summary>
    Public Property HelpKeyword() As String
        Get
            Return HelpProvider1.GetHelpKeyword(Me)
        End Get
        Set(ByVal value As String)
            HelpProvider1.SetHelpKeyword(Me, value)
        End Set
    End Property

#End Region

#Region "Event"

    Private Sub Synchronization_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Skips nested close requests raised while cancelling; the Finally clears the flag so a
        ' later close attempt runs again.
        If Not m_Closing Then
            m_Closing = True
            ' Read before Cancel, from the device results already held in the wizard data.
            m_SynchronizationDoneSuccessfully = QuerySynchronizationDoneSuccessfully()
            Try
                If Not wmSynchronization.Stopped Then
                    wmSynchronization.Cancel()
                End If
                ' If Cancel has not yet stopped the wizard, the close is refused and the form
                ' stays open.
                e.Cancel = Not wmSynchronization.Stopped
            Finally
                m_Closing = False
            End Try
        End If
    End Sub

    Private Sub Synchronization_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        Dim data As New WizardData
        ' The creator is read once here, so a default creator is fixed for this wizard run.
        data.SynchronizationManagerCreator = SynchronizationManagerCreator
        wmSynchronization.SetData(Of WizardData)(data)

        m_SelectionPage = New Selection()
        m_SelectionPage.Application = Application

        m_Progress = New SynchronizationProgress()
        m_Progress.Application = Application


        m_Results = New SynchronizationResults()
        m_Results.Application = Application

        m_LastScreen = New LastScreen()
        m_LastScreen.Application = Application

        ' All four pages share the same Application and are added in the order selection,
        ' progress, results, last screen.
        wmSynchronization.AddPage(m_SelectionPage)
        wmSynchronization.AddPage(m_Progress)
        wmSynchronization.AddPage(m_Results)
        wmSynchronization.AddPage(m_LastScreen)

        ' Stays paused for the wizard's lifetime; within this form only AfterClose starts the task
        ' manager again.
        Application.ProjectManager.Project.TaskManager.Pause()
    End Sub

    Private Sub WizardManager1_AfterClose(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wmSynchronization.AfterClose
        Me.Close()
        ' Restarted after Close, so the task manager stays paused if the form is closed while the
        ' wizard's AfterClose never fires.
        Application.ProjectManager.Project.TaskManager.Start()
    End Sub

    Private Sub WizardManager1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles wmSynchronization.Disposed
        ' Disposal of the wizard manager also closes the form, which passes through FormClosing.
        Me.Close()
    End Sub


#End Region

#Region "Methods"

    Private Function QuerySynchronizationDoneSuccessfully() As Boolean
        Dim data = wmSynchronization.GetData(Of WizardData)
        ' Missing results count as failure, while an empty collection skips the loop and returns
        ' True.
        If data.DeviceResults Is Nothing Then
            Return False
        End If

        For Each deviceResult In data.DeviceResults
            If Not deviceResult.SynchronizationSucceeded Then
                Return False
            End If
        Next

        Return True
    End Function
#End Region
End Class
End Namespace
