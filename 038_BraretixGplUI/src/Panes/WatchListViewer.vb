' Shows the current project's watch list as rows of variable name and last formatted value, with
' each row's Tag holding its WatchPoint. When the project changes, the pane unhooks the old watch
' list's events, reloads the rows and hooks the new list's events. Add, remove and change events
' may arrive off the UI thread, so each handler re-posts itself with BeginInvoke and then finds
' its row by the WatchPoint reference. Renames and deletes never edit rows directly: they set
' WatchVariableName on the point's Monitor, and rows change only when the watch list raises its
' events.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Shared
Imports Braretix.Shared.Runtime

Namespace Panes
    Public Class WatchListViewer

        ''' <summary>
        ''' Declared WithEvents so that ProjectChanged is handled by the method below.
        ''' </summary>
        Private WithEvents m_Application As GplApplication

        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property Application() As GplApplication
            Get
                Return m_Application
            End Get
            Set(ByVal value As GplApplication)
                ' The value must not be Nothing, because its MainForm is read at once to host this
                ' pane.
                m_Application = value
                m_Application.MainForm.Controls.Add(Me)
            End Set
        End Property

        Public Sub New()
            Name = "WatchListViewer"
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Makes sure the initial ascending sort on the first column is applied only once, on the
        ''' first project change.
        ''' </summary>
        Private m_SortInitialized As Boolean

#Region "Events"

        Private Sub m_Application_ProjectChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.UI.Documents.ProjectChangedEventArgs) Handles m_Application.ProjectChanged

            If Not m_SortInitialized Then
                lvwPoints.SortColumn(0, Braretix.Win.Controls.ColumnSortOrder.Ascending, True)
                m_SortInitialized = True
            End If
            ' Order matters: the old list is unhooked before reloading and the new list hooked
            ' after. LoadList reads Application.ProjectManager.Project rather than e.NewProject.
            If e.OldProject IsNot Nothing Then
                RemoveHandler e.OldProject.Project.WatchList.PointAdded, AddressOf OnWatchListPointAdded
                RemoveHandler e.OldProject.Project.WatchList.PointRemoved, AddressOf OnWatchListPointRemoved
                RemoveHandler e.OldProject.Project.WatchList.PointChanged, AddressOf OnWatchListPointChanged
            End If
            LoadList()
            If e.NewProject IsNot Nothing Then
                AddHandler e.NewProject.Project.WatchList.PointAdded, AddressOf OnWatchListPointAdded
                AddHandler e.NewProject.Project.WatchList.PointRemoved, AddressOf OnWatchListPointRemoved
                AddHandler e.NewProject.Project.WatchList.PointChanged, AddressOf OnWatchListPointChanged
            End If
        End Sub

        Private Sub utmMain_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles utmMain.ToolClick
            Select Case e.Tool.Key
                Case "GoToSource"
                    GoToSelectedWatchPointSource()
                Case "Delete"
                    DeleteSelectedWatches()
            End Select
        End Sub

#End Region

#Region "Context"

        ''' <summary>
        ''' Acts only when exactly one row is selected. It opens the monitor's document, activates
        ''' it and scrolls the monitor into view.
        ''' </summary>
        Private Sub GoToSelectedWatchPointSource()
            If lvwPoints.SelectedItems.Count = 1 Then
                Dim point = DirectCast(lvwPoints.SelectedItems(0).Tag, WatchPoint)
                Dim controler = DirectCast(Application.ProjectManager.GetDocumentControllerFromDocument(point.Monitor.Document, True), DrawingDocumentController)
                If controler IsNot Nothing Then
                    m_Application.ProjectManager.ActivateDocument(controler)
                    controler.EnsureGraphicalObjectVisible(point.Monitor, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Monitors are gathered first and changed afterwards. Clearing a name can raise
        ''' PointRemoved, which on the UI thread removes rows and would alter SelectedItems during
        ''' the loop.
        ''' </summary>
        Private Sub DeleteSelectedWatches()
            Dim l As New List(Of Monitor)
            For Each item As ListViewItem In lvwPoints.SelectedItems
                l.Add(DirectCast(item.Tag, WatchPoint).Monitor)
            Next
            For Each watchMonitor In l
                watchMonitor.WatchVariableName = String.Empty
            Next
        End Sub

#End Region

