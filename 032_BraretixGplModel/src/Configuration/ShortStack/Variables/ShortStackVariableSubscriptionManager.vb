' Keeps live variables filled with values read from the project's device, but only those whose
' value property has at least one subscriber. Initialize or Start launches a background task that
' loops until cancelled, pausing one second between passes. On each pass, when the manager is
' enabled and the device is online, it gets a multiple configuration property manager from the
' device's Lon service. It then groups the subscribed variables by the network variable or
' configuration property behind them, reads those from the device, and pushes each one back into
' its variables. The variable list follows the variable manager's added and removed events, and
' subscriptions sit in a dictionary with its own lock. Stop cancels and waits, while a Start
' during a pending cancel makes the task's continuation launch a new one.
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack.Variables
    Public Class ShortStackVariableSubscriptionManager
        Implements IPropertySubscriptionManager, IDisposable

        ''' <summary>
        ''' Set once by Dispose, after which Start throws ObjectDisposedException.
        ''' </summary>
        Private m_Disposed As Boolean

        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below track added and removed variables.
        ''' Setting it to Nothing in Dispose detaches those handlers and makes every later poller
        ''' pass skip the device.
        ''' </summary>
        Private WithEvents m_VariableManager As VariableManager
        ''' <summary>
        ''' Rejects duplicates and Nothing. The poller walks a ToArray copy, so event-driven adds
        ''' and removes don't disturb a pass in progress.
        ''' </summary>
        Private m_Variables As PowerList(Of ShortStackLiveVariable)
        ''' <summary>
        ''' A property keeps its key only while it has subscribers, because Unsubscribe drops the
        ''' key once the list empties.
        ''' </summary>
        Private m_SubscribedValues As New Dictionary(Of ObjectProperty, PowerList(Of ISubscriber))

        ''' <summary>
        ''' Created again on every pass. It stays Nothing when the manager is disabled or the device
        ''' is offline, and then the pass reads nothing.
        ''' </summary>
        Private m_ShortStackServiceManager As MultipleConfigurationPropertyManager
        Private m_ConfigurationPropertiesToRead As New List(Of IConfigurationPropertyElement)
        Private m_NetworkVariablessToRead As New List(Of INetworkVariable)
        ''' <summary>
        ''' Each entity is a key once and lists every variable bound to it, so an entity shared by
        ''' several variables is read only once per pass.
        ''' </summary>
        Private m_VariableReferenceMatch As New Dictionary(Of ILonDataObject, List(Of ShortStackLiveVariable))
        Private m_ReadResult As Dictionary(Of ILonDataObject, Object)

        Private m_PollerCancellationTokenSource As Threading.CancellationTokenSource
        ''' <summary>
        ''' A copy of the token that RunPoller and PollVariables check. The continuation disposes
        ''' the source but never touches this copy.
        ''' </summary>
        Private m_PollerCancellationToken As Threading.CancellationToken
        Private m_PollerTask As Threading.Tasks.Task
        ''' <summary>
        ''' Set when Start arrives while a cancel is still pending. It is cleared by FlagToStop and
        ''' by the continuation that performs the restart.
        ''' </summary>
        Private m_MustRestart As Boolean

        Public ReadOnly Property IsRunning As Boolean
            Get
                ' Stays True from Start until the continuation clears the field, including while a
                ' cancel is still winding down.
                Return Me.m_PollerTask IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property VariableManager As VariableManager
            Get
                Return Me.m_VariableManager
            End Get
        End Property

        ''' <summary>
        ''' Read at the start of each pass. False keeps the loop alive but skips device access.
        ''' </summary>
        Private m_Enabled As Boolean = True
        Public Property Enabled As Boolean Implements IPropertySubscriptionManager.Enabled
            Get
                Return Me.m_Enabled
            End Get
            Set(value As Boolean)
                Me.m_Enabled = value
            End Set
        End Property

        Public Sub New(variableManager As VariableManager)
            Me.m_VariableManager = variableManager

            Me.m_Variables = New PowerList(Of ShortStackLiveVariable)() With {.AllowMultipleInstances = False, .AllowNullValues = False}
        End Sub

        ''' <summary>
        ''' Registers the variables that already exist, then starts polling. Variables added later
        ''' arrive through the VariableAdded handler.
        ''' </summary>
        Public Sub Initialize() Implements IPropertySubscriptionManager.Initialize
            For Each var As ShortStackLiveVariable In Me.m_VariableManager.GetVariables(Of ShortStackLiveVariable)()
                Me.RegisterVariable(var)
            Next

            Me.Start()
        End Sub

        Public Sub Start()
            ' The same lock is taken by the continuation, Stop, FlagToStop and Dispose, so task
            ' creation and teardown never overlap.
            SyncLock Me
                If Me.m_Disposed Then Throw New ObjectDisposedException("ShortStackVariableSubscriptionManager")

                ' Are we already started ?
                If Me.m_PollerTask Is Nothing Then
                    ' No. Start the Poller task.
                    Me.m_PollerCancellationTokenSource = New Threading.CancellationTokenSource
                    Me.m_PollerCancellationToken = Me.m_PollerCancellationTokenSource.Token
                    ' If the token is already cancelled when the task is scheduled, the task ends
                    ' as cancelled without running RunPoller.
                    Me.m_PollerTask = Threading.Tasks.Task.Run(AddressOf Me.RunPoller, Me.m_PollerCancellationToken)
                    ' Runs however the task ends, whether cancelled, faulted or complete. It
                    ' clears the task and the source so IsRunning turns False and the next Start
                    ' builds a fresh pair.
                    Me.m_PollerTask.ContinueWith(
                        Sub()
                            SyncLock Me
                                Me.m_PollerCancellationTokenSource.Dispose()
                                Me.m_PollerCancellationTokenSource = Nothing

                                Me.m_PollerTask = Nothing

                                If Me.m_MustRestart Then
                                    Me.m_MustRestart = False
                                    ' Monitor locks are reentrant, so calling Start while holding
                                    ' the same lock doesn't deadlock. Example: Stop cancels, Start
                                    ' comes in before the task ends and sets the flag, then the
                                    ' task ends and this line starts a new one.
                                    Me.Start()
                                End If
                            End SyncLock
                        End Sub)
                Else
                    ' Yes. Check if the client code has specifically requested a stop.
                    ' Typically a stop is simply a cancel request.
                    If Me.m_PollerCancellationToken.IsCancellationRequested Then
                        ' Yes. We must restart the task ...
                        Me.m_MustRestart = True
                    End If
                End If
            End SyncLock
        End Sub

        Public Sub [Stop]()
            Me.Stop(Threading.Timeout.InfiniteTimeSpan)
        End Sub

        Public Function StopAsync() As Threading.Tasks.Task
            Return StopAsync(Threading.Timeout.InfiniteTimeSpan)
        End Function

        Public Function StopAsync(tiemout As TimeSpan) As Threading.Tasks.Task(Of Boolean)
            ' Runs the blocking Stop on the thread pool. The result is False when the timeout
            ' elapses first.
            Return Threading.Tasks.Task.Run(Of Boolean)(Function() Me.Stop(tiemout))
        End Function

        ''' <summary>
        ''' Cancels first and then waits while holding the lock. The continuation needs that lock
        ''' too, so IsRunning can still read True for a moment after this returns True.
        ''' </summary>
        Public Function [Stop](tiemout As TimeSpan) As Boolean
            SyncLock Me
                Me.FlagToStop()
                If Not Me.AwaitStop(tiemout) Then Return False
            End SyncLock

            Return True
        End Function

        ''' <summary>
        ''' Requests cancellation without waiting, and also drops any pending restart. Exceptions
        ''' are ignored.
        ''' </summary>
        Public Sub FlagToStop()
            SyncLock Me
                Try
                    If Me.m_PollerTask IsNot Nothing Then
                        Me.m_PollerCancellationTokenSource.Cancel()
                        Me.m_MustRestart = False
                    End If
                Catch ex As Exception

                End Try
            End SyncLock
        End Sub

        Public Sub AwaitStop()
            Me.AwaitStop(Threading.Timeout.InfiniteTimeSpan)
        End Sub

        ''' <summary>
        ''' Not locked. Wait on a task that ended by cancellation throws an AggregateException; the
        ''' catch turns that into True, so a cancelled poller counts as stopped.
        ''' </summary>
        Public Function AwaitStop(tiemout As TimeSpan) As Boolean
            Try
                If Me.m_PollerTask IsNot Nothing Then
                    ' Wait until the pollerTask completes or the timeout elapses
                    If Not Me.m_PollerTask.Wait(tiemout) Then Return False
                End If
            Catch ex As Exception

            End Try

            Return True
        End Function

        ''' <summary>
        ''' Cancels without waiting. Clearing the variable manager detaches its events and makes the
        ''' poller skip the device on any pass that still runs.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock Me
                If Me.m_Disposed Then Return

                Me.FlagToStop()

                Me.m_VariableManager = Nothing
                Me.m_ShortStackServiceManager = Nothing

                Me.m_Disposed = True
            End SyncLock
        End Sub

        ''' <summary>
        ''' Called from Initialize and from the added event. Duplicates and Nothing are rejected by
        ''' the list's settings.
        ''' </summary>
        Public Sub RegisterVariable(variable As ShortStackLiveVariable)
            Me.m_Variables.Add(variable)
        End Sub

        Public Sub UnregisterVariable(variable As ShortStackLiveVariable)
            Me.m_Variables.Remove(variable)
        End Sub

        ''' <summary>
        ''' Variables of other types are ignored. Only ShortStackLiveVariable instances are polled.
        ''' </summary>
        Private Sub m_VariableManager_VariableAdded(sender As Object, e As VariableEventArgs) Handles m_VariableManager.VariableAdded
            If TypeOf e.Variable Is ShortStackLiveVariable Then
                Me.RegisterVariable(DirectCast(e.Variable, ShortStackLiveVariable))
            End If
        End Sub

        Private Sub m_VariableManager_VariableRemoved(sender As Object, e As VariableEventArgs) Handles m_VariableManager.VariableRemoved
            If TypeOf e.Variable Is ShortStackLiveVariable Then
                Me.UnregisterVariable(DirectCast(e.Variable, ShortStackLiveVariable))
            End If
        End Sub

        ''' <summary>
        ''' The first pass runs right away and later passes wait 1000 ms. Cancelling during the
        ''' delay makes Wait throw an AggregateException that wraps a cancellation, which the
        ''' handler below rethrows to end the task.
        ''' </summary>
        Private Sub RunPoller()
            Dim hasIteration As Boolean = False

            While True
                Try
                    If hasIteration Then
                        Threading.Tasks.Task.Delay(1000, Me.m_PollerCancellationToken).Wait()
                    End If

                    ' Cleared on every pass so a manager from a pass when the device was online is
                    ' never reused after it goes offline.
                    Me.m_ShortStackServiceManager = Nothing

                    If Me.Enabled AndAlso Me.VariableManager IsNot Nothing AndAlso Me.VariableManager.Project IsNot Nothing AndAlso Me.VariableManager.Project.DevicePlatform IsNot Nothing AndAlso Me.VariableManager.Project.DevicePlatform.DeviceIsOnline = True Then
                        ' The device is cast to INetworkObject to reach its Lon service.
                        Me.m_ShortStackServiceManager = DirectCast(Me.m_VariableManager.Project.DevicePlatform.Device, INetworkObject).GetService(Of ILonService)().CreateMultipleConfigurationPropertyManager()
                    End If

                    If Me.m_ShortStackServiceManager IsNot Nothing Then
                        Me.PollVariables()
                    End If
                Catch oce As OperationCanceledException
                    ' Rethrowing ends the loop. Because the exception carries the task's own
                    ' token, the task finishes as cancelled.
                    Throw
                Catch ae As AggregateException
                    ' Only a cancellation found inside the aggregate ends the loop. Any other
                    ' aggregate, like any other exception, is swallowed and polling goes on.
                    For Each flatEx As Exception In ae.Flatten.InnerExceptions
                        If TypeOf flatEx Is OperationCanceledException Then
                            Throw flatEx
                        End If
                    Next
                Catch ex As Exception

                Finally
                    ' Set even after a failure, so a pass that keeps throwing still waits a second
                    ' before retrying instead of spinning.
                    hasIteration = True
                End Try
            End While
        End Sub

        ''' <summary>
        ''' Checks for cancellation between stages so a stop request never leads to a new device
        ''' read.
        ''' </summary>
        Private Sub PollVariables()
            Me.m_PollerCancellationToken.ThrowIfCancellationRequested()

            Me.BuildReferences()

            Me.m_PollerCancellationToken.ThrowIfCancellationRequested()

            Me.ReadValuesFromDevice()

            Me.m_PollerCancellationToken.ThrowIfCancellationRequested()

            Me.WriteValuesToVariables()
        End Sub

        Private Sub BuildReferences()
            ' All three collections are rebuilt from scratch, so variables that lost their
            ' subscribers or were removed drop out of the pass.
            Me.m_VariableReferenceMatch.Clear()
            Me.m_ConfigurationPropertiesToRead.Clear()
            Me.m_NetworkVariablessToRead.Clear()

            ' Store all the variables to read
            For Each variable In Me.m_Variables.ToArray
                ' HasSubscribers returns a boxed Boolean, so this test is late-bound.
                If Not Me.HasSubscribers(variable.Value) Then Continue For

                ' Extract the node used by the variable
                Dim dataPointNode = variable.Target.Value.GetDataPointNode()

                If dataPointNode IsNot Nothing Then
                    ' Obtain the network variable or configuration property from the tree node
                    Dim entity = dataPointNode.OwnerEntity
                    ' On first sight an entity is queued by kind. Example: two variables on the
                    ' same network variable give one Refresh, and both land in its list.
                    If Not Me.m_VariableReferenceMatch.ContainsKey(entity) Then
                        Select Case True
                            Case TypeOf entity Is INetworkVariable
                                Me.m_NetworkVariablessToRead.Add(entity)
                            ' An entity of neither kind still gets a key, so its variables still
                            ' receive SetValue, but nothing is read for it.
                            Case TypeOf entity Is IConfigurationPropertyElement
                                Me.m_ConfigurationPropertiesToRead.Add(entity)
                        End Select

                        Me.m_VariableReferenceMatch.Add(entity, New List(Of ShortStackLiveVariable))
                    End If

                    Me.m_VariableReferenceMatch.Item(entity).Add(variable)
                End If
            Next
        End Sub
        Private Sub ReadValuesFromDevice()
            Me.m_ReadResult = Nothing

            ' Read the properties
            If Me.m_ConfigurationPropertiesToRead.Count > 0 Then
                ' The element list is emptied before this pass's properties are added, so the
                ' batch read holds only currently subscribed properties.
                Me.m_ShortStackServiceManager.ConfigurationPropertyElements.Clear()
                For Each confProperty In Me.m_ConfigurationPropertiesToRead
                    If Not Me.m_ShortStackServiceManager.ConfigurationPropertyElements.Contains(confProperty) Then Me.m_ShortStackServiceManager.ConfigurationPropertyElements.Add(confProperty)
                Next

                Try
                    Me.m_PollerCancellationToken.ThrowIfCancellationRequested()

                    ' All properties are read in one call. Failures are swallowed, so network
                    ' variables are still refreshed and SetValue still runs with whatever each
                    ' entity holds.
                    Me.m_ShortStackServiceManager.Read(True)
                Catch ex As Exception

                End Try
            End If


            ' Read the network variables
            For Each networkVariable In Me.m_NetworkVariablessToRead
                Me.m_PollerCancellationToken.ThrowIfCancellationRequested()

                ' Not guarded here: a failing Refresh ends the pass in RunPoller and skips
                ' WriteValuesToVariables until the next pass.
                networkVariable.Refresh()
            Next
        End Sub

        ''' <summary>
        ''' Hands each entity to every variable bound to it. Each SetValue sits inside BeginUpdate
        ''' and EndUpdate on the variable's value.
        ''' </summary>
        Private Sub WriteValuesToVariables()
            For Each entry In Me.m_VariableReferenceMatch
                For Each variable In entry.Value
                    Try
                        variable.Value.BeginUpdate()
                        variable.SetValue(entry.Key)
                    Finally
                        ' In Finally so a throwing SetValue still ends the update. The exception
                        ' then ends the pass.
                        variable.Value.EndUpdate()
                    End Try
                Next
            Next
        End Sub

