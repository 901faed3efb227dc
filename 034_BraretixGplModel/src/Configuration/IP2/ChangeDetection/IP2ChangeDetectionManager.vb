' Keeps at most one IP2 change detection manager per project in a shared registry guarded by a
' lock, and supplies the base manager with the IP2 work items for detection and synchronization.
' Callers get the manager through GetOrCreateGlobalInstance, which also subscribes to the
' project's Disposed event. When that event fires, the shared handler removes the project's entry
' and disposes its manager, so an entry lasts no longer than its project. DisposeGlobalInstance
' can also be called directly, and it does nothing when the project has no entry.
Namespace Configuration.IP2.ChangeDetection
    Public Class IP2ChangeDetectionManager
        Inherits ChangeDetectionManager

#Region " Class variables "

        ''' <summary>
        ''' Registry keyed by project; each access to it happens inside SyncLock on the dictionary
        ''' itself.
        ''' </summary>
        Private Shared _GlobalInstances As New Dictionary(Of Project, IP2ChangeDetectionManager)

#End Region

#Region " Construction "

        Public Sub New(ByVal project As Project)
            MyBase.New(project)
        End Sub

#End Region

#Region " Services "

        ''' <summary>
        ''' Each call returns a fresh work item bound to this manager's project.
        ''' </summary>
        Public Overrides Function CreateDetectionWorkItem() As ChangeDetectionWorkItem
            Return New IP2ChangeDetectionWorkItem(Me.Project)
        End Function

        Public Overrides Function CreateSynchronizationWorkItem(identifier As ChangeIdentifier, action As ChangeSynchronizationAction) As ChangeSynchronizationWorkItem
            Return New IP2ChangeSynchronizationWorkItem(Me.Project, identifier, action)
        End Function

        Public Shared Function HasGlobalInstance(project As Project) As Boolean
            SyncLock _GlobalInstances
                Return _GlobalInstances.ContainsKey(project)
            End SyncLock
        End Function

        Public Shared Function GetGlobalInstance(project As Project) As IP2ChangeDetectionManager
            SyncLock _GlobalInstances
                Dim existingInstance As IP2ChangeDetectionManager = Nothing
                If Not _GlobalInstances.TryGetValue(project, existingInstance) Then
                    Return Nothing
                End If

                Return existingInstance
            End SyncLock
        End Function

        Public Shared Function GetOrCreateGlobalInstance(project As Project) As IP2ChangeDetectionManager
            SyncLock _GlobalInstances
                ' SyncLock lets the thread that holds the lock take it again, so calling
                ' GetGlobalInstance here does not deadlock. The check and the insert below run
                ' under one lock hold, so two threads cannot both create a manager for the same
                ' project.
                Dim existingInstance As IP2ChangeDetectionManager = IP2ChangeDetectionManager.GetGlobalInstance(project)
                If existingInstance IsNot Nothing Then
                    Return existingInstance
                End If

                '// Create new instance to store in global list
                existingInstance = New IP2ChangeDetectionManager(project)
                _GlobalInstances(project) = existingInstance
                ' Subscribing only when an entry is created keeps one handler per registered
                ' project.
                IP2ChangeDetectionManager.SubscribeToProjectDisposition(project)

                Return existingInstance
            End SyncLock
        End Function

        Public Shared Sub DisposeGlobalInstance(project As Project)
            SyncLock _GlobalInstances
                Dim instance As IP2ChangeDetectionManager = IP2ChangeDetectionManager.GetGlobalInstance(project)
                If instance Is Nothing Then
                    Return
                End If

                ' Unhooking, removing the entry and disposing all happen under one lock hold, so
                ' no other caller of these shared methods can see the entry once disposal has
                ' started.
                IP2ChangeDetectionManager.UnsubscribeFromProjectDisposition(project)
                _GlobalInstances.Remove(project)
                instance.Dispose()
            End SyncLock
        End Sub

        Private Shared Sub SubscribeToProjectDisposition(project As Project)
            AddHandler project.Disposed, AddressOf IP2ChangeDetectionManager.OnProjectDisposed
        End Sub

        Private Shared Sub UnsubscribeFromProjectDisposition(project As Project)
            RemoveHandler project.Disposed, AddressOf IP2ChangeDetectionManager.OnProjectDisposed
        End Sub

        ''' <summary>
        ''' One shared handler serves every registered project, and the sender tells it which entry
        ''' to drop.
        ''' </summary>
        Private Shared Sub OnProjectDisposed(sender As Object, e As EventArgs)
            IP2ChangeDetectionManager.DisposeGlobalInstance(DirectCast(sender, Project))
        End Sub

#End Region

    End Class
End Namespace
