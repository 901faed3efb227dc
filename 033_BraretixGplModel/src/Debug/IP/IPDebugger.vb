' Runs a live debug session against an IP platform device over BACnet unconfirmed private-transfer
' messages. Starting a session maps each compiled debug point by its instruction address, checks
' that program object 1 is running, opens a private-transfer manager and sends a start command. A
' keep-alive timer then re-sends that command while the connection stays open. The device streams
' 8-byte packets of an address and a float, and these are routed to the matching debug points. An
' end-of-loop marker in that stream tunes how many loops the device is asked to run between
' reports, and stop or pause sends the stop code instead.
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Debug.StackBased
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Runtime
Imports System.ComponentModel
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports System.Timers
Imports Braretix.Shared.Tools

Namespace Debug.IP

    '''--------------------------------------------------------------------------------
    ''' <summary>IPDebugger.</summary>
    '''--------------------------------------------------------------------------------
    Public Class IPDebugger
        Inherits StackBasedDebugger

#Region "Nested types"
        ''' <summary>
        ''' Selects what the start command carries after its device id: a 16-bit loop count, or a
        ''' 32-bit float interval. An instance switches to TimeInternal once a device answers
        ''' &amp;H55 and is never switched back.
        ''' </summary>
        Private Enum DebugIntervalMode As Integer
            LoopCount
            TimeInternal
        End Enum
#End Region
#Region "Private constants"
        ''' <summary>
        ''' Written as byte 0 of the start message; StopDebugCode fills the same byte in the stop
        ''' message.
        ''' </summary>
        Private Const StartDebugCode As Integer = &HFF
        Private Const StopDebugCode As Integer = &H0
        ''' <summary>
        ''' In seconds; the timer is built with this value times 1000 milliseconds.
        ''' </summary>
        Private Const KeepAliveTimerInterval As Integer = 5
        ''' <summary>
        ''' Number of consecutive failed start sends that ends the session; any successful send
        ''' resets the count.
        ''' </summary>
        Private Const StartDebugRetryCount As Integer = 4

        ''' <summary>
        ''' Address value the device sends to mark the end of a program loop; it drives the
        ''' loop-count tuning in OnPrivateTransferMessageReceived.
        ''' </summary>
        Private Const EndLoopDebugAddress As Integer = -1
#End Region
#Region "Private variables"
        Private m_Monitor As IUnconfirmedPrivateTransferManager
        Private m_Output As IPOutput
        ''' <summary>
        ''' Keyed by debug instruction address and rebuilt at each start; two points with the same
        ''' address would make Dictionary.Add throw.
        ''' </summary>
        Private m_DebugPoints As Dictionary(Of Integer, DebugPoint)
        Private m_Device As IDevice
        Private m_Project As Project

        Private m_Active As Boolean
        Private m_Paused As Boolean

        Private m_StartDebugFailCount As Integer
        ''' <summary>
        ''' Time of the last end-of-loop marker, used to measure how long the device took between
        ''' reports.
        ''' </summary>
        Private m_LastDebugPointReceivedDate As Date
        ''' <summary>
        ''' Loops the device runs between debug reports, sent as a 16-bit value, so it is capped at
        ''' Short.MaxValue after each adjustment.
        ''' </summary>
        Private m_CurrentNumberOfLoopsWithoutDebug As Integer
        ''' <summary>
        ''' Guards m_Active and m_Paused, which are read and changed both by callers and by the
        ''' timer's Elapsed handler.
        ''' </summary>
        Private ReadOnly m_StateLock As New Object

        Private m_DebugRefreshTime As Double = 1
        Private m_IntervalMode As DebugIntervalMode = DebugIntervalMode.LoopCount

        ''' <summary>
        ''' With no synchronizing object set, Elapsed is raised on a thread pool thread rather than
        ''' the UI thread.
        ''' </summary>
        Private WithEvents m_KeepAliveTimer As Timer = New Timer(KeepAliveTimerInterval * 1000)

#End Region
#Region "Public properties"
        Public ReadOnly Property Device() As IDevice
            Get
                Return m_Device
            End Get
        End Property

        Public Overrides ReadOnly Property Active() As Boolean
            Get
                ' Returns False while paused even though the monitor and handler stay attached.
                Return m_Active And (Not m_Paused)
            End Get
        End Property

        Public Property DebugRefreshTime() As Double
            Get
                Return Me.m_DebugRefreshTime
            End Get

            Set(
                    ByVal value As Double)
                Me.m_DebugRefreshTime = value
            End Set
        End Property

        Public Overrides ReadOnly Property RequiresPauseBeforeSendingData() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Paused() As Boolean
            Get
                Return Me.m_Paused
            End Get
        End Property
#End Region
#Region "Debugger overrides"
        Public Overrides ReadOnly Property MinimumRefreshInterval() As Single
            Get
                ' Read from configuration on each call; in TimeInternal mode it is sent to the
                ' device as the report interval.
                Return ConfigurationTools.GetSection(Of IPDebuggerConfigurationSection).DebuggerTimeInterval
            End Get
        End Property

#End Region
#Region "Constructor"
        '''--------------------------------------------------------------------------------
        ''' <summary>Default Constructor.</summary>
        '''--------------------------------------------------------------------------------
        Public Sub New(
            ByVal platform As IPPlatform,
            ByVal synchronizingObject As ISynchronizeInvoke)

            MyBase.New(platform, synchronizingObject)

            ' One-shot timer: each Start gives a single Elapsed, and SendStartDebugMessage re-arms
            ' it after each send.
            Me.m_KeepAliveTimer.AutoReset = False
        End Sub