#Region "List updates"

        ''' <summary>
        ''' The list stays empty when there is no application or project manager.
        ''' </summary>
        Private Sub LoadList()
            lvwPoints.Items.Clear()
            If Application IsNot Nothing AndAlso Application.ProjectManager IsNot Nothing Then
                For Each point In Application.ProjectManager.Project.WatchList.Points
                    AddPointIntoView(point)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Column 1 shows the formatted text, while its Tag keeps the raw last value received.
        ''' </summary>
        Private Sub AddPointIntoView(ByVal point As WatchPoint)
            Dim item As ListViewItem = lvwPoints.Items.Add(point.VariableName)
            item.Tag = point
            item.SubItems.Add(point.LastFormattedValue).Tag = point.LastValueReceived
        End Sub

        ''' <summary>
        ''' BeginInvoke queues the same handler on the UI thread and returns without waiting. On
        ''' that second call InvokeRequired is False, so the row is added there.
        ''' </summary>
        Private Sub OnWatchListPointAdded(ByVal sender As Object, ByVal e As WatchListPointEventArgs)
            If InvokeRequired Then
                BeginInvoke(New UpdateWatchListCallback(AddressOf OnWatchListPointAdded), sender, e)
            Else
                AddPointIntoView(e.Point)
            End If
        End Sub

        Private Sub OnWatchListPointRemoved(ByVal sender As Object, ByVal e As WatchListPointEventArgs)
            If InvokeRequired Then
                BeginInvoke(New UpdateWatchListCallback(AddressOf OnWatchListPointRemoved), sender, e)
            Else
                Dim item As ListViewItem = GetItemFromWatchPoint(e.Point)
                If item IsNot Nothing Then
                    item.Remove()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only text that differs is rewritten. The list is then re-sorted, because a new name or
        ''' value can move the row.
        ''' </summary>
        Private Sub OnWatchListPointChanged(ByVal sender As Object, ByVal e As WatchListPointEventArgs)
            If InvokeRequired Then
                BeginInvoke(New UpdateWatchListCallback(AddressOf OnWatchListPointChanged), sender, e)
            Else
                Dim item As ListViewItem = GetItemFromWatchPoint(e.Point)
                If item IsNot Nothing Then
                    If item.Text <> e.Point.VariableName Then
                        item.Text = e.Point.VariableName
                    End If
                    If item.SubItems(1).Text <> e.Point.LastFormattedValue Then
                        item.SubItems(1).Text = e.Point.LastFormattedValue
                        item.SubItems(1).Tag = e.Point.LastValueReceived
                    End If
                    lvwPoints.Sort()
                End If
            End If
        End Sub

        Private Delegate Sub UpdateWatchListCallback(ByVal sender As Object, ByVal e As WatchListPointEventArgs)

        ''' <summary>
        ''' Matches by reference against each row's Tag in a linear scan. It returns Nothing when
        ''' the point has no row.
        ''' </summary>
        Private Function GetItemFromWatchPoint(ByVal point As WatchPoint) As ListViewItem
            For Each item As ListViewItem In lvwPoints.Items
                If item.Tag Is point Then
                    Return item
                End If
            Next
            Return Nothing
        End Function

#End Region

        ''' <summary>
        ''' The edit is always cancelled, so the typed label is never kept by the ListView itself.
        ''' The row text changes only if the rename succeeds and PointChanged rewrites it. An empty
        ''' or null label does nothing, and an exception from the setter is shown in an error box.
        ''' </summary>
        Private Sub lvwPoints_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lvwPoints.AfterLabelEdit
            If Not String.IsNullOrEmpty(e.Label) Then
                Dim point = DirectCast(lvwPoints.Items(e.Item).Tag, WatchPoint)
                If point IsNot Nothing Then
                    Try
                        point.Monitor.WatchVariableName = e.Label
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End If
            e.CancelEdit = True
        End Sub

        Private Sub lvwPoints_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwPoints.DoubleClick
            GoToSelectedWatchPointSource()
        End Sub

        ''' <summary>
        ''' Delete removes every selected watch, and F2 starts a rename only when exactly one row is
        ''' selected.
        ''' </summary>
        Private Sub lvwPoints_KeyDown(sender As Object, e As KeyEventArgs) Handles lvwPoints.KeyDown
            If e.KeyCode = Keys.Delete Then
                DeleteSelectedWatches()
            ElseIf e.KeyCode = Keys.F2 AndAlso lvwPoints.SelectedItems.Count = 1 Then
                lvwPoints.SelectedItems(0).BeginEdit()
            End If
        End Sub

        ''' <summary>
        ''' These enable rules mirror the checks in DeleteSelectedWatches and
        ''' GoToSelectedWatchPointSource: any selection for Delete, exactly one row for GoToSource.
        ''' </summary>
        Private Sub lvwPoints_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwPoints.SelectedIndexChanged
            Me.utmMain.Tools("Delete").SharedProps.Enabled = lvwPoints.SelectedItems.Count > 0
            Me.utmMain.Tools("GoToSource").SharedProps.Enabled = lvwPoints.SelectedItems.Count = 1
        End Sub

    End Class
End Namespace
