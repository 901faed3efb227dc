' Runs a debug session against a BACnet device: it checks that program object 1 is running, opens
' an unconfirmed private transfer monitor, and sends a start message whose payload tells the
' device how to stream debug values. Incoming private transfer messages are parsed as 8-byte
' records whose instruction addresses are matched to the compiled debug points, and each matched
' value goes to the base debugger. A five-second one-shot keep-alive timer resends the start
' message, and that send re-arms the timer while the session is active and not paused. The session
' ends on an explicit stop, on a closed connection, or after four consecutive failed sends, and a
' configuration section supplies the interval used in time-interval mode.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Compilation.Bacnet
Imports System.Timers
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.BcpProtocol.v3.Database
Imports Braretix.Shared.Configuration
Imports System.Configuration


Namespace Debug.Bacnet

    Public Class BacnetDebugger
        Inherits StackBased.StackBasedDebugger

        ''' <summary>
        ''' First byte of the private data payload: 255 starts streaming and 0 stops it, and both
        ''' are followed by the local device id.
        ''' </summary>
        Private Const StartDebugCode As Integer = 255
        Private Const StopDebugCode As Integer = 0
        ''' <summary>
        ''' Seconds between keep-alive start messages; the timer declaration multiplies it by 1000
        ''' because the timer takes milliseconds.
        ''' </summary>
        Private Const KeepAliveTimerInterval As Integer = 5
        ''' <summary>
        ''' Number of consecutive start-message failures that stops the session; any successful send
        ''' resets the count to zero.
        ''' </summary>
        Private Const StartDebugRetryCount As Integer = 4
        ''' <summary>
        ''' Address the device puts in a record to mark the end of a program loop; it drives the
        ''' loop-count adaptation rather than naming a debug point.
        ''' </summary>
        Private Const EndLoopDebugAddress As Integer = -1

        Private m_Monitor As IUnconfirmedPrivateTransferManager
        Private m_Output As Compilation.Bacnet.BacnetOutput
        ''' <summary>
        ''' Compiled debug points keyed by instruction address, rebuilt on every session start.
        ''' </summary>
        Private m_DebugPoints As Dictionary(Of Integer, DebugPoint)
        Private m_Device As IDevice
        Private m_Project As Project
        Private m_Active As Boolean
        Private m_Paused As Boolean
        Private m_StartDebugFailCount As Integer
        Private m_ReadFileThread As Threading.Thread
        ''' <summary>
        ''' Time of the last end-of-loop marker, or of the session start, compared with now to adapt
        ''' the loop count.
        ''' </summary>
        Private m_LastDebugPointReceivedDate As Date
        ''' <summary>
        ''' Loop count sent to the device in loop-count mode; it is cast to Short when sent, so it
        ''' is capped at Short.MaxValue.
        ''' </summary>
        Private m_CurrentNumberOfLoopsWithoutDebug As Integer
        ''' <summary>
        ''' Guards m_Active, m_Paused and the decision to re-arm the timer, which are touched both
        ''' by callers and by the timer's callback thread.
        ''' </summary>
        Private ReadOnly m_StateLock As New Object

        Private m_DebugRefreshTime As Double = 1
        ''' <summary>
        ''' Starts in loop-count mode and switches to time-interval mode once the device answers a
        ''' start message with a first byte of 85; nothing switches it back.
        ''' </summary>
        Private m_IntervalMode As DebugIntervalMode = DebugIntervalMode.LoopCount
        ''' <summary>
        ''' One-shot timer (AutoReset is cleared in the constructor); it only fires again after a
        ''' start, resume or successful start-message pass re-arms it.
        ''' </summary>
        Private WithEvents m_KeepAliveTimer As New System.Timers.Timer(KeepAliveTimerInterval * 1000)

        Private Enum DebugIntervalMode
            LoopCount = 0
            TimeInternal = 1
        End Enum

        Public ReadOnly Property Device() As IDevice
            Get
                Return Me.m_Device
            End Get
        End Property

        ''' <summary>
        ''' Reports False while paused even though the monitor stays attached.
        ''' </summary>
        Public Overrides ReadOnly Property Active As Boolean
            Get
                Return Me.m_Active And Not Me.m_Paused
            End Get
        End Property

        Public Property DebugRefreshTime() As Double
            Get
                Return Me.m_DebugRefreshTime
            End Get
            Set(ByVal Value As Double)
                Me.m_DebugRefreshTime = Value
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

        ''' <summary>
        ''' Read from configuration on every access and sent to the device only in time-interval
        ''' mode.
        ''' </summary>
        Public Overrides ReadOnly Property MinimumRefreshInterval() As Single
            Get
                Dim configurationSection = ConfigurationTools.GetSection(Of BacnetDebuggerConfigurationSection)()
                Return configurationSection.DebuggerTimeInterval
            End Get
        End Property

        Protected Overrides ReadOnly Property Project() As Project
            Get
                Return Me.m_Project
            End Get
        End Property

        Public Sub New(ByVal platform As Platforms.Bacnet.BacnetPlatform, ByVal synchronizingObject As System.ComponentModel.ISynchronizeInvoke)
            MyBase.New(platform, synchronizingObject)

            m_KeepAliveTimer.AutoReset = False

        End Sub


        ''' <summary>
        ''' A running session is stopped first, so its monitor and timer are released before the
        ''' fields are replaced.
        ''' </summary>
        Protected Overrides Sub InternalStartDebugging(ByVal project As Project, ByVal output As Compilation.CompilationOutput)
            If Me.m_Active Then
                Me.StopDebugging()
            End If

            Me.m_Output = CType(output, Compilation.Bacnet.BacnetOutput)
            Me.m_Device = Me.Platform.Device
            Me.m_Project = project

            ' Dictionary.Add throws if two debug points share an instruction address.
            Me.m_DebugPoints = New Dictionary(Of Integer, DebugPoint)
            For Each debugPoint As BacnetDebugPoint In Me.m_Output.DebugPoints.Values
                Me.m_DebugPoints.Add(debugPoint.DebugInstruction.Address, debugPoint)
            Next

            Me.m_StartDebugFailCount = 0

            If Me.m_Active = False Then
                ' Checked before the monitor starts, so a halted program fails without holding the
                ' transfer resource.
                VerifyProgramState(Me.m_Device)

                Dim bacnetService As IBacnetService = Me.Device.GetService(Of IBacnetService)
                Me.m_Monitor = bacnetService.CreateUnconfirmedPrivateTransferManager()
                Try
                    Me.m_Monitor.Start()
                Catch ex As ResourceUsedException
                    Throw New InvalidOperationException("The device is already being debugged on another computer.")
                End Try

                m_LastDebugPointReceivedDate = Date.Now
                ' The starting loop count shrinks as the code grows, with a minimum of 1: CodeSize
                ' 1000 gives 368640 \ 1000 = 368, and CodeSize 500000 gives 0, which becomes 1.
                Me.m_CurrentNumberOfLoopsWithoutDebug = Math.Max(368640 \ m_Output.CodeSize, 1)

                ' This is sent while m_Active is still False, so the send does not re-arm the
                ' timer itself; the explicit timer start below arms the keep-alive.
                Me.SendStartDebugMessage()

                Me.m_Active = True
                Me.m_Paused = False

                AddHandler Me.m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
                Me.m_KeepAliveTimer.Start()

                Me.OnDebugSessionStarted(EventArgs.Empty)

                RefreshVirtualDebugPoints()
            End If
        End Sub

        ''' <summary>
        ''' Refreshes the state from the device instead of using a cached value; any state other
        ''' than Running aborts with the device's halt description.
        ''' </summary>
        Private Sub VerifyProgramState(device As IDevice)
            Dim program = device.GetService(Of IBacnetService).GetObject(Of Program)(1)

            program.ProgramStateProperty.RefreshValue()

            If program.ProgramState <> ProgramState.Running Then
                program.DescriptionOfHaltProperty.RefreshValue()
                Dim halt = program.DescriptionOfHalt
                Throw New Exception("The code is halted. Reason for halt: " + halt)
            End If
        End Sub


        ''' <summary>
        ''' The test-and-clear under the lock lets only one caller do the teardown when the caller
        ''' and the timer thread both stop at once.
        ''' </summary>
        Public Overrides Sub StopDebugging()
            Dim stopping As Boolean
            SyncLock Me.m_StateLock
                stopping = Me.m_Active
                Me.m_Active = False
            End SyncLock
            If stopping Then
                Me.m_Paused = False

                Me.m_KeepAliveTimer.Stop()
                ' The handler is detached before the monitor stops, so
                ' OnPrivateTransferMessageReceived is no longer invoked once teardown begins.
                RemoveHandler Me.m_Monitor.PrivateTransferMessageReceived, AddressOf OnPrivateTransferMessageReceived
                Me.m_Monitor.Stop()
                Me.m_Monitor = Nothing

                ' The stop message is only tried on an open connection; the keep-alive timer also
                ' calls this method when it finds the connection closed.
                If m_Device.GetRoot.GetService(Of IConnectionService).IsOpen Then
                    Me.SendStopDebugMessage()
                End If
                Me.OnDebugSessionFinished(EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Pausing tells the device to stop streaming and halts the keep-alive but keeps the
        ''' monitor subscribed and m_Active set, so resuming only needs a new start message.
        ''' </summary>
        Public Overrides Sub PauseDebugging()
            If Me.m_Active Then
                Me.SendStopDebugMessage()
                SyncLock Me.m_StateLock
                    Me.m_KeepAliveTimer.Stop()
                    Me.m_Paused = True
                End SyncLock
            End If
        End Sub

        Public Overrides Sub ResumeDebugging()
            If Me.m_Paused Then
                Me.SendStartDebugMessage()
                ' The start message can stop the session after repeated failures, so the timer is
                ' only restarted if the session is still active.
                If Me.m_Active Then
                    Me.m_KeepAliveTimer.Start()
                    Me.m_Paused = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Virtual points carry no instruction and are never added to m_DebugPoints, so incoming
        ''' records never match them by address.
        ''' </summary>
        Protected Overrides Function CreateVirtualDebugPoint(block As Shapes.Blocks.Block, output As Shapes.Blocks.IOutputPort) As DebugPoint
            Return New BacnetDebugPoint(block, output, Nothing, True)
        End Function

        ''' <summary>
        ''' Each record is 8 bytes: a little-endian Int32 instruction address at offset 0 and a
        ''' little-endian Single value at offset 4.
        ''' </summary>
        Private Sub OnPrivateTransferMessageReceived(ByVal sender As Object, ByVal e As Network.Data.Bacnet.PrivateTransferMessageReceivedEventArgs)
            ManageDebugEventReceived()

            Dim debugPointAddress As Integer
            Dim value As Single
            Dim debugPoint As BacnetDebugPoint

            Dim privateData = e.PrivateData
            If privateData IsNot Nothing Then
                For i As Integer = 0 To privateData.Length - 1 Step 8
                    debugPointAddress = BinaryConverter.ToInt32(privateData, i, Endianness.LittleEndian)
                    ' End markers more than 1.5 s apart lower the loop count by 10% and ones under
                    ' 1.4 s apart raise it by 10%, so 200 becomes 180 or 220; between the two it
                    ' stays the same. The new count reaches the device only with the next start
                    ' message.
                    If debugPointAddress = EndLoopDebugAddress Then
                        If Date.Now.Subtract(Me.m_LastDebugPointReceivedDate).TotalSeconds > 1.5 Then
                            Me.m_CurrentNumberOfLoopsWithoutDebug -= m_CurrentNumberOfLoopsWithoutDebug * 0.1
                        ElseIf Date.Now.Subtract(Me.m_LastDebugPointReceivedDate).TotalSeconds < 1.4 Then
                            Me.m_CurrentNumberOfLoopsWithoutDebug += m_CurrentNumberOfLoopsWithoutDebug * 0.1
                        End If
                        If Me.m_CurrentNumberOfLoopsWithoutDebug > Short.MaxValue Then
                            Me.m_CurrentNumberOfLoopsWithoutDebug = Short.MaxValue
                        End If
                        m_LastDebugPointReceivedDate = Date.Now
                    End If
                    ' The end marker also goes through this lookup; only addresses present in the
                    ' compiled debug points produce a value.
                    debugPoint = GetDebugPoint(debugPointAddress)
                    If debugPoint IsNot Nothing Then
                        value = BinaryConverter.ToSingle(privateData, i + 4, Endianness.LittleEndian)
                        ManageDebugValueReceived(debugPoint, value)
                    End If
                Next
            End If
        End Sub

        Private Function GetDebugPoint(ByVal address As Integer) As BacnetDebugPoint
            If Me.m_DebugPoints.ContainsKey(address) Then
                Return CType(Me.m_DebugPoints(address), BacnetDebugPoint)
            Else
                Return Nothing
            End If
        End Function

        Private Sub SendStartDebugMessage()
            ' Stopping the timer first keeps the keep-alive from elapsing during this send.
            Me.m_KeepAliveTimer.Stop()

            Dim bacnetService As IBacnetService = Me.m_Device.GetService(Of IBacnetService)
            Try
                ' Payload layout: byte 0 holds the command, the local device id is written from
                ' offset 1, and offset 5 holds either the loop count as a Short (7 bytes in total)
                ' or, in time-interval mode, the interval as a Single (array grown to 9 bytes).
                Dim value(6) As Byte
                value(0) = StartDebugCode
                BinaryConverter.PutBytes(bacnetService.LocalDeviceId, value, 1, Endianness.LittleEndian)
                If Me.m_IntervalMode = DebugIntervalMode.LoopCount Then
                    BinaryConverter.PutBytes(CShort(Me.m_CurrentNumberOfLoopsWithoutDebug), value, 5, Endianness.LittleEndian)
                Else
                    ReDim Preserve value(8)
                    BinaryConverter.PutBytes(Me.MinimumRefreshInterval, value, 5, Endianness.LittleEndian)
                End If

                ' Sending start debug and detecting if the interval mode is supported.
                ' We check the the valueReceived/answer to see if we get the good byte. That way, it won't send error in the trace every time per default
                Dim valueReceived() As Byte = bacnetService.SendPrivateData(2, value, 3, 50)
                If valueReceived.Length > 0 AndAlso valueReceived(0) = 85 Then
                    Me.m_IntervalMode = DebugIntervalMode.TimeInternal
                End If

                Me.m_StartDebugFailCount = 0
            Catch ex As Exception
                Me.m_StartDebugFailCount += 1
                If Me.m_StartDebugFailCount >= StartDebugRetryCount Then
                    Me.StopDebugging()
                    ErrorManager.LogMessage("Too many failures when sending the Debug command to the device. Debugging has been aborted.", "Debugging aborted", MessageSeverity.Warning)
                Else
                    ErrorManager.LogError(ex, "Unable to send the Debug command to the device. The error was: ")
                End If
            End Try

            ' Re-arms the one-shot timer only for an active, unpaused session, so the keep-alive
            ' becomes a chain of start messages about five seconds apart plus send time.
            SyncLock Me.m_StateLock
                If Me.m_Active AndAlso Not Me.m_Paused Then
                    Me.m_KeepAliveTimer.Start()
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Uses the same 7-byte layout as the start message with command 0 and nothing after the
        ''' id; a failure is only logged and does not count toward the start retry limit.
        ''' </summary>
        Private Sub SendStopDebugMessage()
            Dim bacnetService As IBacnetService = Me.m_Device.GetService(Of IBacnetService)
            Try
                Dim value(6) As Byte
                value(0) = StopDebugCode
                BinaryConverter.PutBytes(bacnetService.LocalDeviceId, value, 1, Endianness.LittleEndian)

                'We do not care about the answer
                bacnetService.SendPrivateData(2, value, 3, 50)
            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the Stop Debug command to the device. The error was: ")
            End Try
        End Sub

        ''' <summary>
        ''' No synchronizing object is set on this timer, so this runs on a thread pool thread; a
        ''' closed connection ends the session rather than retrying.
        ''' </summary>
        Private Sub m_KeepAliveTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_KeepAliveTimer.Elapsed
            If m_Device.GetRoot.GetService(Of IConnectionService).IsOpen Then
                Me.SendStartDebugMessage()
            Else
                Me.StopDebugging()
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Ties a block output port to the compiled instruction whose address identifies it in device
    ''' messages; the instruction is Nothing for virtual points.
    ''' </summary>
    Public Class BacnetDebugPoint
        Inherits DebugPoint

        Private m_DebugInstruction As BacnetInstruction

        Friend ReadOnly Property DebugInstruction() As BacnetInstruction
            Get
                Return Me.m_DebugInstruction
            End Get
        End Property

        Public Sub New(ByVal block As Shapes.Blocks.Block, ByVal output As Shapes.Blocks.IOutputPort, ByVal debugInstruction As BacnetInstruction)
            MyBase.New(block, output)
            Me.m_DebugInstruction = debugInstruction
        End Sub

        Public Sub New(block As Shapes.Blocks.Block, output As Shapes.Blocks.IOutputPort, debugInstruction As BacnetInstruction, ByVal virtual As Boolean)
            MyBase.New(block, output, virtual)
            Me.m_DebugInstruction = debugInstruction
        End Sub
    End Class


    ''' <summary>
    ''' Bound to the configuration path Debugging/Bacnet; debuggerTimeInterval defaults to 1 and is
    ''' read as a Single by MinimumRefreshInterval.
    ''' </summary>
    <ConfigurationSectionName("Debugging/Bacnet")>
    Public Class BacnetDebuggerConfigurationSection
        Inherits WritableSection

        Private Shared _DebuggerTimeInterval As New ConfigurationProperty("debuggerTimeInterval", GetType(Integer), 1)

        <ConfigurationProperty("debuggerTimeInterval")>
        Public Property DebuggerTimeInterval() As Single
            Get
                Return CType(MyBase.Item(_DebuggerTimeInterval), Single)
            End Get
            Set(value As Single)
                MyBase.Item(_DebuggerTimeInterval) = value
            End Set
        End Property
    End Class

End Namespace
