Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compilation.NeuronChip
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Shared.Lon
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data

Namespace Debug.NeuronChip
    ''' <summary>
    ''' Debugs NeuronChip devices over a LON message tag: values arrive as tag updates, and the
    ''' start command is resent every 10 seconds as a keep-alive.
    ''' </summary>
    Public Class NeuronChipDebugger
        Inherits Braretix.Gpl.Model.Debug.StackBased.StackBasedDebugger

        'Debug message tag name, defined in Debug.CDMA
        Private Const DebugMessageTagName As String = "DebugMsgOut"
        ''' <summary>
        ''' Used when creating or starting the monitor on DebugMessageTagName throws
        ''' ArgumentException.
        ''' </summary>
        Private Const AlternateDebugMessageTagName As String = "MT_0"

        ''' <summary>
        ''' Code given to the tag monitor for incoming debug data; DebugMessageCode is the code of
        ''' the outgoing start/stop command.
        ''' </summary>
        Private Const DebugMessageCodeFromDevice As Integer = 40
        Private Const DebugMessageCode As Integer = 44

        Private Const StartDebugCode As Integer = &HFF
        Private Const StopDebugCode As Integer = &H0

        'The interval at which to send the Debug command, in seconds
        Private Const KeepAliveTimerInterval As Integer = 10
        'How many times a message can fail before we just abort
        Private Const StartDebugRetryCount As Integer = 4

        Private m_Output As NeuronChipOutput
        Private m_DebugPoints As List(Of DebugPoint)
        Private m_Device As LonDevice
        Private m_Project As Project
        Private m_Active As Boolean
        Private m_Paused As Boolean

        Private m_Monitor As MessageTagMonitor
        Private m_StartDebugFailCount As Integer
        ''' <summary>
        ''' 10,000 ms. Armed again after every start command, so each keep-alive follows the
        ''' previous send rather than a fixed schedule.
        ''' </summary>
        Private WithEvents m_KeepAliveTimer As System.Timers.Timer = New System.Timers.Timer(KeepAliveTimerInterval * 1000)

        ''' <summary>
        ''' Gets the Output used to create the debug session. Will be <c>Null</c> when no debug session is active.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Output As NeuronChipOutput
            Get
                Return m_Output
            End Get
        End Property

        Public ReadOnly Property DebugPoints As List(Of DebugPoint)
            Get
                Return m_DebugPoints
            End Get
        End Property
        Public ReadOnly Property Device As LonDevice
            Get
                Return m_Device
            End Get
        End Property

        Public Overrides ReadOnly Property Active As Boolean
            Get
                ' False while paused, so the base class drops incoming values and its status timer
                ' stops during a pause.
                Return m_Active And Not m_Paused
            End Get
        End Property

        Public Overrides ReadOnly Property RequiresPauseBeforeSendingData As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property Paused As Boolean
            Get
                Return m_Paused
            End Get
        End Property

        Protected Overrides ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

        Public Sub New(ByVal platform As NeuronChipPlatform, ByVal synchronizingObject As System.ComponentModel.ISynchronizeInvoke)
            MyBase.New(platform, synchronizingObject)

            ' One-shot: SendStartDebugMessage rearms it, so ticks cannot overlap a send that is
            ' still running.
            m_KeepAliveTimer.AutoReset = False
            ' Elapsed then runs on the synchronizing object's thread, like the session events.
            m_KeepAliveTimer.SynchronizingObject = synchronizingObject
        End Sub

        Protected Overrides Sub InternalStartDebugging(ByVal project As Project, ByVal output As Compilation.CompilationOutput)
            'Cannot start debugging while a debug session is running; stop it.
            If m_Active Then
                Me.StopDebugging()
            End If

            ' DirectCast throws InvalidCastException if the output is not a NeuronChipOutput or
            ' the platform device is not a LonDevice.
            m_Output = DirectCast(output, NeuronChipOutput)
            m_Device = DirectCast(Me.Platform.Device, LonDevice)
            m_Project = project

            'Create a new list instead of clearing to avoid affecting objects that were bound to it
            m_DebugPoints = New List(Of DebugPoint)
            ' Only compiled points are here; GetDebugPoint searches this list in order.
            m_DebugPoints.AddRange(m_Output.DebugPoints.Values)

            'Reinitialize the start failure count
            m_StartDebugFailCount = 0

            'Start monitoring for updates only if the debugger is inactive (not when resuming)
            If Not m_Active Then
                'Start monitoring network variables
                Try
                    ' An ArgumentException from the fallback tag is not caught and leaves m_Active
                    ' False.
                    m_Monitor = m_Device.CreateMessageTagMonitor(DebugMessageTagName, DebugMessageCodeFromDevice)
                    m_Monitor.StartMonitoring()
                Catch ex As ArgumentException
                    'Handling TermMon mode for hybrid devices with both NeuronChip and FT
                    m_Monitor = m_Device.CreateMessageTagMonitor(AlternateDebugMessageTagName, DebugMessageCodeFromDevice)
                    m_Monitor.StartMonitoring()
                End Try

                'Make sure debugging starts before registering for updates
                SendStartDebugMessage()

                'Register for updates when debugging starts
                AddHandler m_Monitor.UpdateReceived, AddressOf OnMessageTagUpdateReceived

                'Start the timer that sends keep-alive messages
                m_KeepAliveTimer.Start()

                ' Set only after the start command. During that first send m_Active is still
                ' False, so SendStartDebugMessage neither rearms the timer nor aborts on failure.
                ' Values reaching the new handler before this line are dropped by the base Active
                ' check.
                m_Active = True
                m_Paused = False

                OnDebugSessionStarted(EventArgs.Empty)

                RefreshVirtualDebugPoints()
            End If
        End Sub

        Public Overrides Sub StopDebugging()
            ' m_Active stays True while paused, so a paused session can still be stopped.
            If m_Active Then
                m_Active = False
                m_Paused = False

                'Stop sending keep-alives
                m_KeepAliveTimer.Stop()

                'Stop the monitor since no more messages will come in
                RemoveHandler m_Monitor.UpdateReceived, AddressOf OnMessageTagUpdateReceived
                m_Monitor.StopMonitoring()
                m_Monitor = Nothing

                'Do not send debugging message if device has been physically removed (i.e lonmaker disconnected)
                If DirectCast(m_Device, RootEntity).ObjectServer.IsOpen Then
                    'Tell the device to stop sending updates
                    SendStopDebugMessage()
                End If

                ' The base class notifies listeners through Project, which still refers to this
                ' session's project.
                OnDebugSessionFinished(EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Keeps m_Active True and the monitor running; the device is told to stop, and anything
        ''' still arriving is dropped because Active is False.
        ''' </summary>
        Public Overrides Sub PauseDebugging()
            If m_Active Then
                SendStopDebugMessage()
                m_KeepAliveTimer.Stop()
                m_Paused = True
            End If
        End Sub

        Public Overrides Sub ResumeDebugging()
            If m_Paused Then
                SendStartDebugMessage()
                If m_Active Then
                    m_KeepAliveTimer.Start()
                    m_Paused = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns a new virtual debug point
        ''' </summary>
        ''' <param name="block"></param>
        ''' <param name="output"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateVirtualDebugPoint(ByVal block As Block, ByVal output As IOutputPort) As DebugPoint
            ' Virtual points carry no instruction, so MatchesAddress must not be called on them.
            Return New NeuronChipDebugPoint(block, output, Nothing, True)
        End Function

        Private Delegate Sub MessageTagUpdateCallback(ByVal sender As Object, ByVal e As Braretix.Network.Data.Lon.MessageTagUpdateReceivedEventArgs)

        Private Sub OnMessageTagUpdateReceived(ByVal sender As Object, ByVal e As Braretix.Network.Data.Lon.MessageTagUpdateReceivedEventArgs)
            ' Stamped before the device check, so traffic from any device counts as activity for
            ' the status timer.
            ManageDebugEventReceived()

            If e.Device Is Device Then
                'Add updates to all matching debug points
                Dim code As Integer
                Dim address As Integer
                Dim value As Integer
                Dim item As NeuronChipDebugPoint

                ' Six-byte groups: byte 0 is the code (matched as page), bytes 1-2 a little-endian
                ' address, bytes 3-5 a little-endian value. A 14-byte payload gives groups at 0
                ' and 6; the group at 12 fails the length check below.
                For i As Integer = 0 To e.RawValue.Length - 2 Step 6
                    If e.RawValue.Length >= i + 6 Then
                        code = e.RawValue(i)
                        'Address without code (+1 to account for code)
                        address = BinaryConverter.ToInt16(e.RawValue, i + 1, Endianness.LittleEndian)

                        item = DirectCast(GetDebugPoint(code, address), NeuronChipDebugPoint)

                        ' The value is passed on divided by 100: a raw 12345 becomes 123.45.
                        If item IsNot Nothing Then
                            'Value is 3 bytes long (minus code) at "+3" or the 4th byte of the group
                            value = BinaryConverter.ToInt64(e.RawValue, i + 3, 3, Endianness.LittleEndian)

                            'Take 2 decimals of precision given by device
                            ManageDebugValueReceived(item, value / 100)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Linear search; the first point whose instruction matches wins, and Nothing is returned
        ''' when none does.
        ''' </summary>
        Private Function GetDebugPoint(ByVal page As Integer, ByVal offset As Integer) As DebugPoint
            For Each item As NeuronChipDebugPoint In m_DebugPoints
                If item.MatchesAddress(page, offset) Then
                    Return item
                End If
            Next
            Return Nothing
        End Function

        Private Sub SendStartDebugMessage()
            'Pause timer in case SendStartDebugMessage is called from SendStopDebugMessage
            m_KeepAliveTimer.Stop()

            Try
                Dim message As New ExplicitMessage(ExplicitMessageType.Write, _
                                                   DebugMessageCode, New Byte() {StartDebugCode})
                m_Device.SendMessage(message, 3, 50)

                ' Counts consecutive failures only; any success resets it.
                m_StartDebugFailCount = 0
            Catch ex As Exception
                m_StartDebugFailCount += 1

                ' With a limit of 4, the first three consecutive failures are only logged and the
                ' fourth stops debugging.
                If m_StartDebugFailCount >= StartDebugRetryCount Then
                    ' This clears m_Active, so the timer is not rearmed below.
                    Me.StopDebugging()

                    ErrorManager.LogMessage("Too many failures when sending the Debug command to the device. Debugging has been aborted.", _
                                            "Debugging aborted", MessageSeverity.Warning)
                Else
                    ErrorManager.LogError(ex, "Unable to send the Debug command to the device. The error was: ")
                End If
            End Try

            'The timer must be restarted AFTER sending the Start Debug message, and ONLY if debugging is still active
            If m_Active Then
                m_KeepAliveTimer.Start()
            End If
        End Sub

        Private Sub SendStopDebugMessage()
            Try
                Dim message As New ExplicitMessage(ExplicitMessageType.Write, _
                                                   DebugMessageCode, New Byte() {StopDebugCode})
                m_Device.SendMessage(message, 3, 50)
            Catch ex As Exception
                ErrorManager.LogError(ex, "Unable to send the Stop Debug command to the device. The error was: ")
            End Try
        End Sub

        Private Sub m_KeepAliveTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_KeepAliveTimer.Elapsed
            'The debugging ended but NOT by a StopDebugging() call; probably because the device was unreachable.
            'There's no point in sending the keep-alive messages to the device, so we assume it is gone and 
            'we stop debugging.
            If DirectCast(m_Device, RootEntity).ObjectServer.IsOpen Then
                ' Sends the start command again, which rearms this one-shot timer.
                SendStartDebugMessage()
            Else
                ' A closed ObjectServer ends the session instead of retrying.
                StopDebugging()
            End If
        End Sub
    End Class

    Public Class NeuronChipDebugPoint
        Inherits DebugPoint

        Private m_DebugInstruction As NeuronChipInstruction
        ''' <summary>
        ''' Gets the debug instruction associated to the BlockAttachment, or Nothing if it does not have one.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property DebugInstruction As NeuronChipInstruction
            Get
                Return m_DebugInstruction
            End Get
        End Property

        Public Sub New(ByVal block As Block, ByVal output As IOutputPort, ByVal debugInstruction As NeuronChipInstruction)
            MyBase.New(block, output)

            m_DebugInstruction = debugInstruction
        End Sub

        ''' <summary>
        ''' [static] is passed on as the base Virtual flag.
        ''' </summary>
        Public Sub New(ByVal block As Block, ByVal output As IOutputPort, ByVal debugInstruction As NeuronChipInstruction, ByVal [static] As Boolean)
            MyBase.New(block, output, [static])

            m_DebugInstruction = debugInstruction
        End Sub

        ''' <summary>
        ''' Indicates if the DebugPoint attached to the specified page and offset.
        ''' </summary>
        ''' <param name="page"></param>
        ''' <param name="address"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function MatchesAddress(ByVal page As Integer, ByVal address As Integer) As Boolean
            ' Requires a non-Nothing DebugInstruction.
            If m_DebugInstruction.Page = page AndAlso m_DebugInstruction.Address = address Then
                Return True
            End If

            Return False
        End Function
    End Class
End Namespace
