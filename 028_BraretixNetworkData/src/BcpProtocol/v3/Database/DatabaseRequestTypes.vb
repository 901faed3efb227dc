' Declares the request and success-response message classes of the database service, plus a helper
' that waits for a server-side job to finish. Each request class names its service through
' DatabaseService, and some name a success type through SuccessObjectType. BcpDecoder fills a
' response by reading its BcpMember fields in sorted order. DatabaseJobManager sends
' GetJobStateRequest from a poll timer while a second timer measures the timeout.
' WaitForJobToComplete blocks the caller until a final state or a timeout, then throws for every
' outcome except Success.
Imports Braretix.Network.Data.BcpProtocol.v3.Encoding

Namespace BcpProtocol.v3.Database

    <DatabaseService(DatabaseServiceType.RegisterListener)> _
    Public Class RegisterListenerRequest
        Inherits DatabaseRequest

        '-------------------------------------------------------------------------------------
        '   DEFINITIONS
        '-------------------------------------------------------------------------------------

        <BcpMember(0)> Public NetworkHandle As String
        <BcpMember(1)> Public ObjectHandle As String
        <BcpMember(2)> Public ListenType As Integer
        <BcpMember(3)> Public TimeOut As Integer

    End Class

    ''' <summary>
    ''' Both lists are created empty by their initializers, so a new request never holds Nothing in
    ''' either field.
    ''' </summary>
    <DatabaseService(DatabaseServiceType.RenameSlot)> _
    Public Class RenameSlotRequest
        Inherits DatabaseRequest

        '-------------------------------------------------------------------------------------
        '   DEFINITIONS
        '-------------------------------------------------------------------------------------

        <BcpMember(0)> Public [Handles] As New List(Of String)
        <BcpMember(1)> Public DisplayNames As New List(Of String)

    End Class

    ''' <summary>
    ''' SuccessObjectType names SearchSuccessResponse as the shape of a successful reply to this
    ''' request.
    ''' </summary>
    <DatabaseService(DatabaseServiceType.Search)> _
    <SuccessObjectType(GetType(SearchSuccessResponse))> _
    Public Class SearchRequest
        Inherits DatabaseRequest

        '-------------------------------------------------------------------------------------
        '   DEFINITIONS
        '-------------------------------------------------------------------------------------

        <BcpMember(0)> Public StartPointHandle As String
        <BcpMember(1)> Public Filter As String

    End Class

    Public Class SearchSuccessResponse

        '-------------------------------------------------------------------------------------
        '   DEFINITIONS
        '-------------------------------------------------------------------------------------

        <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
        ''' <summary>
        ''' This is a plain array, not a List(Of String), so BcpDecoder reads it with
        ''' DecodeStringArray: a count prefix, then that many length-prefixed strings.
        ''' </summary>
        <BcpMember(1)> Public HandleList() As String

    End Class

    <DatabaseService(DatabaseServiceType.AuthenticateDigest)> _
    Public Class AuthenticateDigestRequest
        Inherits DatabaseRequest

        <BcpMember(0)> Public Username As String
        <BcpMember(1)> Public Digest As String

    End Class

    <DatabaseService(DatabaseServiceType.Authentify)> _
    Public Class AuthenticateRequest
        Inherits DatabaseRequest

        <BcpMember(0)> Public AuthenticationCode As String

        ''' <summary>
        ''' Declaring the one-argument constructor removes the implicit parameterless one, so this
        ''' empty constructor keeps creation by Activator.CreateInstance, as used in
        ''' BcpDecoder.DecodeObject(Type), working.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal authenticationCode As String)
            Me.AuthenticationCode = authenticationCode
        End Sub

    End Class

    ''' <summary>
    ''' Serves a single wait: WaitForJobToComplete disposes both timers at its end, so a later wait
    ''' needs a new instance.
    ''' </summary>
    Public Class DatabaseJobManager

        '-------------------------------------------------------------------------------------
        '   DEFINITIONS
        '-------------------------------------------------------------------------------------

        Private m_Manager As BcpCommunicationManager
        Private m_JobHandle As String
        Private m_JobState As DatabaseJobState
        Private m_StateRead As Boolean
        ''' <summary>
        ''' System.Timers.Timer raises Elapsed on thread-pool threads, so both handlers run
        ''' alongside the wait loop on the caller's thread.
        ''' </summary>
        Private WithEvents m_PollTimer As New Timers.Timer
        Private WithEvents m_TimeOutTimer As New Timers.Timer
        ''' <summary>
        ''' Interval values are in milliseconds, so the defaults are a 1 s poll and a 15 s timeout.
        ''' </summary>
        Private m_PollInterval As Integer = 1000
        Private m_TimeOutInterval As Integer = 15000
        Private m_TimeOut As Boolean
        Private m_JobName As String
        Private m_AutoResetTimeOutWhenProgressChanged As Boolean = True
        ''' <summary>
        ''' Highest progress reported so far; it is reset to 0 at the start of each wait.
        ''' </summary>
        Private m_LastJobProgressValue As Integer
        ''' <summary>
        ''' Guards m_JobState between the poll thread writing a server state and the wait loop
        ''' writing TimeOut, so neither overwrites the other halfway through.
        ''' </summary>
        Private m_StateLock As New Object


        '-------------------------------------------------------------------------------------
        '   PUBLIC PROPERTIES
        '-------------------------------------------------------------------------------------

        Public ReadOnly Property JobState() As DatabaseJobState
            Get
                Return Me.m_JobState
            End Get
        End Property

        ''' <summary>
        ''' Also sets the wait loop's sleep to half this value, e.g. 1000 gives a check every 500
        ''' ms. Timers.Timer rejects zero or negative intervals with an ArgumentException.
        ''' </summary>
        Public Property PollInterval() As Integer
            Get
                Return m_PollInterval
            End Get
            Set(ByVal value As Integer)
                m_PollInterval = value
                m_PollTimer.Interval = value
            End Set
        End Property

        ''' <summary>
        ''' When AutoResetTimeOutWhenProgressChanged is on, this window counts from the last
        ''' progress increase rather than from the start of the wait.
        ''' </summary>
        Public Property TimeOut() As Integer
            Get
                Return m_TimeOutInterval
            End Get
            Set(ByVal value As Integer)
                m_TimeOutInterval = value
                m_TimeOutTimer.Interval = value
            End Set
        End Property

        Public Property JobName() As String
            Get
                Return m_JobName
            End Get
            Set(ByVal value As String)
                m_JobName = value
            End Set
        End Property


        Public Property AutoResetTimeOutWhenProgressChanged() As Boolean
            Get
                Return m_AutoResetTimeOutWhenProgressChanged
            End Get
            Set(ByVal value As Boolean)
                m_AutoResetTimeOutWhenProgressChanged = value
            End Set
        End Property

        '-------------------------------------------------------------------------------------
        '   CONSTRUCTOR
        '-------------------------------------------------------------------------------------

        Public Sub New(ByVal manager As BcpCommunicationManager, ByVal jobHandle As String)
            m_Manager = manager
            m_JobHandle = jobHandle
            ' The timers only receive their intervals here; they stay disabled until
            ' WaitForJobToComplete enables them.
            m_PollTimer.Interval = m_PollInterval
            m_TimeOutTimer.Interval = m_TimeOutInterval
        End Sub

        '-------------------------------------------------------------------------------------
        '   PUBLIC METHODS
        '-------------------------------------------------------------------------------------

        Public Sub WaitForJobToComplete()

            m_LastJobProgressValue = 0
            m_PollTimer.Enabled = True
            m_TimeOutTimer.Enabled = True

            ' IsComplete stays False until the first poll has answered, so even a job that is
            ' already finished is seen only after one poll interval.
            Do While Not IsComplete()
                Threading.Thread.Sleep(m_PollInterval \ 2)
                SyncLock m_StateLock
                    If m_TimeOut Then
                        m_JobState = DatabaseJobState.TimeOut
                        m_TimeOut = False
                        Exit Do
                    End If
                End SyncLock
            Loop

            ' The timers are stopped before they are disposed, so no further Elapsed handler
            ' starts polling once the outcome is known.
            m_PollTimer.Enabled = False
            m_TimeOutTimer.Enabled = False
            m_PollTimer.Dispose()
            m_TimeOutTimer.Dispose()
            ' Success and any state not listed in ManageFinalResult return normally; the other
            ' final states and TimeOut raise exceptions.
            ManageFinalResult()
        End Sub

        '-------------------------------------------------------------------------------------
        '   PRIVATE METHODS
        '-------------------------------------------------------------------------------------

        Private Sub GetJobStateFromServer()

            ' First, we create and send the GetJobState request
            Dim request As New GetJobStateRequest
            request.JobHandle = m_JobHandle
            ' This runs on the poll timer's thread, not on the thread blocked in
            ' WaitForJobToComplete.
            Dim transaction As BcpTransaction = m_Manager.CreateTransaction(request)
            transaction.Execute()

            ' Retrieve the result from the server.
            Dim response As GetJobStateSuccessResponse = transaction.ResponseObject

            ' Set the JobState property, unless the wait has already ended in a timeout.
            SyncLock m_StateLock
                If m_JobState <> DatabaseJobState.TimeOut Then
                    m_JobState = response.JobState
                End If
            End SyncLock

            ' Set the flag indicating that the state has already been read.
            m_StateRead = True

            ' Reset the time out timer if the progress value has changed
            If m_AutoResetTimeOutWhenProgressChanged AndAlso response.Progress > m_LastJobProgressValue Then
                ' For example, progress 0 then 30 restarts the 15 s window; a repeated 30 or a
                ' lower value leaves the running countdown untouched.
                m_LastJobProgressValue = response.Progress
                ' Calling Stop and then Start restarts the timer's count from zero instead of
                ' continuing the old one.
                m_TimeOutTimer.Stop()
                m_TimeOutTimer.Start()
            End If

        End Sub

        ''' <summary>
        ''' Returns True only for the four server-side final states; TimeOut ends the wait through
        ''' the m_TimeOut flag instead.
        ''' </summary>
        Private Function IsComplete() As Boolean

            ' We cannot have a complete state if we haven't read the state yet.
            If Not m_StateRead Then Return False

            ' Here we get the flag telling us if the job is complete or not
            Select Case m_JobState
                Case DatabaseJobState.NotFound, _
                     DatabaseJobState.Canceled, _
                     DatabaseJobState.Success, _
                     DatabaseJobState.Failed
                    Return True

                Case Else
                    Return False

            End Select

        End Function

        Private Sub m_PollTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_PollTimer.Elapsed
            'Here we poll the server for the state of the job.
            m_PollTimer.Stop()
            GetJobStateFromServer()
            m_PollTimer.Start()
        End Sub

        ''' <summary>
        ''' The flag is only set here; the wait loop reads it and clears it.
        ''' </summary>
        Private Sub m_TimeOutTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_TimeOutTimer.Elapsed
            'Here we set the timeout flag once the timeout has elapsed without being reset.
            m_TimeOut = True
        End Sub

        ''' <summary>
        ''' Every exception carries TransactionProcessingError; only the message changes. A JobName
        ''' of Nothing formats as an empty name.
        ''' </summary>
        Private Sub ManageFinalResult()

            ' Decide whether to throw an exception depending on the state of the job.
            Select Case m_JobState
                Case DatabaseJobState.Canceled
                    Throw New DatabaseTransactionException(String.Format("The {0} job was canceled on the server.", m_JobName), DatabaseResponseCode.TransactionProcessingError)

                Case DatabaseJobState.Failed
                    Throw New DatabaseTransactionException(String.Format("The {0} job has failed on the server.", m_JobName), DatabaseResponseCode.TransactionProcessingError)

                Case DatabaseJobState.NotFound
                    Throw New DatabaseTransactionException(String.Format("The {0} job was not found on the server.", m_JobName), DatabaseResponseCode.TransactionProcessingError)

                Case DatabaseJobState.TimeOut
                    Throw New DatabaseTransactionException(String.Format("The {0} job has timed out.", m_JobName), DatabaseResponseCode.TransactionProcessingError)

            End Select

        End Sub

    End Class

    ''' <summary>
    ''' Carries no fields; the request consists of its service type alone, with
    ''' GetChallengeSuccessResponse as the expected reply.
    ''' </summary>
    <DatabaseService(DatabaseServiceType.GetChallenge)> _
    <SuccessObjectType(GetType(GetChallengeSuccessResponse))> _
    Public Class GetChallengeRequest
        Inherits DatabaseRequest
    End Class

    Public Class GetChallengeSuccessResponse
        <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
        <BcpMember(1)> Public Challenge As String
    End Class

    <DatabaseService(DatabaseServiceType.GetChallengeWithSalt)> _
    <SuccessObjectType(GetType(GetChallengeWithSaltSuccessResponse))> _
    Public Class GetChallengeWithSaltRequest
        Inherits DatabaseRequest

        <BcpMember(1)> Public Username As String

    End Class

    Public Class GetChallengeWithSaltSuccessResponse

        <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
        <BcpMember(1)> Public Challenge As String
        <BcpMember(2)> Public Salt As String

    End Class

    ''' <summary>
    ''' DatabaseJobManager sends this request on each poll.
    ''' </summary>
    <SuccessObjectType(GetType(GetJobStateSuccessResponse))> _
    <DatabaseService(DatabaseServiceType.GetJobState)> _
    Public Class GetJobStateRequest
        Inherits DatabaseRequest
        '----------------------------------------------------------------------------------
        '   DEFINITIONS
        '----------------------------------------------------------------------------------

        <BcpMember(0)> Public JobHandle As String

    End Class

    Public Class GetJobStateSuccessResponse
        '----------------------------------------------------------------------------------
        '   DEFINITIONS
        '----------------------------------------------------------------------------------

        <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
        <BcpMember(1)> Public JobState As DatabaseJobState
        <BcpMember(2)> Public FieldBusCode As Integer
        ''' <summary>
        ''' DatabaseJobManager compares this value with the last one it saw to decide whether to
        ''' restart its timeout.
        ''' </summary>
        <BcpMember(3)> Public Progress As Integer

    End Class

    <DatabaseService(DatabaseServiceType.GetServerInfo)> _
    <SuccessObjectType(GetType(GetServerInfoSuccessResponse))> _
    Public Class GetServerInfoRequest
        Inherits DatabaseRequest
    End Class

    Public Class GetServerInfoSuccessResponse
        '----------------------------------------------------------------------------------
        '   DEFINITIONS
        '----------------------------------------------------------------------------------

        <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
        <BcpMember(1)> Public ServerType As BcpServerType
        <BcpMember(2)> Public DatabaseVersion As String
        <BcpMember(3)> Public SupportedFieldBuses() As FieldBus.FieldBusType
        <BcpMember(4)> Public ProtocolVersion As String
        <BcpMember(5)> Public BackProtocolVersion As String
        <BcpMember(6)> Public SessionProtocolVersion As String
        <BcpMember(7)> Public BcpServerVersion As String
        <BcpMember(8)> Public SystemHandle As String
        <BcpMember(9)> Public BcpServiceHandle As String

    End Class

    <SuccessObjectType(GetType(GetUserInfoSuccessResponse))> _
    <DatabaseService(DatabaseServiceType.GetUserInfo)> _
    Public Class GetUserInfoRequest
        Inherits DatabaseRequest
        '----------------------------------------------------------------------------------
        '   DEFINITIONS
        '----------------------------------------------------------------------------------

        <BcpMember(0)> Public UserName As String

    End Class

    Public Class GetUserInfoSuccessResponse
        '----------------------------------------------------------------------------------
        '   DEFINITIONS
        '----------------------------------------------------------------------------------

        <BcpMember(0)> Public ResponseCode As DatabaseResponseCode
        <BcpMember(1)> Public Info As String

    End Class

    <DatabaseService(DatabaseServiceType.OpenTunnel)> _
    Public Class OpenTunnelRequest
        Inherits DatabaseRequest

        '----------------------------------------------------------------------------------
        '   DEFINITIONS
        '----------------------------------------------------------------------------------

        <BcpMember(0)> Public IpAddress As String
        <BcpMember(1)> Public Port As Integer

    End Class

    <DatabaseService(DatabaseServiceType.SetSessionSettings)> _
    Public Class SetSessionSettingsRequest
        Inherits DatabaseRequest

        <BcpMember(0)> Public BigEndian As Boolean
        <BcpMember(1)> Public ClientName As String
        <BcpMember(2)> Public MajorProtocolVersion As Integer
        <BcpMember(3)> Public MinorProtocolVersion As Integer

    End Class

    ''' <summary>
    ''' Matches RegisterListenerRequest's first three fields but has no TimeOut.
    ''' </summary>
    <DatabaseService(DatabaseServiceType.UnregisterListener)> _
    Public Class UnregisterListenerRequest
        Inherits DatabaseRequest

        '-------------------------------------------------------------------------------------
        '   DEFINITIONS
        '-------------------------------------------------------------------------------------

        <BcpMember(0)> Public NetworkHandle As String
        <BcpMember(1)> Public ObjectHandle As String
        <BcpMember(2)> Public ListenType As Integer

    End Class

End Namespace