#End Region
#Region "StackBasedDebugger overrides"
        Protected Overrides ReadOnly Property Project() As Project
            Get
                Return m_Project
            End Get
        End Property

        Protected Overrides Sub InternalStartDebugging(ByVal project As Project, ByVal output As CompilationOutput)
            ' Restarting first ends any current session, which releases its monitor and sends the
            ' stop code if the connection is open.
            If (m_Active) Then
                Me.StopDebugging()
            End If

            ' Throws InvalidCastException if the compilation output is not an IPOutput.
            Me.m_Output = CType(output, IPOutput)
            m_Device = MyBase.Platform.Device
            m_Project = project

            Me.m_DebugPoints = New Dictionary(Of Integer, DebugPoint)

            For Each debugPoint As IPDebugPoint In m_Output.DebugPoints.Values
                Me.m_DebugPoints.Add(debugPoint.DebugInstruction.Address, debugPoint)
            Next

            ' A new session starts with a clean failure count, so failures from an earlier session
            ' do not count toward the limit.
            Me.m_StartDebugFailCount = 0

            If (Not Me.m_Active) Then
                ' Throws before any monitor is opened, so a halted program leaves no resources
                ' held.
                VerifyProgramState()
                Dim service As IBacnetService = Device.GetService(Of IBacnetService)()
                m_Monitor = service.CreateUnconfirmedPrivateTransferManager()
                Try
                    m_Monitor.Start()
                Catch ex As ResourceUsedException
                    ' The manager reports a resource already in use; this is surfaced as another
                    ' computer holding the debug session.
                    Throw New InvalidOperationException("The device is already being debugged on another computer.")
                End Try

                m_LastDebugPointReceivedDate = Date.Now
                ' Integer division seeds the loop count from code size: CodeSize 1000 gives 368640
                ' \ 1000 = 368 loops, and any CodeSize above 368640 gives 0, raised to 1 by
                ' Math.Max.
                m_CurrentNumberOfLoopsWithoutDebug = CInt(Math.Max((368640 \ Me.m_Output.CodeSize), 1))
                ' m_Active is still False here, so this send does not arm the timer; it is started
                ' a few lines below.
                Me.SendStartDebugMessage()

                Me.m_Active = True
                Me.m_Paused = False

                ' The handler is attached only after the start command, so packets are processed
                ' once the session is marked active.
                AddHandler m_Monitor.PrivateTransferMessageReceived, AddressOf Me.OnPrivateTransferMessageReceived

                Me.m_KeepAliveTimer.Start()

                Me.OnDebugSessionStarted(EventArgs.Empty)

                Me.RefreshVirtualDebugPoints()
            End If
        End Sub

        Private Sub VerifyProgramState()
            Dim service As IBacnetService = Device.GetService(Of IBacnetService)
            Dim program As Program = service.GetObject(Of Program)(1)

            ' Verify if the device is already in Halt mode.
            program.ProgramStateProperty.RefreshValue()
            ' Any state other than Running aborts the start, and the halt description is fetched
            ' only in that case.
            If (program.ProgramState <> ProgramState.Running) Then
                program.DescriptionOfHaltProperty.RefreshValue()
                Dim descriptionOfHalt As String = program.DescriptionOfHalt
                Throw New Exception("The code is halted. Reason for halt: " & descriptionOfHalt)
            End If
        End Sub

        Public Overrides Sub StopDebugging()
            Dim stopping As Boolean
            ' Test-and-clear under the lock makes sure that only one of several concurrent
            ' callers, such as the timer thread and the UI, runs the teardown.
            SyncLock Me.m_StateLock
                stopping = Me.m_Active
                Me.m_Active = False
            End SyncLock
            If (stopping) Then
                Me.m_Paused = False

                ' The timer is stopped and the handler detached before the manager is stopped, so
                ' no further packets or keep-alives reach a released monitor.
                Me.m_KeepAliveTimer.Stop()
                RemoveHandler Me.m_Monitor.PrivateTransferMessageReceived, AddressOf Me.OnPrivateTransferMessageReceived
                ' Stopping the transfer manager releases all resources, without notifying the device. 
                Me.m_Monitor.[Stop]()
                Me.m_Monitor = Nothing

                ' Notify the device calling the Stop Debug code only if the device is still there.
                If (m_Device.GetRoot().GetService(Of IConnectionService)().IsOpen) Then
                    Me.SendStopDebugMessage()
                End If

                Me.OnDebugSessionFinished(EventArgs.Empty)
            End If
        End Sub

        Public Overrides Sub PauseDebugging()
            If (Me.m_Active) Then
                ' Tells the device to stop reporting but keeps the monitor and handler, so
                ' ResumeDebugging only has to resend the start code.
                Me.SendStopDebugMessage()
                SyncLock Me.m_StateLock
                    Me.m_KeepAliveTimer.Stop()
                    Me.m_Paused = True
                End SyncLock
            End If
        End Sub

        Public Overrides Sub ResumeDebugging()
            If (Me.m_Paused) Then
                ' m_Paused is still True during this send, so it does not re-arm the timer; the
                ' timer is started explicitly below.
                Me.SendStartDebugMessage()
                ' If the send failed often enough to stop the session, m_Active is False and the
                ' session stays stopped.
                If (Me.m_Active) Then
                    Me.m_KeepAliveTimer.Start()
                    Me.m_Paused = False
                End If
            End If
        End Sub

        Protected Overrides Function CreateVirtualDebugPoint(ByVal block As Shapes.Blocks.Block, ByVal output As Shapes.Blocks.IOutputPort) As DebugPoint
            ' Virtual points get no instruction, so they never appear in the address map and never
            ' receive values from packets.
            Return New IPDebugPoint(block, output, Nothing, True)
        End Function

