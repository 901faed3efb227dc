' Shows, in a four-column details list, the synchronization tasks held by a change detection
' manager, keeping only those the DisplayMode filter accepts. The list is filled in OnLoad from a
' copy of SynchronizationInfos, so ChangeDetectionManager and DisplayMode must be set before the
' form is shown. Later changes to either do not refresh the rows. Each row shows the identifier as
' the manager formats it, the action name, the description of the state's enum member, and the
' error message or an empty string.
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Shared.Runtime

Namespace IP2

    ''' <summary>
    ''' Lists the synchronization tasks of a change detection manager (object, action, state and
    ''' error), keeping those DisplayMode selects.
    ''' </summary>
    Public Class IP2ChangeSynchronizationViewerForm
        Inherits Form

        Private ReadOnly m_TaskList As New ListView()

        Public Property ChangeDetectionManager As IP2ChangeDetectionManager
        ''' <summary>
        ''' With the default All, every task is listed, because IsDisplayed has no case for All and
        ''' falls through to Case Else.
        ''' </summary>
        Public Property DisplayMode As ChangeSynchronizationTaskDisplayMode = ChangeSynchronizationTaskDisplayMode.All

        Public Sub New()
            Me.Text = "Synchronization Tasks - " & ApplicationInformation.ApplicationName
            Me.Size = New Size(700, 400)
            Me.StartPosition = FormStartPosition.CenterParent
            m_TaskList.Dock = DockStyle.Fill
            m_TaskList.View = View.Details
            m_TaskList.FullRowSelect = True
            m_TaskList.Columns.Add("Object", 220)
            m_TaskList.Columns.Add("Action", 120)
            m_TaskList.Columns.Add("State", 150)
            m_TaskList.Columns.Add("Error", 200)
            Me.Controls.Add(m_TaskList)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' The list is cleared first so rows never pile up if the form loads again.
            m_TaskList.Items.Clear()
            ' With no manager the list stays empty instead of failing.
            If ChangeDetectionManager Is Nothing Then Return
            ' ToArray copies the infos first, so the loop runs over a fixed array rather than the
            ' manager's collection.
            For Each info As ChangeSynchronizationInfo In Enumerable.ToArray(ChangeDetectionManager.SynchronizationInfos)
                If IsDisplayed(info) Then
                    m_TaskList.Items.Add(New ListViewItem(New String() {
                        ChangeDetectionManager.FormatIdentifier(info.Identifier),
                        info.Action.ToString(),
                        Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(ChangeSynchronizationState), info.State),
                        If(info.Error?.Message, String.Empty)}))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Whether the task is shown in the current DisplayMode.
        ''' </summary>
        Public Function IsDisplayed(info As ChangeSynchronizationInfo) As Boolean
            Select Case DisplayMode
                Case ChangeSynchronizationTaskDisplayMode.Pending
                    ' Pending also counts tasks that are executing, so it covers every task not
                    ' yet finished.
                    Return info.State = ChangeSynchronizationState.Pending OrElse info.State = ChangeSynchronizationState.Executing
                Case ChangeSynchronizationTaskDisplayMode.Completed
                    ' Completed reads the info's own Completed flag rather than a state, so
                    ' ChangeSynchronizationInfo decides which states it covers.
                    Return info.Completed
                Case ChangeSynchronizationTaskDisplayMode.Succeeded
                    Return info.State = ChangeSynchronizationState.Succeeded
                Case ChangeSynchronizationTaskDisplayMode.Failed
                    Return info.State = ChangeSynchronizationState.Failed
                Case ChangeSynchronizationTaskDisplayMode.Canceled
                    Return info.State = ChangeSynchronizationState.Cancelled
                Case Else
                    ' All, and any mode not listed above, shows every task.
                    Return True
            End Select
        End Function

    End Class

End Namespace
