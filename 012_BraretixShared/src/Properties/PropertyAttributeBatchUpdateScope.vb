Namespace Properties

    ''' <summary>
    ''' A scope that allows to perform a group of tasks affecting the attributes of properties.
    ''' </summary>
    ''' <remarks>
    ''' You should use this scope using a Using statement to ensure the treatment is only applied when you are effectively done queueing changes. 
    ''' If the scope is nested in another parent scope, the changes are applied in the parent scope.
    ''' </remarks>
    Public Class PropertyAttributeBatchUpdateScope
        Implements IDisposable

        ''' <summary>
        ''' Hashtable containing the scopes active for a owned object.
        ''' </summary>
        Private Shared _CurrentScopes As New Dictionary(Of Object, PropertyAttributeBatchUpdateScope)
        ''' <summary>
        ''' The scope that we will become as the current scope after we are disposed.
        ''' If this is nothing then the scope will stop existing after we are disposed.
        ''' </summary>
        Private m_PreviousScope As PropertyAttributeBatchUpdateScope
        ''' <summary>
        ''' The owner of the scope.
        ''' </summary>
        Private m_ScopeOwner As Object
        ''' <summary>
        ''' Indicates if it is (or was) the root scope (eg: not enclosed within a parent scope).
        ''' </summary>
        Private m_IsRootScope As Boolean
        ''' <summary>
        ''' Batch updater maintained by the first scope requespting it in a nesting chain of scopes.
        ''' </summary>
        Private m_BatchUpdater As PropertyAttributeBatchUpdater


        ''' <summary>
        ''' Gets the <see cref="PropertyAttributeBatchUpdater">PropertyAttributeBatchUpdater</see> for the current (most recent) scope.
        ''' </summary>
        ''' <returns>
        ''' The <see cref="PropertyAttributeBatchUpdater">PropertyAttributeBatchUpdater</see> of the scope, or Nothing once the scope is disposed.
        ''' </returns>
        Public ReadOnly Property BatchUpdater() As PropertyAttributeBatchUpdater
            Get
                Return m_BatchUpdater
            End Get
        End Property


        ''' <summary>
        ''' Initializes a new instance of the <see cref="PropertyAttributeBatchUpdateScope">class</see>.
        ''' </summary>
        ''' <param name="scopeOwner">
        ''' The owner of the scope.
        ''' </param>
        ''' <param name="requestingRootScope">
        ''' True to request to create a new root scope (even if one already exists), false to create a scope nested within an existing parent scope.
        ''' </param>
        Private Sub New(ByVal scopeOwner As Object, ByVal requestingRootScope As Boolean)
            MyBase.New()
            m_ScopeOwner = scopeOwner
            ' Save the current scope (we will restore this as current when we are disposed).
            m_PreviousScope = GetCurrentScope(scopeOwner)
            ' Set ourself as the current scope.
            SetCurrentScope(m_ScopeOwner, Me)
            ' If there is no previous scope then we are the root scope.
            If m_PreviousScope Is Nothing OrElse requestingRootScope Then
                ' A root scope owns a new updater. When a root is forced while another scope is
                ' active, the older queue is flushed first. Those changes therefore land before
                ' anything queued in the new root.
                m_BatchUpdater = New PropertyAttributeBatchUpdater
                m_IsRootScope = True
                If Not m_PreviousScope Is Nothing Then
                    ' At this point the previous scope's BatchUpdater is the updater shared by its
                    ' whole nesting chain.
                    m_PreviousScope.BatchUpdater.ApplyQueuedChanges()
                End If
            Else
                ' Add additional task to the root scope's batch updater.
                m_BatchUpdater = m_PreviousScope.BatchUpdater
                ' Nested scopes share the root's updater and leave applying to it, so their
                ' changes wait until the root scope is disposed.
                m_IsRootScope = False
            End If
        End Sub

        ''' <summary>
        ''' Exits the scope, applying tasks if any are pending.
        ''' </summary>
        ''' <remarks>
        ''' If the scope is nested in a parent scope, tasks are applied in the parent scope.
        ''' </remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Set the previous scope to be the current scope (could be nothing if there wasn't one before).
            SetCurrentScope(m_ScopeOwner, m_PreviousScope)
            ' Scopes must be disposed in reverse order of acquisition, as Using blocks do.
            ' Disposing out of order restores the wrong scope as current for the owner.
            If m_IsRootScope Then
                ' We are done perform the change (or, if we are nesting, these changes
                ' will be performed in our parent scope).
                m_BatchUpdater.ApplyQueuedChanges()
            End If
            ' From here on BatchUpdater returns Nothing, so Dispose is meant to be called once.
            m_ScopeOwner = Nothing
            m_BatchUpdater = Nothing
            m_PreviousScope = Nothing
        End Sub

        ''' <summary>
        ''' Gets the current scope.
        ''' </summary>
        ''' <param name="scopeOwner">
        ''' The owner of the scope.
        ''' </param>
        ''' <returns>
        ''' The current scope corresponding to the owner if one exists, Nothing otherwise.
        ''' </returns>
        Private Shared Function GetCurrentScope(ByVal scopeOwner As Object) As Object
            ' The shared dictionary is keyed by owner, using the owner's equality. It is locked on
            ' every access because all threads share it.
            SyncLock _CurrentScopes
                If _CurrentScopes.ContainsKey(scopeOwner) Then
                    Return _CurrentScopes(scopeOwner)
                End If
            End SyncLock
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets the current scope.
        ''' </summary>
        ''' <param name="scopeOwner">
        ''' The owner of the scope.
        ''' </param>
        ''' <param name="scope">
        ''' The scope to set. If this parameter is Nothing then the current scope hash entry is removed.
        ''' </param>
        Private Shared Sub SetCurrentScope(ByVal scopeOwner As Object, ByVal scope As PropertyAttributeBatchUpdateScope)
            SyncLock _CurrentScopes
                ' Removing the entry when there is no previous scope stops the dictionary from
                ' holding the owner after its outermost scope ends.
                If scope Is Nothing Then
                    If _CurrentScopes.ContainsKey(scopeOwner) Then
                        _CurrentScopes.Remove(scopeOwner)
                    End If
                Else
                    If _CurrentScopes.ContainsKey(scopeOwner) Then
                        _CurrentScopes(scopeOwner) = scope
                    Else
                        _CurrentScopes.Add(scopeOwner, scope)
                    End If
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Acquires a scope.
        ''' </summary>
        ''' <param name="scopeOwner">
        ''' The owner of the scope.
        ''' </param>
        ''' <returns>
        ''' The scope.
        ''' </returns>
        Public Shared Function Acquire(ByVal scopeOwner As Object) As Object
            ' Joins the owner's current scope if there is one; otherwise the new scope becomes the
            ' root.
            Return New PropertyAttributeBatchUpdateScope(scopeOwner, False)
        End Function

        ''' <summary>
        ''' Acquires the root node.
        ''' </summary>
        ''' <param name="scopeOwner">
        ''' The owner of the scope.
        ''' </param>
        ''' <returns>
        ''' The root scope.
        ''' </returns>
        Public Shared Function AcquireNew(ByVal scopeOwner As Object) As Object
            ' Always creates a root, even inside another scope for the same owner.
            Return New PropertyAttributeBatchUpdateScope(scopeOwner, True)
        End Function

    End Class

End Namespace
