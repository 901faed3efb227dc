' Coordinates two background workers for a project: one that detects changes and one that carries
' out synchronization actions on single changes. RequestDetection clears earlier results, cancels
' pending detection, records a new subclass-built work item as the current one and hands it to the
' detection worker. Only that current item's completion updates DetectionResults and the Done
' timestamp. RequestSynchronization drops the matching detection result and queues a
' synchronization item, which gets a ChangeSynchronizationInfo whose text follows the item's
' state. Detection state is guarded by locking DetectionResults, and synchronization bookkeeping
' by SynchronizationInfos.SyncRoot.
Imports Braretix.Shared.Workers

Namespace Configuration.IP2.ChangeDetection
    Public MustInherit Class ChangeDetectionManager
        Implements IDisposable, INotifyPropertyChanged

        ''' <summary>
        ''' Once more than this many synchronization infos are held, the collection is reduced. The
        ''' target passed is 5000 * 0.9 = 4500.
        ''' </summary>
        Private Const SynchronizationInfoRetentionCapacity As Integer = 5000
        Private Const SynchronizationInfoRetentionRatio As Double = 0.9 ' 90%

        Private m_IsDisposing As Boolean
        Private m_IsDisposed As Boolean

        Private WithEvents m_DetectionWorker As ChangeDetectionWorker
        Private WithEvents m_SynchronizationWorker As ChangeSynchronizationWorker
        ''' <summary>
        ''' The current detection item. Completions from any other item are ignored, and it is
        ''' cleared to Nothing whenever the state returns to Ready or reaches Done.
        ''' </summary>
        Private m_DetectionWorkItem As ChangeDetectionWorkItem
        Private m_DetectionState As ChangeDetectionState = ChangeDetectionState.Ready
        Private m_DetectionTimeStamp As DateTime?
        ''' <summary>
        ''' Links each live synchronization work item to its info. Entries are removed when the
        ''' worker drops the item, but the info itself stays in SynchronizationInfos as history.
        ''' </summary>
        Private m_SynchronizationWorkItemInfos As Dictionary(Of WorkItem, ChangeSynchronizationInfo) = New Dictionary(Of WorkItem, ChangeSynchronizationInfo)

#Region "Public properties"

        Public ReadOnly Property IsDisposing As Boolean
            Get
                Return Me.m_IsDisposing
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.m_IsDisposed
            End Get
        End Property


        Public ReadOnly Property Project As Project

        Public ReadOnly Property DetectionWorker As ChangeDetectionWorker
            Get
                Return Me.m_DetectionWorker
            End Get
        End Property

        Public ReadOnly Property SynchronizationWorker As ChangeSynchronizationWorker
            Get
                Return Me.m_SynchronizationWorker
            End Get
        End Property

        Public ReadOnly Property DetectionResults As ChangeDetectionResultCollection = New ChangeDetectionResultCollection

        Public ReadOnly Property DetectionState As ChangeDetectionState
            Get
                Return Me.m_DetectionState
            End Get
        End Property

        Public ReadOnly Property DetectionTimeStamp As DateTime?
            Get
                Return Me.m_DetectionTimeStamp
            End Get
        End Property

        Public ReadOnly Property SynchronizationInfos As ChangeSynchronizationInfoCollection = New ChangeSynchronizationInfoCollection

#End Region