#Region "ISubscriptionManager Interface Implementation"
        ' Subscribers subscribe a value to a property. This class stores the value
        ' and the subscribers.
        Sub Subscribe(prop As ObjectProperty, subscriber As ISubscriber) Implements IPropertySubscriptionManager.Subscribe
            ' Locks the dictionary rather than Me, so subscribing never waits on Start, Stop or
            ' Dispose.
            SyncLock Me.m_SubscribedValues
                Dim subscribers As PowerList(Of ISubscriber) = Nothing
                If Me.m_SubscribedValues.TryGetValue(prop, subscribers) = False Then
                    ' Each property gets its own list that rejects duplicate subscribers and
                    ' Nothing.
                    subscribers = New PowerList(Of ISubscriber) With {.AllowMultipleInstances = False, .AllowNullValues = False}
                    Me.m_SubscribedValues.Add(prop, subscribers)
                End If
                subscribers.Add(subscriber)
            End SyncLock
        End Sub
        Sub Unsubscribe(prop As ObjectProperty, subscriber As ISubscriber) Implements IPropertySubscriptionManager.Unsubscribe
            SyncLock Me.m_SubscribedValues
                Dim subscribers As PowerList(Of ISubscriber) = Nothing
                If Me.m_SubscribedValues.TryGetValue(prop, subscribers) = False Then Exit Sub

                ' Removing the last subscriber also drops the key, so HasSubscribers turns False
                ' and the poller stops reading that property.
                subscribers.Remove(subscriber)

                ' No more subscribers, remove the value from the list
                If subscribers.Count = 0 Then Me.m_SubscribedValues.Remove(prop)
            End SyncLock
        End Sub
        ' Indicates whether at least one subscriber has subscribed to the value
        Function HasSubscribers(prop As ObjectProperty) As Object Implements IPropertySubscriptionManager.HasSubscribers
            ' Returns a boxed Boolean. A property with no entry gives False.
            SyncLock Me.m_SubscribedValues
                Dim subscribers As PowerList(Of ISubscriber) = Nothing
                If Me.m_SubscribedValues.TryGetValue(prop, subscribers) = False Then Return False

                Return Not subscribers.Count = 0
            End SyncLock
        End Function
        ' Indicates whether the specified subscriber has already subscribed to the value
        Function IsSubscribed(prop As ObjectProperty, subscriber As ISubscriber) As Object Implements IPropertySubscriptionManager.IsSubscribed
            SyncLock Me.m_SubscribedValues
                Dim subscribers As PowerList(Of ISubscriber) = Nothing
                ' A property with no entry gives False without looking up the subscriber.
                If Me.m_SubscribedValues.TryGetValue(prop, subscribers) = False Then Return False

                Return subscribers.Contains(subscriber)
            End SyncLock
        End Function

#End Region
    End Class
End Namespace
