' Polls a LonObjectServer for the state of one job, named by a handle string, until the job ends,
' the server reports it as NotFound, or a timeout elapses. GetJobState runs on the waiting thread
' and enables two timers. The poll timer's handler runs a GetJobState transaction and stores the
' decoded state, and the timeout timer's handler raises a flag. The caller's loop checks the state
' and the flag every half poll interval, then disables both timers and returns the last state.
' Every read and write shared between the caller and the timer threads goes through m_SyncRoot.
Imports System.Timers
Imports System.Threading
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Lon.AX.Protocol

Namespace Lon.AX.Protocol.v2
Public Class JobManager

#Region " Fields "

    Private m_ObjectServer As LonObjectServer
    Private m_JobHandle As String

    Private m_JobState As AxJobState

    ''' <summary>
    ''' Both timers keep the default auto-reset, so while enabled they fire repeatedly, on
    ''' thread-pool threads.
    ''' </summary>
    Private WithEvents m_PollTimer As New System.Timers.Timer
    Private WithEvents m_TimeoutTimer As New System.Timers.Timer

    Private m_PollInterval As Integer = 1000
    Private m_TimeoutInterval As Integer = 15000

    ''' <summary>
    ''' Set by the timeout timer's handler and consumed by GetJobState, which clears it at the start
    ''' and end of each call.
    ''' </summary>
    Private m_Timeout As Boolean

    Private ReadOnly m_SyncRoot As New Object

#End Region ' Fields

#Region " Properties "

    Public ReadOnly Property JobState() As AxJobState
        Get
            Return Me.m_JobState
        End Get
    End Property

    Public Property PollInterval() As Integer
        Get
            Return Me.m_PollInterval
        End Get

        Set(ByVal value As Integer)
            Me.m_PollInterval = value
            ' The timer rejects a zero or negative interval with an ArgumentException.
            Me.m_PollTimer.Interval = value
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            Return Me.m_TimeoutInterval
        End Get

        Set(ByVal value As Integer)
            Me.m_TimeoutInterval = value
            Me.m_TimeoutTimer.Interval = value
        End Set
    End Property

#End Region ' Properties

#Region " Constructors "

    Public Sub New(ByVal objectServer As LonObjectServer, ByVal jobHandle As String)
        Me.m_ObjectServer = objectServer
        Me.m_JobHandle = jobHandle

        Me.m_PollTimer.Interval = Me.m_PollInterval
        Me.m_TimeoutTimer.Interval = Me.m_TimeoutInterval
    End Sub

#End Region ' Constructors

#Region " Methods "

    Public Function GetJobState() As AxJobState
        SyncLock Me.m_SyncRoot
            Me.m_Timeout = False
            Me.m_PollTimer.Enabled = True
            Me.m_TimeoutTimer.Enabled = True
        End SyncLock

        ' m_JobState is not reset before the loop. A state left complete or NotFound by an earlier
        ' call ends the loop at once, but a leftover Timeout state does not.
        While Not (Me.IsComplete Or Me.IsNotFound)
            ' With the default 1000 ms poll interval this sleeps 500 ms, so a new state is noticed
            ' within about half an interval.
            Thread.Sleep(Me.m_PollInterval \ 2)
            SyncLock Me.m_SyncRoot
                If Me.m_Timeout Then
                    Me.m_JobState = AxJobState.Timeout
                    Me.m_Timeout = False
                    Exit While
                End If
            End SyncLock
        End While

        ' Disabling the poll timer under the lock makes any poll still in flight drop its result,
        ' because GetJobStateFromServer stores the state only while that timer is enabled.
        SyncLock Me.m_SyncRoot
            Me.m_PollTimer.Enabled = False
            Me.m_TimeoutTimer.Enabled = False
            Me.m_Timeout = False
        End SyncLock

        Return Me.m_JobState
    End Function

    Private Sub GetJobStateFromServer()
        ' The transaction runs outside the lock, so a slow reply does not block the caller's
        ' checks.
        Dim getJobStateTransaction As BcpTransaction = CType(CType(Me.m_ObjectServer, AXObjectServer).CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.GetJobState, 0, Me.m_JobHandle, Nothing)
        getJobStateTransaction.Execute()

        Dim messageDecoder As New MessageDecoder
        Dim getJobState As New MessageGetJobState
        messageDecoder.Decode(getJobState, getJobStateTransaction.ReceivedData.Data)

        SyncLock Me.m_SyncRoot
            If Me.m_PollTimer.Enabled Then Me.m_JobState = CType(getJobState.JobState, AxJobState)
        End SyncLock
    End Sub

    Private Function IsComplete() As Boolean
        SyncLock Me.m_SyncRoot
            Return Me.m_JobState = AxJobState.Canceled Or _
                   Me.m_JobState = AxJobState.Failed Or _
                   Me.m_JobState = AxJobState.Success
        End SyncLock
    End Function

    Private Function IsNotFound() As Boolean
        SyncLock Me.m_SyncRoot
            Return Me.m_JobState = AxJobState.NotFound
        End SyncLock
    End Function

#End Region ' Methods

#Region " Event Handlers "

    Private Sub m_PollTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles m_PollTimer.Elapsed
        If Me.m_PollTimer.Enabled Then Me.GetJobStateFromServer()
    End Sub

    Private Sub m_TimeoutTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles m_TimeoutTimer.Elapsed
        SyncLock Me.m_SyncRoot
            If Me.m_TimeoutTimer.Enabled Then Me.m_Timeout = True
        End SyncLock
    End Sub

#End Region ' Event Handlers

End Class
End Namespace
