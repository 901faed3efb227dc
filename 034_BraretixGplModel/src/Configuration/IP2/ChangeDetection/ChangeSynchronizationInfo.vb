Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools

Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Holds information about a change synchronization.
    ''' </summary>
    Public Class ChangeSynchronizationInfo
        Implements INotifyPropertyChanged


        ' Member fields.
        Private m_State As ChangeSynchronizationState
        Private m_Description As String
        Private m_Error As Exception

        ' Property fields.
        Private _Identifier As ChangeIdentifier
        Private _Action As ChangeSynchronizationAction
        ''' <summary>
        ''' The field initializer runs before the constructor body. The constructor's
        ''' SetState(Pending) only replaces this stamp if Pending differs from the default value of
        ''' m_State.
        ''' </summary>
        Private _StateTimeStamps As New Dictionary(Of ChangeSynchronizationState, DateTime) From {{ChangeSynchronizationState.Pending, DateTime.Now}}

        ' Events.
        Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


        ' Properties.

        ''' <summary>
        ''' Gets the identifier of the object being changed.
        ''' </summary>
        Public ReadOnly Property Identifier As ChangeIdentifier
            Get
                Return _Identifier
            End Get
        End Property
        ''' <summary>
        ''' Gets the synchronization action associated with the change.
        ''' </summary>
        Public ReadOnly Property Action As ChangeSynchronizationAction
            Get
                Return _Action
            End Get
        End Property
        ''' <summary>
        ''' Gets the history of state changes. The key is the state 
        ''' and the value is the time at which the state was entered.
        ''' </summary>
        Public ReadOnly Property StateTimeStamps As Dictionary(Of ChangeSynchronizationState, DateTime)
            Get
                ' The live dictionary is returned. Each state keeps only the time it was last
                ' entered; re-entering a state overwrites the earlier stamp.
                Return _StateTimeStamps
            End Get
        End Property
        ''' <summary>
        ''' Gets the synchronization state.
        ''' </summary>
        Public ReadOnly Property State As ChangeSynchronizationState
            Get
                Return Me.m_State
            End Get
        End Property
        ''' <summary>
        ''' Gets the synchronization description.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Return Me.m_Description
            End Get
        End Property
        ''' <summary>
        ''' Gets an error (or nothing) if the synchronization failed.
        ''' </summary>
        Public ReadOnly Property [Error] As Exception
            Get
                Return Me.m_Error
            End Get
        End Property
        ''' <summary>
        ''' Gets whether the state is final (terminal). Terminal states are Succeeded, Cancelled and Failed.
        ''' </summary>
        Public ReadOnly Property Completed As Boolean
            Get
                ' Every other state, including Pending, counts as not completed.
                Return {ChangeSynchronizationState.Succeeded, _
                        ChangeSynchronizationState.Failed, _
                        ChangeSynchronizationState.Cancelled}.Contains(Me.State)
            End Get
        End Property


        ' Constructors.

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="identifier">The identifier of the object to update.</param>
        ''' <param name="action">The synchronization action.</param>
        Public Sub New(ByVal identifier As ChangeIdentifier, ByVal action As ChangeSynchronizationAction)
            ' Init properties.
            Me._Identifier = identifier
            Me._Action = action
            ' Called even when the state already equals Pending, so Description still gets its
            ' default text.
            Me.SetState(ChangeSynchronizationState.Pending)
        End Sub


        ' Methods.

        Public Sub SetState(ByVal state As ChangeSynchronizationState)
            Me.SetState(state, Nothing)
        End Sub

        Public Sub SetState(ByVal state As ChangeSynchronizationState, _
                            ByVal description As String)
            ' If a new state was specified then add a time stamp for that state.
            If Me.m_State <> state Then
                Dim oldState As ChangeSynchronizationState = Me.m_State
                Me.m_State = state
                ' The stamp is stored before the event is raised, so handlers already see the new
                ' time.
                Me.StateTimeStamps(state) = Date.Now
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "State", oldState, state))
            End If

            ' If no description was specified then use default description.
            If String.IsNullOrEmpty(description) Then
                ' The default text is for the requested state even when the state did not change.
                ' A null or empty description therefore cannot clear Description through SetState.
                description = GetDefaultDescription(state)
            End If

            ' Update description.
            Me.SetDescription(description)
        End Sub

        Public Shared Function GetDefaultDescription(ByVal state As ChangeSynchronizationState) As String
            Return EnumTools.GetEnumMemberDescription(GetType(ChangeSynchronizationState), state)
        End Function

        Public Sub SetDescription(ByVal description As String)
            ' The shared String.Equals accepts Nothing on either side. No event is raised when the
            ' text is the same.
            If String.Equals(Me.m_Description, description) Then Return

            Dim oldDescription As String = Me.m_Description
            Me.m_Description = description
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "Description", oldDescription, description))
        End Sub

        Public Sub SetError(ByVal [error] As Exception)
            ' Compared by reference. A different exception instance always replaces the stored one
            ' and raises the event. State is not changed here.
            If Me.m_Error Is [error] Then Return

            Dim oldError As Exception = Me.m_Error
            Me.m_Error = [error]
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "Error", oldError, [error]))
        End Sub

    End Class

    ''' <summary>
    ''' Collection of change synchronization info items (thread-safe).
    ''' </summary>
    Public Class ChangeSynchronizationInfoCollection
        Inherits ThreadSafePowerListProxy(Of ChangeSynchronizationInfo)

        ' Constructors.

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        Public Sub New()
            MyBase.New(New PowerList(Of ChangeSynchronizationInfo))
        End Sub


        ' Methods.

        ''' <summary>
        ''' Remove all items that are completed.
        ''' </summary>
        Public Sub RemoveCompleted()
            SyncLock Me.SyncRoot
                For Each item As ChangeSynchronizationInfo In Me
                    If item.Completed Then Me.Remove(item)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Reduces the collection to the given size.
        ''' </summary>
        ''' <param name="size">The size in number of items.</param>
        ''' <remarks>
        ''' The first completed items are removed as much as possible,
        ''' then the excessing items are removed regardless of whether
        ''' they have completed or not.
        ''' </remarks>
        Public Sub Reduce(ByVal size As Integer)
            ' Reduce size.
            SyncLock Me.SyncRoot
                ' Zero clears every item, pending ones included.
                If size = 0 Then
                    Me.Clear()
                    Return
                End If

                ' First pass goes from the front of the list and removes only completed items.
                ' After each item it checks whether the count already fits.
                For Each syncInfo In Me
                    ' If completed then remove.
                    If syncInfo.Completed Then
                        Me.Remove(syncInfo)
                    End If

                    ' Check if we can stop.
                    If Me.Count <= size Then
                        Return
                    End If
                Next

                ' If no completed item exists and the items count is still excessive then
                ' just remove all excessing items.
                For Each syncInfo In Me
                    ' Second pass removes from the front regardless of state, so pending items are
                    ' dropped too.
                    Me.Remove(syncInfo)

                    ' Check if we can stop.
                    If Me.Count <= size Then Return
                Next
            End SyncLock
        End Sub
    End Class
End Namespace
