' Keeps live BACnet variables current by polling the online device on a background task. Variables
' come from the VariableManager at Initialize and afterwards through its added and removed events.
' Subscribers register per ObjectProperty through Subscribe and Unsubscribe. Each poll cycle
' builds one deduplicated list of references for variables whose value has subscribers, reads them
' in a single ReadObjectProperties call, and pushes each result into every variable mapped to it.
' The poller runs until its token is cancelled through FlagToStop, Stop or Dispose.
Imports System.Threading.Tasks
Imports Braretix.Gpl.Model.Configuration.Common.Variables
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Collections
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.Common.Variables
  Public Class BacnetVariableSubscriptionManager
    Implements IPropertySubscriptionManager, IDisposable

    Private m_Disposed As Boolean
    Private WithEvents m_VariableManager As VariableManager
    Public ReadOnly Property VariableManager As VariableManager
      Get
        Return m_VariableManager
      End Get
    End Property

    ''' <summary>
    ''' Every registered live variable, subscribed or not; AllowMultipleInstances and
    ''' AllowNullValues are turned off.
    ''' </summary>
    Private m_Variables As PowerList(Of LiveBacnetVariable)
    ''' <summary>
    ''' Subscribers per property; every access locks this dictionary because the poller reads it
    ''' from its own thread.
    ''' </summary>
    Private m_SubscribedValues As Dictionary(Of ObjectProperty, PowerList(Of ISubscriber)) = New Dictionary(Of ObjectProperty, PowerList(Of ISubscriber))

    Private m_BacnetService As IBacnetService
    ''' <summary>
    ''' Rebuilt each cycle by BuildReferences: the distinct references to read, and for each one the
    ''' variables sharing it.
    ''' </summary>
    Private m_ReferencesToRead As New List(Of ObjectPropertyReference)
    Private m_VariableReferenceMatch As New Dictionary(Of ObjectPropertyReference, List(Of LiveBacnetVariable))
    Private m_ReadResult As Dictionary(Of ObjectPropertyReference, Object)

    ''' <summary>
    ''' Checked by the poller on each pass; turning it off pauses reading without ending the task.
    ''' </summary>
    Private m_Enabled As Boolean = True
    Public Property Enabled As Boolean Implements IPropertySubscriptionManager.Enabled
      Get
        Return m_Enabled
      End Get
      Set(value As Boolean)
        m_Enabled = value
      End Set
    End Property

    Public Sub New(variableManager As VariableManager)
      Me.m_VariableManager = variableManager
      m_Variables = New PowerList(Of LiveBacnetVariable) With {.AllowMultipleInstances = False, .AllowNullValues = False}
    End Sub
    ''' <summary>
    ''' Registers the variables already present, then starts the poller; later additions arrive
    ''' through the VariableAdded handler.
    ''' </summary>
    Public Sub Initialize() Implements IPropertySubscriptionManager.Initialize

      'ajouter toutes les variable busnet déja présent
      For Each liveVar As LiveBacnetVariable In m_VariableManager.GetVariables(Of LiveBacnetVariable)
        RegisterVariable(liveVar)
      Next

      Start()

    End Sub

    Public Sub Start()

      SyncLock Me
        If m_Disposed Then Throw New ObjectDisposedException("BacnetVariableSubscriptionManager")
        ' Start does nothing while a poller is running and throws after Dispose.
        If m_PollerTask Is Nothing OrElse m_PollerTask.IsCompleted Then
          If m_PollerCancellationTokenSource IsNot Nothing Then m_PollerCancellationTokenSource.Dispose()
          m_PollerCancellationTokenSource = New Threading.CancellationTokenSource
          m_PollerCancellationToken = m_PollerCancellationTokenSource.Token
          ' The token also goes to Task.Run, so a cancellation before the task starts leaves it
          ' cancelled without running RunPoller.
          m_PollerTask = System.Threading.Tasks.Task.Run(AddressOf RunPoller, m_PollerCancellationToken)
          ' Runs after any completion, including cancelled or faulted ones. The identity test
          ' keeps a late continuation of an old task from clearing the fields of a poller started
          ' after it.
          m_PollerTask.ContinueWith(Sub(t As System.Threading.Tasks.Task)
                                      SyncLock Me
                                        If m_PollerTask Is t Then PollerTasksCompletedSuccessfully()
                                      End SyncLock
                                    End Sub)
        End If
      End SyncLock


    End Sub
    Public Sub [Stop]()
      Me.Stop(System.Threading.Timeout.InfiniteTimeSpan)
    End Sub
    ''' <summary>
    ''' Cancels and waits while holding the instance lock; returns False only when the poller has
    ''' not ended within the timeout.
    ''' </summary>
    Public Function [Stop](ByVal tiemout As TimeSpan) As Boolean

      SyncLock Me

        FlagToStop()
        If Not AwaitStop(tiemout) Then Return False
        Return True

      End SyncLock

    End Function
    Public Function StopAsync() As System.Threading.Tasks.Task
      Return StopAsync(System.Threading.Timeout.InfiniteTimeSpan)
    End Function
    Public Function StopAsync(ByVal tiemout As TimeSpan) As System.Threading.Tasks.Task(Of Boolean)
      Return System.Threading.Tasks.Task.Run(Function() Me.Stop(tiemout))
    End Function
    Public Sub FlagToStop()

      SyncLock Me
        Try
          If m_PollerTask IsNot Nothing Then
            m_PollerCancellationTokenSource.Cancel()
          End If
        Catch ex As Exception
          'ignore
        End Try
      End SyncLock

    End Sub
    Public Sub AwaitStop()
      Me.AwaitStop(System.Threading.Timeout.InfiniteTimeSpan)
    End Sub
    ''' <summary>
    ''' A cancelled or faulted task makes Wait throw; this is caught and counted as stopped, so only
    ''' a timeout returns False.
    ''' </summary>
    Public Function AwaitStop(ByVal tiemout As TimeSpan) As Boolean

      Try
        If m_PollerTask IsNot Nothing AndAlso Not m_PollerTask.Wait(tiemout) Then
          Return False
        End If
      Catch ex As Exception
        'ignore
      End Try

      Return True

    End Function

    ''' <summary>
    ''' Cancels without waiting. Clearing the WithEvents field detaches both variable manager
    ''' handlers, and the poller's VariableManager check then skips reading.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      SyncLock Me
        If Not m_Disposed Then
          FlagToStop()
          m_VariableManager = Nothing
          m_BacnetService = Nothing
          m_Disposed = True
        End If
      End SyncLock
    End Sub

    Public Sub RegisterVariable(variable As LiveBacnetVariable)
      m_Variables.Add(variable)
    End Sub
    Public Sub UnregisterVariable(variable As LiveBacnetVariable)
      m_Variables.Remove(variable)
    End Sub
    Private Sub m_VariableManager_VariableAdded(sender As Object, e As VariableEventArgs) Handles m_VariableManager.VariableAdded
      If TypeOf e.Variable Is LiveBacnetVariable Then
        RegisterVariable(DirectCast(e.Variable, LiveBacnetVariable))
      End If
    End Sub
    Private Sub m_VariableManager_VariableRemoved(sender As Object, e As VariableEventArgs) Handles m_VariableManager.VariableRemoved
      If TypeOf e.Variable Is LiveBacnetVariable Then
        UnregisterVariable(DirectCast(e.Variable, LiveBacnetVariable))
      End If
    End Sub


    Private m_PollerCancellationTokenSource As System.Threading.CancellationTokenSource
    Private m_PollerCancellationToken As System.Threading.CancellationToken
    Private m_PollerTask As System.Threading.Tasks.Task
    Private Sub RunPoller()

      ' False only on the first pass, so every later pass waits one second before polling.
      Dim lastLoopWasFalse As Boolean = False
      While True

        Try

          If lastLoopWasFalse Then
            System.Threading.Tasks.Task.Delay(1000, m_PollerCancellationToken).Wait()
          End If

          ' The service is fetched anew each pass, so it is used only while Enabled is on and the
          ' device reports online.
          m_BacnetService = Nothing
          If Me.Enabled AndAlso VariableManager IsNot Nothing AndAlso VariableManager.Project IsNot Nothing AndAlso VariableManager.Project.DevicePlatform IsNot Nothing AndAlso VariableManager.Project.DevicePlatform.DeviceIsOnline Then
            m_BacnetService = VariableManager.Project.DevicePlatform.Device.GetService(Of IBacnetService)()
          End If

          If m_BacnetService IsNot Nothing Then
            PollVariables()
          End If

        Catch ex As OperationCanceledException
          ' Cancellation is the only way out of the loop; ThrowIfCancellationRequested lands here.
          Throw
        Catch ex As AggregateException
          ' The cancelled Delay arrives wrapped in an AggregateException from Wait. A cancellation
          ' inside it ends the loop; any other error is dropped and the loop goes on.
          For Each innerEx As Exception In ex.Flatten.InnerExceptions
            If TypeOf innerEx Is OperationCanceledException Then Throw innerEx
          Next
        Catch ex As Exception

        End Try
        lastLoopWasFalse = True
      End While

    End Sub

    Private Sub PollVariables()

      m_PollerCancellationToken.ThrowIfCancellationRequested()
      BuildReferences()
      m_PollerCancellationToken.ThrowIfCancellationRequested()
      ReadValuesFromDevice()
      m_PollerCancellationToken.ThrowIfCancellationRequested()
      WriteValuesToVariables()

    End Sub
    Private Sub BuildReferences()

      m_VariableReferenceMatch.Clear()
      m_ReferencesToRead.Clear()

      'retrieve the references to read (avoid doublons)
      For Each var As LiveBacnetVariable In m_Variables.ToArray
        If Not HasSubscribers(var.Value) Then Continue For

        ' The online device's own instance resolves references set to the local device.
        Dim objRef = var.Target.Value.ToObjectPropertyReference(m_BacnetService.DeviceObject.ObjectIdentifier.InstanceId)
        ' Equal references are found with the = operator, and the first one stays the dictionary
        ' key, so two variables targeting the same property share one read.
        Dim matchingRef = m_ReferencesToRead.FirstOrDefault(Function(existingRef) existingRef = objRef)
        If matchingRef Is Nothing Then
          matchingRef = objRef
          m_ReferencesToRead.Add(matchingRef)
          m_VariableReferenceMatch.Add(matchingRef, New List(Of LiveBacnetVariable))
        End If

        m_VariableReferenceMatch(matchingRef).Add(var)

      Next

    End Sub
    Private Sub ReadValuesFromDevice()

      m_ReadResult = Nothing
      If m_ReferencesToRead.Count <> 0 Then
        Try
          ' A failed read leaves m_ReadResult Nothing, so WriteValuesToVariables does nothing this
          ' cycle.
          m_ReadResult = m_BacnetService.ReadObjectProperties(m_ReferencesToRead)
        Catch ex As Exception
        End Try
      End If

    End Sub

    Private Sub WriteValuesToVariables()

      If m_ReadResult IsNot Nothing Then
        For Each readResult As KeyValuePair(Of ObjectPropertyReference, Object) In m_ReadResult
          If Not m_VariableReferenceMatch.ContainsKey(readResult.Key) Then Continue For
          For Each liveVar As LiveBacnetVariable In m_VariableReferenceMatch(readResult.Key)
            Try
              ' EndUpdate runs in Finally even when FastSetValue throws, and the error is dropped
              ' so the remaining variables still get their values.
              liveVar.Value.BeginUpdate()
              liveVar.Value.FastSetValue(readResult.Value)
            Catch ex As Exception
            Finally
              liveVar.Value.EndUpdate()
            End Try
          Next
        Next
      End If

    End Sub


    Public Sub Subscribe(prop As ObjectProperty, subscriber As ISubscriber) Implements IPropertySubscriptionManager.Subscribe

      SyncLock m_SubscribedValues
        Dim updatable As PowerList(Of ISubscriber) = Nothing
        If Not m_SubscribedValues.TryGetValue(prop, updatable) Then
          updatable = New PowerList(Of ISubscriber) With {.AllowMultipleInstances = False, .AllowNullValues = False}
          m_SubscribedValues.Add(prop, updatable)
        End If

        updatable.Add(subscriber)

      End SyncLock

    End Sub
    Public Sub Unsubscribe(prop As ObjectProperty, subscriber As ISubscriber) Implements IPropertySubscriptionManager.Unsubscribe

      SyncLock m_SubscribedValues
        Dim updatable As PowerList(Of ISubscriber) = Nothing
        If Not m_SubscribedValues.TryGetValue(prop, updatable) Then Exit Sub
        updatable.Remove(subscriber)
        ' An emptied list is removed, so the map holds only properties with subscribers.
        If updatable.Count = 0 Then m_SubscribedValues.Remove(prop)
      End SyncLock

    End Sub
    Public Function HasSubscribers(prop As ObjectProperty) Implements IPropertySubscriptionManager.HasSubscribers

      SyncLock m_SubscribedValues
        Dim updatable As PowerList(Of ISubscriber) = Nothing
        If Not m_SubscribedValues.TryGetValue(prop, updatable) Then Return False
        Return updatable.Count <> 0
      End SyncLock

    End Function
    Public Function IsSubscribed(prop As ObjectProperty, subscriber As ISubscriber) Implements IPropertySubscriptionManager.IsSubscribed

      SyncLock m_SubscribedValues
        Dim updatable As PowerList(Of ISubscriber) = Nothing
        If Not m_SubscribedValues.TryGetValue(prop, updatable) Then Return False
        Return updatable.Contains(subscriber)
      End SyncLock

    End Function

    ''' <summary>
    ''' Called from the completion continuation whatever the outcome; clearing these fields lets the
    ''' next Start create a fresh token source and task.
    ''' </summary>
    Private Sub PollerTasksCompletedSuccessfully()
      m_PollerCancellationTokenSource.Dispose()
      m_PollerCancellationTokenSource = Nothing
      m_PollerTask = Nothing
    End Sub
  End Class
End Namespace