#Region "Events"

        Public Event Disposing(sender As Object, e As EventArgs)
        Public Event Disposed(sender As Object, e As EventArgs)

        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Public constructor methods"

        Public Sub New(project As Project)
            ' Both workers are created enabled, so items handed to them can run at once. Their
            ' WorkItemAdded and WorkItemRemoved events are wired through the Handles clauses
            ' below.
            Me.m_DetectionWorker = New ChangeDetectionWorker With {.Enabled = True}
            Me.m_SynchronizationWorker = New ChangeSynchronizationWorker With {.Enabled = True}

            Me._Project = project
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Re-entrant or repeated calls do nothing, so Disposing and Disposed are raised at
            ' most once.
            If IsDisposing OrElse IsDisposed Then
                Return
            End If

            Try
                Me.m_IsDisposing = True

                OnDisposing()

                Me.m_DetectionWorker.Dispose()
                ' Clearing the WithEvents field also detaches the Handles subscriptions, so a
                ' disposed worker no longer drives this manager.
                Me.m_DetectionWorker = Nothing

                Me.m_SynchronizationWorker.Dispose()
                Me.m_SynchronizationWorker = Nothing
            Finally
                Me.m_IsDisposed = True
                OnDisposed()
            End Try
        End Sub

        Protected Overridable Sub OnDisposing()
            RaiseEvent Disposing(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnDisposed()
            RaiseEvent Disposed(Me, EventArgs.Empty)
        End Sub

#End Region

#Region "Public change detection methods"

        Public Function RequestDetection() As ChangeDetectionWorkItem
            Dim detectionWorkItem As ChangeDetectionWorkItem

            ' Monitor locks are re-entrant, so the nested SyncLock calls on DetectionResults in
            ' the reset and state methods do not deadlock.
            SyncLock Me.DetectionResults
                ' Resetting first forces the state to Ready and clears the current item. The
                ' following switch to Working is therefore never skipped by SetDetectionState's
                ' same-state check, and late completions of cancelled items no longer match.
                Me.ResetChangeDetectionResults()
                Me.DetectionWorker.CancelAll()

                detectionWorkItem = CreateDetectionWorkItem()
                ' The item is recorded as current before it reaches the worker, so its Done
                ' transition is recognized even if it completes immediately.
                SetDetectionState(ChangeDetectionState.Working, detectionWorkItem)
                detectionWorkItem.SetWorker(Me.DetectionWorker)
            End SyncLock

            Return detectionWorkItem
        End Function

        Public Sub ResetChangeDetectionResults()
            SyncLock Me.DetectionResults
                Me.DetectionResults.Clear()
                SetDetectionState(ChangeDetectionState.Ready, Nothing)
            End SyncLock
        End Sub

        Private Sub SetDetectionState(status As ChangeDetectionState, workItem As ChangeDetectionWorkItem)
            SyncLock Me.DetectionResults
                ' Setting the same state again is a full no-op: the work item is not replaced and
                ' no PropertyChanged is raised.
                If status = Me.m_DetectionState Then
                    Return
                End If

                Dim oldStatus As ChangeDetectionState = Me.m_DetectionState

                Me.m_DetectionState = status
                If status = ChangeDetectionState.Done Then
                    ' Results are actually evaluated before the completion is reported, thus the results are timestamped here before they are posted
                    Me.m_DetectionTimeStamp = DateTime.Now
                Else
                    Me.m_DetectionTimeStamp = Nothing
                End If
                ' Replace the previous work item with the new one
                Me.m_DetectionWorkItem = workItem

                ' The event is raised while the lock is held, so handlers run under the lock and
                ' see a consistent state.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, NameOf(Me.DetectionState), oldStatus, Me.m_DetectionState))
            End SyncLock
        End Sub

        Public Shared Function FormatEvaluationElapsedTime(timeStamp As DateTime) As String
            ' Elapsed time is measured against the local clock, matching the DateTime.Now stamp
            ' set when detection reaches Done.
            Dim elapsedTime As TimeSpan = DateTime.Now - timeStamp

            If elapsedTime.TotalSeconds < 10 Then
                Return "Evaluated a few seconds ago"
            ElseIf elapsedTime.TotalSeconds < 60 Then
                Return "Evaluated less than a minute ago"
            ElseIf elapsedTime.TotalSeconds < 120 Then
                Return "Evaluated a minute ago"
            ElseIf elapsedTime.TotalSeconds < 3600 Then
                ' CInt rounds half to even. For example, 150 s gives 2.5 minutes and prints 2, and
                ' 3599 s gives 59.98 and prints 60 minutes.
                Return String.Format("Evaluated {0} minutes ago", CInt(elapsedTime.TotalMinutes))
            ElseIf elapsedTime.TotalSeconds < 7200 Then
                Return "Evaluated an hour ago"
            ElseIf elapsedTime.TotalSeconds < 86400 Then
                ' For example, 86399 s is 23.99 hours, which rounds to "24 hours ago" just before
                ' the day branch takes over.
                Return String.Format("Evaluated {0} hours ago", CInt(elapsedTime.TotalHours))
            ElseIf elapsedTime.TotalSeconds < 172800 Then
                Return "Evaluated a day ago"
            Else
                ' Beyond two days the count is rounded too. For example, 3.6 days shows as 4.
                Return String.Format("Evaluated {0} days ago", CInt(elapsedTime.TotalDays))
            End If
        End Function

        Private Shared _TypesChangeDetectionEligibilityLock As New Object
        Private Shared _TypesChangeDetectionEligibility As New Dictionary(Of Type, Boolean)

        ''' <summary>
        ''' Caches the result per type under a shared lock, so attribute reflection runs once per
        ''' type across all managers.
        ''' </summary>
        Public Shared Function IsTypeEligibleToChangeDetection(objectType As Type) As Boolean
            SyncLock _TypesChangeDetectionEligibilityLock
                Dim eligibility As Boolean = False

                If _TypesChangeDetectionEligibility.TryGetValue(objectType, eligibility) Then
                    Return eligibility
                End If

                ' Passing True to GetCustomAttributes makes an attribute declared on a base class
                ' count for derived types as well.
                Dim attribute As ChangeDetectionEligibleAttribute = objectType.GetCustomAttributes(GetType(ChangeDetectionEligibleAttribute), True).FirstOrDefault
                If attribute IsNot Nothing Then
                    eligibility = attribute.IsEligible
                Else
                    eligibility = True ' Objects are eligible for change detection by default
                End If

                ' The lookup and the insert happen under the same lock, so Add never meets an
                ' existing key.
                _TypesChangeDetectionEligibility.Add(objectType, eligibility)

                Return eligibility
            End SyncLock
        End Function

        Private Sub OnDetectionWorkerWorkItemAdded(sender As Object, e As WorkItemEventArgs) Handles m_DetectionWorker.WorkItemAdded
            ' Each detection item gets a state listener for as long as the worker holds it. The
            ' listener is removed on WorkItemRemoved, so the item does not keep calling back into
            ' this manager.
            AddHandler e.WorkItem.StateChanged, AddressOf OnDetectionWorkItemStateChanged
        End Sub

        Private Sub OnDetectionWorkerWorkItemRemoved(sender As Object, e As WorkItemEventArgs) Handles m_DetectionWorker.WorkItemRemoved
            RemoveHandler e.WorkItem.StateChanged, AddressOf OnDetectionWorkItemStateChanged
        End Sub

        Private Sub OnDetectionWorkItemStateChanged(sender As Object, e As WorkItemStateChangedEventArgs)
            ' Only the Done transition matters. Success, failure and cancellation are told apart
            ' in OnDetectionWorkItemDone.
            If e.NewValue = WorkItemState.Done Then
                Me.OnDetectionWorkItemDone(e.WorkItem)
            End If
        End Sub

        Private Sub OnDetectionWorkItemDone(item As ChangeDetectionWorkItem)
            SyncLock Me.DetectionResults
                If item IsNot Me.m_DetectionWorkItem Then
                    ' Ignore any previous work items, consider only the latest one
                    Return
                End If

                ' A failed or cancelled current item leaves DetectionResults empty, because
                ' RequestDetection cleared it, and returns the state to Ready without a timestamp.
                If item.Succeeded Then
                    Me.DetectionResults.Update(item.Results)
                    ' Results are merged before the state becomes Done, so listeners reacting to
                    ' Done already see them. The current item is cleared, so a repeated Done is
                    ' ignored.
                    SetDetectionState(ChangeDetectionState.Done, Nothing)
                Else
                    SetDetectionState(ChangeDetectionState.Ready, Nothing)
                End If
            End SyncLock
        End Sub

#End Region

#Region "Public resource change synchronization methods"

        Public Function RequestSynchronization(identifier As ChangeIdentifier, action As ChangeSynchronizationAction) As ChangeSynchronizationWorkItem
            Dim syncWorkItem As ChangeSynchronizationWorkItem

            SyncLock Me.DetectionResults
                Dim item As ChangeDetectionResult = Nothing
                ' No need to keep trace of the synchronization state once the item is pushed
                If Me.DetectionResults.TryGetItemByIdentifier(identifier, item) Then
                    ' Removing the result under the detection lock keeps the results list
                    ' consistent with concurrent detection completions.
                    Me.DetectionResults.Remove(item)
                End If

                ' The subclass builds the item. Its info is created only once the worker raises
                ' WorkItemAdded, not here.
                syncWorkItem = Me.CreateSynchronizationWorkItem(identifier, action)
                syncWorkItem.SetWorker(Me.SynchronizationWorker)
            End SyncLock

            Return syncWorkItem
        End Function

        Private Sub OnSynchronizationWorkerWorkItemAdded(sender As Object, e As WorkItemEventArgs) Handles m_SynchronizationWorker.WorkItemAdded
            ' The info is registered in both the lookup map and the public collection under the
            ' same lock, so state updates can always find it.
            SyncLock Me.SynchronizationInfos.SyncRoot
                Dim syncWorkItem As ChangeSynchronizationWorkItem = e.WorkItem
                Dim syncInfo As New ChangeSynchronizationInfo(syncWorkItem.Identifier, syncWorkItem.Action)
                syncInfo.SetDescription("Awaiting execution...")
                Me.m_SynchronizationWorkItemInfos.Add(syncWorkItem, syncInfo)
                Me.SynchronizationInfos.Add(syncInfo)

                ' Reduce a bunch of the older entries when threshold is reached
                If Me.SynchronizationInfos.Count > ChangeDetectionManager.SynchronizationInfoRetentionCapacity Then
                    ' Runs only after the count exceeds 5000, that is at 5001. The collection is
                    ' then asked to reduce to 4500, and the 500 or so freed slots leave room
                    ' before the next reduction.
                    Me.SynchronizationInfos.Reduce(CInt(CDbl(ChangeDetectionManager.SynchronizationInfoRetentionCapacity) * ChangeDetectionManager.SynchronizationInfoRetentionRatio))
                End If
            End SyncLock

            ' The listener is attached after the info exists, so the first state change already
            ' finds its entry.
            AddHandler e.WorkItem.StateChanged, AddressOf OnSynchronizationWorkItemStateChanged
        End Sub

        Private Sub OnSynchronizationWorkerWorkItemRemoved(sender As Object, e As WorkItemEventArgs) Handles m_SynchronizationWorker.WorkItemRemoved
            SyncLock Me.SynchronizationInfos.SyncRoot
                ' Only the map entry is dropped. The info remains visible in SynchronizationInfos
                ' with its last state.
                Me.m_SynchronizationWorkItemInfos.Remove(e.WorkItem)
            End SyncLock

            RemoveHandler e.WorkItem.StateChanged, AddressOf OnSynchronizationWorkItemStateChanged
        End Sub

        Private Sub OnSynchronizationWorkItemStateChanged(sender As Object, e As WorkItemStateChangedEventArgs)
            SyncLock Me.SynchronizationInfos.SyncRoot
                Dim syncInfo As ChangeSynchronizationInfo = Nothing
                ' State changes for items with no map entry, for example after removal, are
                ' ignored.
                If Not Me.m_SynchronizationWorkItemInfos.TryGetValue(e.WorkItem, syncInfo) Then
                    Return
                End If

                Select Case e.NewValue
                    Case WorkItemState.Executing
                        syncInfo.SetState(ChangeSynchronizationState.Executing, GetSynchronizationActionExecutionStateDescription(syncInfo.Action))

                    Case WorkItemState.Done
                        ' Succeeded is checked before Canceled, so an item flagged both ways
                        ' counts as succeeded. Anything else counts as failed, and the failure
                        ' keeps the item's error.
                        Select Case True
                            Case e.WorkItem.Succeeded
                                syncInfo.SetState(ChangeSynchronizationState.Succeeded, GetSynchronizationActionSuccessfulStateDescription(syncInfo.Action))

                            Case e.WorkItem.Canceled
                                syncInfo.SetState(ChangeSynchronizationState.Cancelled, "Operation canceled")

                            Case Else
                                syncInfo.SetState(ChangeSynchronizationState.Failed, GetSynchronizationActionFailureStateDescription(syncInfo.Action))
                                syncInfo.SetError(e.WorkItem.Error)
                        End Select
                End Select
            End SyncLock
        End Sub

        Private Function GetSynchronizationActionExecutionStateDescription(action As ChangeSynchronizationAction) As String
            Select Case action
                Case ChangeSynchronizationAction.Read
                    Return "Reading from device..."

                Case ChangeSynchronizationAction.Write
                    Return "Writing to device..."

                Case ChangeSynchronizationAction.Import
                    Return "Importing from device..."

                ' Actions without a message yield Nothing as the description. The same holds for
                ' the success and failure lookups below.
                Case Else
                    Return Nothing
            End Select
        End Function

        Private Function GetSynchronizationActionSuccessfulStateDescription(action As ChangeSynchronizationAction) As String
            Select Case action
                Case ChangeSynchronizationAction.Read
                    Return "Successfully read from device"

                Case ChangeSynchronizationAction.Write
                    Return "Successfully written to device"

                Case ChangeSynchronizationAction.Import
                    Return "Successfully imported from device"

                Case Else
                    Return Nothing
            End Select
        End Function

        Private Function GetSynchronizationActionFailureStateDescription(action As ChangeSynchronizationAction) As String
            Select Case action
                Case ChangeSynchronizationAction.Read
                    Return "Failed to read from device"

                Case ChangeSynchronizationAction.Write
                    Return "Failed to write to device"

                Case ChangeSynchronizationAction.Import
                    Return "Failed importing from device"

                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#Region "Public localization methods"

        Public Overridable Function FormatIdentifier(identifier As ChangeIdentifier) As String
            If TypeOf identifier Is ResourceChangeIdentifier Then
                Dim ressourceIdentifier As ResourceChangeIdentifier = identifier
                ' The zero-based index is shown as one-based, and only for resource types that can
                ' occur more than once. For example, Index 0 with a maximum of 4 gives the name
                ' followed by " 1", while a maximum of 1 gives the bare name.
                Dim resourceIndex As String = IIf(Me.Project.DevicePlatform.GetMaximumNumberOfResource(ressourceIdentifier.Type) <= 1, String.Empty, " " & (ressourceIdentifier.Index + 1))
                Return ResourceManager.GetResourceDisplayName(ressourceIdentifier.Type) & resourceIndex
            End If

            ' Identifiers other than resource identifiers get a fixed label. Subclasses can
            ' override this method to name their own kinds.
            Return "Unknown"
        End Function

#End Region

#Region "Abstract methods"

        ''' <summary>
        ''' Called under the DetectionResults lock, so the implementation runs while detection state
        ''' is held.
        ''' </summary>
        Public MustOverride Function CreateDetectionWorkItem() As ChangeDetectionWorkItem

        ''' <summary>
        ''' Also called under the DetectionResults lock. The returned item must expose its
        ''' Identifier and Action, because the WorkItemAdded handler copies both into the info.
        ''' </summary>
        Public MustOverride Function CreateSynchronizationWorkItem(identifier As ChangeIdentifier, action As ChangeSynchronizationAction) As ChangeSynchronizationWorkItem

#End Region

    End Class

End Namespace