#End Region
#Region "Private members"
        Private Sub OnPrivateTransferMessageReceived(ByVal sender As Object, ByVal e As PrivateTransferMessageReceivedEventArgs)
            Dim address As Integer

            ' NOTE:
            ' Each message contains several debug packets.
            ' Each packet contains the address of the debug point on which the value is read, then the value.
            ' The address of a debug point is contained on 4 bytes while the value is contained on 4 bytes.
            ' Therefore each packet is 8 bytes.
            ' These data must be read in order to provide the right values to the right debug points.

            Dim packets As Byte() = e.PrivateData
            ' A message without private data is ignored and does not count as a debug event.
            If (packets Is Nothing) Then
                Return
            End If

            Me.ManageDebugEventReceived()

            If (packets.Length > 0) Then
                ' Steps through 8-byte packets: 16 bytes of data give offsets 0 and 8, each
                ' holding a 4-byte little-endian address then a 4-byte little-endian float.
                For offset As Integer = 0 To packets.Length - 1 Step 2 * 4
                    address = BinaryConverter.ToInt32(packets, offset, Endianness.LittleEndian)
                    If (address = EndLoopDebugAddress) Then
                        ' The loop count is tuned toward a gap of 1.4 to 1.5 seconds between
                        ' markers. With 368 loops, a 2 s gap gives CInt(368 - 36.8) = 331, a 1 s
                        ' gap gives CInt(404.8) = 405, and a 1.45 s gap leaves it unchanged. The
                        ' new count reaches the device with the next start message.
                        If ((Date.Now.Subtract(m_LastDebugPointReceivedDate).TotalSeconds > 1.5)) Then
                            m_CurrentNumberOfLoopsWithoutDebug = CInt(m_CurrentNumberOfLoopsWithoutDebug - m_CurrentNumberOfLoopsWithoutDebug * 0.1)
                        ElseIf (Date.Now.Subtract(m_LastDebugPointReceivedDate).TotalSeconds < 1.4) Then
                            m_CurrentNumberOfLoopsWithoutDebug = CInt(m_CurrentNumberOfLoopsWithoutDebug + m_CurrentNumberOfLoopsWithoutDebug * 0.1)
                        End If

                        If m_CurrentNumberOfLoopsWithoutDebug > Short.MaxValue Then
                            m_CurrentNumberOfLoopsWithoutDebug = Short.MaxValue
                        End If

                        ' Reset for each marker, so each adjustment measures only the last loop
                        ' batch.
                        m_LastDebugPointReceivedDate = Date.Now
                    End If

                    ' The marker packet also falls through to this lookup, and any address without
                    ' a debug point is skipped.
                    Dim debugPoint As IPDebugPoint = Me.GetDebugPoint(address)
                    If (debugPoint Is Nothing) Then
                        Continue For
                    End If
                    Dim value As Single = BinaryConverter.ToSingle(packets, offset + 4, Endianness.LittleEndian)
                    Me.ManageDebugValueReceived(debugPoint, value)
                Next
            End If
        End Sub

        Private Function GetDebugPoint(ByVal address As Integer) As IPDebugPoint
            If (Me.m_DebugPoints.ContainsKey(address)) Then
                ' The map stores IPDebugPoint instances from InternalStartDebugging, so the cast
                ' holds for those entries.
                Return CType(Me.m_DebugPoints(address), IPDebugPoint)
            Else
                Return Nothing
            End If

        End Function


        Private Sub SendStartDebugMessage()
            ' Stopped during the send so that a keep-alive cannot fire in the middle of it; it is
            ' re-armed at the end.
            Me.m_KeepAliveTimer.Stop()

            Dim service As IBacnetService = Device.GetService(Of IBacnetService)()

            Try
                ' Seven bytes: the start code, a 4-byte local device id at offsets 1 to 4, and a
                ' 2-byte loop count at offsets 5 and 6.
                Dim msg(6) As Byte
                msg(0) = StartDebugCode
                BinaryConverter.PutBytes(service.LocalDeviceId, msg, 1, Endianness.LittleEndian)

                If (m_IntervalMode = DebugIntervalMode.LoopCount) Then
                    BinaryConverter.PutBytes(CShort(m_CurrentNumberOfLoopsWithoutDebug), msg, 5, Endianness.LittleEndian)
                Else
                    ' Grows the buffer to 9 bytes so that the 4-byte float interval fits at
                    ' offsets 5 to 8.
                    ReDim Preserve msg(8)
                    BinaryConverter.PutBytes(CSng(MinimumRefreshInterval), msg, 5, Endianness.LittleEndian)
                End If

                Dim response As Byte() = service.SendPrivateData(2UI, msg, 3US, 50)
                If (response.Length > 0) Then
                    ' A first response byte of &H55 switches later start messages to carry the
                    ' float interval instead of a loop count.
                    If (response(0) = &H55) Then
                        m_IntervalMode = DebugIntervalMode.TimeInternal
                    End If
                End If

                Me.m_StartDebugFailCount = 0
            Catch exc As Exception
                ' Each failure counts toward StartDebugRetryCount; failures before the limit are
                ' only logged and retried by the next keep-alive.
                Me.m_StartDebugFailCount += 1
                If (Me.m_StartDebugFailCount >= StartDebugRetryCount) Then
                    ' Stopping ends the session and clears m_Active, so the timer is not re-armed
                    ' below.
                    Me.StopDebugging()
                    ErrorManager.LogMessage("Too many failures when sending the Debug command to the device. Debugging has been aborted.", "Debugging aborted", MessageSeverity.[Error])
                Else
                    ErrorManager.LogError(exc, "Unable to send the Debug command to the device. The error was: ")
                End If
            End Try

            ' Four failures may have stopped the session here, and in that case the timer must
            ' stay off. During the initial start m_Active is still False, so the timer is started
            ' later by InternalStartDebugging; a paused session's timer is started by
            ' ResumeDebugging.
            SyncLock Me.m_StateLock
                If (Me.m_Active AndAlso Not Me.m_Paused) Then
                    Me.m_KeepAliveTimer.Start()
                End If
            End SyncLock
        End Sub

        Private Sub SendStopDebugMessage()
            Dim service As IBacnetService = Device.GetService(Of IBacnetService)()

            Try
                ' Same 7-byte layout as the start message, but with the stop code, and the last
                ' two bytes are left at zero.
                Dim msg(6) As Byte
                msg(0) = StopDebugCode
                BinaryConverter.PutBytes(service.LocalDeviceId, msg, 1, Endianness.LittleEndian)

                service.SendPrivateData(2UI, msg, 3US, 50)
            Catch exc As Exception
                ' Failures are only logged, so stopping or pausing goes on even if the device is
                ' unreachable.
                ErrorManager.LogError(exc, "Unable to send the Stop Debug command to the device. The error was: ")
            End Try

        End Sub

        Private Sub m_KeepAliveTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_KeepAliveTimer.Elapsed
            ' Each tick resends the start command while the connection is open, and ends the
            ' session once the connection has closed.
            Dim client As IConnectionService = m_Device.GetRoot().GetService(Of IConnectionService)()
            If (client.IsOpen) Then
                Me.SendStartDebugMessage()
            Else
                Me.StopDebugging()
            End If

        End Sub
