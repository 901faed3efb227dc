' Shows the current project's task manager as a list view, where the user can cancel selected
' tasks and release held-back tasks. Setting Application adds the pane to the main form. Each
' ProjectChanged then detaches the old task manager's events, refreshes the buttons, reloads the
' rows and attaches the new manager's events. Task manager events may arrive on any thread, so
' every handler re-posts itself to the UI thread with BeginInvoke before it touches the list. Each
' row keeps its task in Tag, and that link is how removal and state updates find the row.
Imports Braretix.Gpl.UI.Documents
Imports Infragistics.Win.UltraWinToolbars
Imports System.ComponentModel
Imports Braretix.Gpl.Model

Namespace Panes
Public Class TasksViewer

    ''' <summary>
    ''' Has the same signature as the task handlers, so BeginInvoke can call the same handler again
    ''' on the UI thread.
    ''' </summary>
    Private Delegate Sub UpdateTaskListCallback(ByVal sender As Object, ByVal e As Model.TaskEventArgs)
    Private Delegate Sub TaskManagerProcessingStateChangedDelegate(ByVal sender As Object, ByVal e As Model.TaskManagerProcessingStateEventArgs)

    ''' <summary>
    ''' WithEvents wires m_Application_ProjectChanged as soon as the property setter assigns an
    ''' application.
    ''' </summary>
    Private WithEvents m_Application As GplApplication
    ''' <summary>
    ''' Hidden from the designer, so the runtime application reference is never serialized into form
    ''' code.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
            ' The value must not be Nothing, because MainForm is read from it straight away.
            m_Application.MainForm.Controls.Add(Me)
        End Set
    End Property

    Public Sub New()

        Me.Name = "TasksViewer"

        ' Cette instruction est requise par l’interface utilisateur Windows Forms.
        InitializeComponent()

    End Sub

    Private Sub m_Application_ProjectChanged(ByVal sender As Object, ByVal e As ProjectChangedEventArgs) Handles m_Application.ProjectChanged
        ' OldProject is Nothing on the first load. RemoveHandler with a new delegate still
        ' detaches the earlier one, because VB matches delegates by target and method.
        If e.OldProject IsNot Nothing Then
            RemoveHandler e.OldProject.Project.TaskManager.TaskAdded, New Model.TaskManager.TaskAddedEventHandler(AddressOf OnTaskAdded)
            RemoveHandler e.OldProject.Project.TaskManager.TaskRemoved, New Model.TaskManager.TaskRemovedEventHandler(AddressOf OnTaskRemoved)
            RemoveHandler e.OldProject.Project.TaskManager.TaskStateChanged, New Model.TaskManager.TaskStateChangedEventHandler(AddressOf OnTaskStateChanged)
            RemoveHandler e.OldProject.Project.TaskManager.ProcessingStateChanged, New Model.TaskManager.ProcessingStateChangedEventHandler(AddressOf OnTaskManagerProcessingStateChanged)
        End If

        ' Reads the application's current project manager, so the button states reflect the
        ' project being switched to.
        RefresExecuteButtonsStates()

        LoadTasks()

        If e.NewProject IsNot Nothing Then
            AddHandler e.NewProject.Project.TaskManager.TaskAdded, New Model.TaskManager.TaskAddedEventHandler(AddressOf OnTaskAdded)
            AddHandler e.NewProject.Project.TaskManager.TaskRemoved, New Model.TaskManager.TaskRemovedEventHandler(AddressOf OnTaskRemoved)
            AddHandler e.NewProject.Project.TaskManager.TaskStateChanged, New Model.TaskManager.TaskStateChangedEventHandler(AddressOf OnTaskStateChanged)
            AddHandler e.NewProject.Project.TaskManager.ProcessingStateChanged, New Model.TaskManager.ProcessingStateChangedEventHandler(AddressOf OnTaskManagerProcessingStateChanged)
        End If

    End Sub

    Private Sub utmMain_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
        ' The keys must match the tool keys defined on utmMain. ViewDetails has no case here, so
        ' clicking it does nothing in this handler.
        Select Case e.Tool.Key
            Case "Cancel"
                CancelSelectedTasks()
            Case "ExecuteAll"
                ExecuteAllTasks()
            Case "ExecuteNext"
                ExecuteNextTask()
        End Select
    End Sub

    Private Sub CancelSelectedTasks()
        ' Collects the selected tasks before cancelling any of them. If a cancellation raises
        ' TaskRemoved synchronously, removing rows would otherwise change SelectedItems while it
        ' is being enumerated.
        Dim itemsToDelete As New List(Of Model.Task)
        For Each item As ListViewItem In lvwTasks.SelectedItems
            itemsToDelete.Add(CType(item.Tag, Model.Task))
        Next

        For Each task As Model.Task In itemsToDelete
            task.Cancel()
        Next

    End Sub

    ''' <summary>
    ''' Uses the same guards as the Enabled flag in RefresExecuteButtonsStates, but does not check
    ''' IsProcessingTasks. Does nothing in live configuration or when there are no tasks.
    ''' </summary>
    Private Sub ExecuteAllTasks()
        If Me.Application IsNot Nothing Then
            If Me.Application.DevicePlatform IsNot Nothing Then
                If Not Me.Application.DevicePlatform.LiveConfiguration Then
                    If Application.ProjectManager IsNot Nothing Then
                        If Application.ProjectManager.Project.TaskManager.Tasks.Count <> 0 Then
                            Application.ProjectManager.Project.TaskManager.ProcessAllHeldBackTasks()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same guards as ExecuteAllTasks, but asks the task manager to process only the next held-back
    ''' task.
    ''' </summary>
    Private Sub ExecuteNextTask()
        If Me.Application IsNot Nothing Then
            If Me.Application.DevicePlatform IsNot Nothing Then
                If Not Me.Application.DevicePlatform.LiveConfiguration Then
                    If Application.ProjectManager IsNot Nothing Then
                        If Application.ProjectManager.Project.TaskManager.Tasks.Count <> 0 Then
                            Application.ProjectManager.Project.TaskManager.ProcessNextHeldBackTask()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub LoadTasks()
        ' Clears first so no rows from the previous project remain. With no application or project
        ' manager, the list stays empty.
        lvwTasks.Items.Clear()

        If Application IsNot Nothing AndAlso Application.ProjectManager IsNot Nothing Then
            ' Copies the tasks into a local list, so the loop enumerates a snapshot rather than
            ' the task manager's own collection.
            Dim list As New List(Of Model.Task)
            list.AddRange(Application.ProjectManager.Project.TaskManager.Tasks)
            For Each task As Model.Task In list
                AddTaskIntoView(task)
            Next
        End If
    End Sub

    Private Sub AddTaskIntoView(ByVal task As Model.Task)
        ' Columns are name, state and latest log text. OnTaskStateChanged updates SubItems(1) and
        ' SubItems(2) by these positions.
        Dim lvi As ListViewItem = lvwTasks.Items.Add(task.Name)
        lvi.Tag = task
        lvi.SubItems.Add(task.TaskState.ToString())
        ' An empty log still adds a blank third column, so SubItems(2) always exists for later
        ' updates.
        If task.TaskLog.Count > 0 Then
            lvi.SubItems.Add(task.TaskLog.Item(task.TaskLog.Count - 1).Text)
        Else
            lvi.SubItems.Add(String.Empty)
        End If

    End Sub

    Private Sub OnTaskAdded(ByVal sender As Object, ByVal e As Model.TaskEventArgs)
        ' BeginInvoke queues the call without blocking the thread that raised the event. On the UI
        ' thread InvokeRequired is False, so the Else branch runs.
        If InvokeRequired = True Then
            BeginInvoke(New UpdateTaskListCallback(AddressOf OnTaskAdded), sender, e)
        Else
            AddTaskIntoView(e.Task)
            RefresExecuteButtonsStates() ' because a task is now into the list. 
        End If
    End Sub

    Private Sub OnTaskRemoved(ByVal sender As Object, ByVal e As Model.TaskEventArgs)
        If InvokeRequired = True Then
            BeginInvoke(New UpdateTaskListCallback(AddressOf OnTaskRemoved), sender, e)
        Else
            Dim item As ListViewItem = GetItemFromTask(e.Task)

            ' The row can be missing, for example for a task added before this pane subscribed.
            If item IsNot Nothing Then
                item.Remove()
            End If

            RefresExecuteButtonsStates()
        End If
    End Sub

    Private Sub OnTaskStateChanged(ByVal sender As Object, ByVal e As Model.TaskEventArgs)
        If InvokeRequired = True Then
            BeginInvoke(New UpdateTaskListCallback(AddressOf OnTaskStateChanged), sender, e)
        Else
            Dim item As ListViewItem = GetItemFromTask(e.Task)

            If item IsNot Nothing Then
                item.SubItems(1).Text = e.Task.TaskState.ToString()

                ' With an empty log, the previous message column is left unchanged.
                If e.Task.TaskLog.Count > 0 Then
                    item.SubItems(2).Text = e.Task.TaskLog.Item(e.Task.TaskLog.Count - 1).Text
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-posted to the UI thread like the other handlers, because it changes toolbar tool
    ''' properties.
    ''' </summary>
    Public Sub OnTaskManagerProcessingStateChanged(ByVal sender As Object, ByVal e As Model.TaskManagerProcessingStateEventArgs)
        If Me.InvokeRequired = True Then
            BeginInvoke(New TaskManagerProcessingStateChangedDelegate(AddressOf OnTaskManagerProcessingStateChanged), sender, e)
        Else
            RefresExecuteButtonsStates()
        End If
    End Sub

    Private Sub RefresExecuteButtonsStates()
        ' Visibility depends only on the platform not being in live configuration. Enabled also
        ' requires a project manager, at least one task, and no processing in progress. Example:
        ' platform not live, 2 tasks, processing running gives visible but disabled buttons.
        Dim VisibleSharedProps As Boolean = False

        If Me.m_Application IsNot Nothing Then
            If Me.m_Application.DevicePlatform IsNot Nothing Then
                VisibleSharedProps = Not Me.m_Application.DevicePlatform.LiveConfiguration
            End If
        End If
        Dim Enabled As Boolean = Me.Application IsNot Nothing AndAlso Me.Application.DevicePlatform IsNot Nothing AndAlso _
                                             Not Me.Application.DevicePlatform.LiveConfiguration AndAlso _
                                              Me.Application.ProjectManager IsNot Nothing AndAlso Me.Application.ProjectManager.Project.TaskManager.Tasks.Count > 0 AndAlso _
                                              Not Me.Application.ProjectManager.Project.TaskManager.IsProcessingTasks

        Me.utmMain.Tools("ExecuteAll").SharedProps.Visible = VisibleSharedProps
        Me.utmMain.Tools("ExecuteAll").SharedProps.Enabled = Enabled
        Me.utmMain.Tools("ExecuteNext").SharedProps.Visible = VisibleSharedProps
        Me.utmMain.Tools("ExecuteNext").SharedProps.Enabled = Enabled
    End Sub

    ''' <summary>
    ''' Linear search that compares each row's Tag to the task by reference identity. Returns
    ''' Nothing when no row holds the task.
    ''' </summary>
    Private Function GetItemFromTask(ByVal task As Model.Task) As ListViewItem
        For Each item As ListViewItem In Me.lvwTasks.Items
            If item.Tag Is task Then
                Return item
            End If
        Next

        Return Nothing
    End Function

    Private Sub lvwPoints_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwTasks.DoubleClick

    End Sub

    ''' <summary>
    ''' Delete works like the Cancel tool on the current selection.
    ''' </summary>
    Private Sub lvwPoints_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwTasks.KeyDown
        If e.KeyCode = Keys.Delete Then
            CancelSelectedTasks()
        End If
    End Sub

    Private Sub lvwPoints_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwTasks.SelectedIndexChanged
        ' Cancel is enabled for any selection, ViewDetails only for exactly one item. For example,
        ' two selected rows enable Cancel and disable ViewDetails.
        Me.utmMain.Tools("Cancel").SharedProps.Enabled = lvwTasks.SelectedItems.Count > 0
        Me.utmMain.Tools("ViewDetails").SharedProps.Enabled = (lvwTasks.SelectedItems.Count = 1)
    End Sub

End Class
End Namespace
