' Polls registered network variables on a background thread and republishes their value changes as
' NetworkVariableUpdated events. The thread starts in the constructor but blocks on a manual-reset
' event until StartMonitoring sets it. StopMonitoring resets the event, so the thread parks again
' at the start of its next pass. Each pass refreshes a locked snapshot of the variable list and
' then sleeps for the poll interval. Value changes arrive through each variable's ValueChanged
' handler and go through the object server's Synchronizer when it requires invoking.
Imports System.Threading
Imports System.Collections.Generic
Imports Braretix.Shared.Runtime

Namespace Lon

Public Class NetworkVariableMonitor

    Private WithEvents m_PollThread As Thread
    Private m_PollThreadWaitHandle As ManualResetEvent
    ''' <summary>
    ''' Poll delay in milliseconds, slept after each full pass over the variables.
    ''' </summary>
    Private m_PollInterval As Int32 = 10000
    Private m_Variables As List(Of NetworkVariable) = New List(Of NetworkVariable)
    Private m_ObjectServer As LonObjectServer
    Private m_Running As Boolean

    ''' <summary>
    ''' Non-positive values are ignored and others are rounded by CInt, so 2500.6 becomes 2501;
    ''' values beyond Int32 range raise OverflowException.
    ''' </summary>
    Public Property PollInterval() As Double
        Get
            Return m_PollInterval
        End Get
        Set(ByVal value As Double)
            If value > 0 Then
                m_PollInterval = CInt(value)
            End If
        End Set
    End Property

    Public Event NetworkVariableUpdated(ByVal sender As Object, ByVal e As NetworkVariableUpdatedEventArgs)

    Public Sub New(ByVal objectServer As LonObjectServer)
        m_ObjectServer = objectServer
        m_PollThreadWaitHandle = New ManualResetEvent(False)
        m_PollThread = New Thread( _
                                New ThreadStart(AddressOf OnPollThreadStart) _
                            )
        m_PollThread.IsBackground = True

        m_PollThread.Start()
    End Sub

    Public Sub RegisterVariable(ByVal variable As NetworkVariable)
        SyncLock m_Variables
            ' The Contains check keeps one entry and one handler per variable, so registering
            ' twice does not double the events.
            If Not (m_Variables.Contains(variable)) Then
                m_Variables.Add(variable)
                AddHandler variable.ValueChanged, AddressOf OnNetworkVariableValueChanged
            End If
        End SyncLock
    End Sub

    Public Sub UnregisterVariable(ByVal variable As NetworkVariable)
        SyncLock m_Variables
            If m_Variables.Contains(variable) Then
                m_Variables.Remove(variable)
                RemoveHandler variable.ValueChanged, AddressOf OnNetworkVariableValueChanged
            End If
        End SyncLock
    End Sub

    Public Sub StartMonitoring()
        m_Running = True
        m_PollThreadWaitHandle.Set()
    End Sub

    Public Sub StopMonitoring()
        m_PollThreadWaitHandle.Reset()
        m_Running = False
    End Sub

    Private Sub OnPollThreadStart()
        Do While True
            m_PollThreadWaitHandle.WaitOne()
            Dim snapshot As NetworkVariable()
            ' Copying under the lock lets Register and Unregister run during a pass without
            ' disturbing the iteration.
            SyncLock m_Variables
                snapshot = m_Variables.ToArray()
            End SyncLock
            ' An exception from one variable is logged and the pass continues with the next.
            For Each networkVariable As NetworkVariable In snapshot
                ' The flag is checked for each variable, so calling StopMonitoring mid-pass skips
                ' the remaining refreshes.
                If m_Running Then
                    Try
                        networkVariable.Refresh()
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex)
                    End Try
                End If
            Next networkVariable
            Thread.Sleep(m_PollInterval)
        Loop
    End Sub

    Private Sub OnNetworkVariableValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim networkVariable As NetworkVariable = CType(sender, NetworkVariable)
        OnNetworkVariableUpdated(New NetworkVariableUpdatedEventArgs(networkVariable, networkVariable.RootFieldNode.Value, networkVariable.RootFieldNode.RawValue))
    End Sub

    Private Delegate Sub NetworkVariableUpdatedCallback(ByVal e As NetworkVariableUpdatedEventArgs)
    Protected Overridable Sub OnNetworkVariableUpdated(ByVal e As NetworkVariableUpdatedEventArgs)
        ' When invoking is required, the method re-enters itself through Synchronizer.Invoke. With
        ' no object server, no synchronizer, or no invoke needed, it raises the event on the
        ' current thread.
        If Not m_ObjectServer Is Nothing AndAlso Not m_ObjectServer.Synchronizer Is Nothing AndAlso m_ObjectServer.Synchronizer.InvokeRequired Then
            Dim d As New NetworkVariableUpdatedCallback(AddressOf OnNetworkVariableUpdated)
            m_ObjectServer.Synchronizer.Invoke(d, New Object() {e})
        Else
            RaiseEvent NetworkVariableUpdated(Me, e)
        End If
    End Sub
End Class

End Namespace