#End Region

    End Class
    '''--------------------------------------------------------------------------------
    ''' <summary>IPDebuggerConfigurationSection.</summary>
    '''--------------------------------------------------------------------------------
    <ConfigurationSectionName("Debugging/IP")>
    Public Class IPDebuggerConfigurationSection
        Inherits WritableSection

        ''' <summary>
        ''' Registered as an Integer property with default 1; the getter converts the stored value
        ''' with CSng.
        ''' </summary>
        Private Shared _DebuggerTimeInterval As System.Configuration.ConfigurationProperty = New System.Configuration.ConfigurationProperty("debuggerTimeInterval", GetType(Integer), 1)


        <System.Configuration.ConfigurationPropertyAttribute("debuggerTimeInterval", DefaultValue:=1.0F)>
        Public Property DebuggerTimeInterval() As Single
            Get
                Return CSng(MyBase.Item(_DebuggerTimeInterval))
            End Get
            Set(ByVal value As Single)
                MyBase.Item(_DebuggerTimeInterval) = value
            End Set
        End Property
    End Class

    '''--------------------------------------------------------------------------------
    ''' <summary>A debug point for the IP platform debugger class</summary>
    '''--------------------------------------------------------------------------------
    Public Class IPDebugPoint
        Inherits DebugPoint

