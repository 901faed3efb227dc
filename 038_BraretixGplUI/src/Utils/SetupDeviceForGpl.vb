' Window that, once shown, runs device setup for the assigned application on a background worker
' and closes itself when that work ends, whether it succeeded or failed.
Namespace Utils
Public Class SetupDeviceForGpl
    Private m_Application As GplApplication
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' Application must be set before the window is shown; errors, including a missing application,
    ''' are only logged, so completion still fires and closes the window.
    ''' </summary>
    Private Sub bgwSetup_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwSetup.DoWork
        Try
            m_Application.DevicePlatform.SetupDeviceForGpl()
        Catch ex As Exception
            Braretix.Shared.Runtime.ErrorManager.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starting here rather than on load lets the window appear before the setup work begins.
    ''' </summary>
    Private Sub SetupDeviceForGpl_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        bgwSetup.RunWorkerAsync()
    End Sub

    Private Sub bgwSetup_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwSetup.RunWorkerCompleted
        Me.Close()
    End Sub
End Class
End Namespace