#Region "Private variables"
        ''' <summary>
        ''' The address of this instruction is the key under which IPDebugger finds the point; it is
        ''' Nothing for virtual points.
        ''' </summary>
        Private m_DebugInstruction As IPInstruction
#End Region
#Region "Public properties"
        Public ReadOnly Property DebugInstruction() As IPInstruction
            Get
                Return m_DebugInstruction
            End Get
        End Property
#End Region
#Region "Constructors"
        '''--------------------------------------------------------------------------------
        ''' <summary>
        ''' Initializes a new instance of the IPDebugPoint class with a block,
        ''' an output port and a debug instruction.  
        ''' </summary>
        ''' <param name="block">
        ''' The block on which the debug point should be placed.
        ''' </param>
        ''' <param name="output">
        ''' The output port on which the debug point should be placed.
        ''' </param>
        ''' <param name="debugInstruction">
        ''' The debug instruction corresponding to the debug point.
        ''' </param>
        '''--------------------------------------------------------------------------------
        Public Sub New(
            ByVal block As Shapes.Blocks.Block,
            ByVal output As Shapes.Blocks.IOutputPort,
            ByVal debugInstruction As IPInstruction)

            MyBase.New(block, output)
            Me.m_DebugInstruction = debugInstruction
        End Sub

        '''--------------------------------------------------------------------------------
        ''' <summary>
        ''' Initializes a new instance of the IPDebugPoint class with a block, an
        ''' output port, a debug instruction, and an indication whether the debug point is
        ''' virtual.  
        ''' </summary>
        ''' <param name="block">
        ''' The block on which the debug point should be placed.
        ''' </param>
        ''' <param name="output">
        ''' The output port on which the debug point should be placed.
        ''' </param>
        ''' <param name="debugInstruction">
        ''' The debug instruction corresponding to the debug point.
        ''' </param>
        ''' <param name="virtual">
        ''' Specifies whether the debug point should be virtual The virtual debug points
        ''' are the ones on which the pointer lays when the debug is active.  
        ''' </param>
        '''--------------------------------------------------------------------------------
        Public Sub New(
            ByVal block As Shapes.Blocks.Block,
            ByVal output As Shapes.Blocks.IOutputPort,
            ByVal debugInstruction As IPInstruction,
            ByVal [virtual] As Boolean)

            MyBase.New(block, output, [virtual])
            Me.m_DebugInstruction = debugInstruction
        End Sub
#End Region

    End Class

End Namespace
