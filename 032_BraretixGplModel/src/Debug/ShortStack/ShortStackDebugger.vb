Imports System.ComponentModel
Imports Braretix.Gpl.Model.Debug.StackBased
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Compilation.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet.Extensions
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Services
Imports System.Timers
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Configuration.Common.Devices

Namespace Debug.ShortStack
    ''' <summary>
    ''' The <see cref="StackBasedDebugger"/> that targets programs running in the ShortStack interpreter.
    ''' </summary>
    Public Class ShortStackDebugger
        Inherits StackBasedDebugger

#Region " Constants "

        ''' <summary>
        ''' The monitor first tries this message tag; if creating or starting it throws
        ''' ArgumentException, the alternate tag below is used instead.
        ''' </summary>
        Private Const DebugMessageTagName As String = "DebugMsgOut"
        Private Const AlternateDebugMessageTagName As String = "MT_0"
        Private Const DebugMessageCodeFromDevice As Integer = &H28
        Private Const StartDebugCode As Integer = &HFF
        Private Const StopDebugCode As Integer = &H0
        ''' <summary>
        ''' In seconds; the timer is built with this value times 1000, so the keep-alive fires after
        ''' 5000 ms.
        ''' </summary>
        Private Const KeepAliveTimerInterval As Integer = 5
        ''' <summary>
        ''' The session is aborted once this many start messages fail in a row.
        ''' </summary>
        Private Const StartDebugRetryCount As Integer = 4

        ''' <summary>
        ''' The address at which the interpreter sends the Debug info regarding <see cref="EndLoopDebugInstruction"/>
        ''' instructions.
        ''' </summary>
        ''' <remarks>
        ''' This is not an actual Shortstack debug info, it is just used internally by this class to detect when
        ''' a new interpretation loop is started by ShortStack.
        ''' </remarks>
        Private Const EndLoopDebugAddress As Integer = -1

#End Region


#Region " Fields "

        Private m_Monitor As MessageTagMonitor
        Private m_Output As ShortStackOutput
        Private m_DebugPoints As Dictionary(Of Integer, DebugPoint)
        Private m_Device As IDevice
        Private m_Project As Project
        Private m_Active As Boolean
        Private m_Paused As Boolean
        Private m_StartDebugFailCount As Integer
        Private m_ReadFileThread As Threading.Thread

        Private m_LastDebugPointReceivedDate As Date
        Private m_CurrentNumberOfLoopsWithoutDebug As Integer
        Private m_DebugRefreshTime As Double = 1
        Private ReadOnly m_StateLock As New Object
#End Region

#Region " Properties "

        Public ReadOnly Property Device As IDevice
            Get
                Return m_Device
            End Get
        End Property

        Public Overrides ReadOnly Property Active As Boolean
            Get
                ' A paused session keeps m_Active True, so it still counts as open for
                ' StopDebugging but reports as inactive here.
                Return m_Active And Not m_Paused
            End Get
        End Property

        Public Property DebugRefreshTime As Double
            Get
                Return m_DebugRefreshTime
            End Get
            Set(ByVal value As Double)
                m_DebugRefreshTime = value
            End Set
        End Property

        Public Overrides ReadOnly Property RequiresPauseBeforeSendingData As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Paused As Boolean
            Get
                Return m_Paused
            End Get
        End Property

#End Region


        Public Overrides ReadOnly Property MinimumRefreshInterval As Single
            Get
                Return ConfigurationTools.GetSection(Of ShortStackDebuggerConfigurationSection)().DebuggerTimeInterval
            End Get
        End Property


        Protected Overrides ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

#Region " Construction/Destruction "

        Public Sub New(ByVal platform As ShortStackPlatform, ByVal synchronizingObject As ISynchronizeInvoke)
            MyBase.New(platform, synchronizingObject)
            ' The timer fires once per Start; SendStartDebugMessage restarts it only while
            ' m_Active is True, so the keep-alive chain ends when the session stops.
            m_KeepAliveTimer.AutoReset = False
        End Sub

#End Region


        Protected Overrides Sub InternalStartDebugging(ByVal debuggedProject As Project, ByVal output As Compilation.CompilationOutput)
            ' Make sure no previous debugging session was left behind.
            If m_Active Then StopDebugging()

            ' The output must be a ShortStackOutput; this assignment is a runtime cast and throws
            ' InvalidCastException for any other compilation output.
            Dim sso As ShortStackOutput = output

            m_Output = sso
            m_Device = Me.Platform.Device
            m_Project = debuggedProject

            ' Create the table of debug points.
            m_DebugPoints = New Dictionary(Of Integer, DebugPoint)

            For Each ssdp As ShortStackDebugPoint In m_Output.DebugPoints.Values
                ' Addresses are dictionary keys, so two debug instructions sharing an address make
                ' Add throw ArgumentException.
                m_DebugPoints.Add(ssdp.DebugInstruction.Address, ssdp)
            Next ssdp

            ' Reset the debug point/send command failure counter.
            m_StartDebugFailCount = 0

            ' Start debugging
            Dim lonService As ILonService = Device.GetService(Of ILonService)()
            If Not m_Active Then
                ' Create the monitor
                Try
                    ' An ArgumentException from the alternate tag is not caught and ends the start
                    ' attempt.
                    m_Monitor = lonService.CreateMessageTagMonitor(DebugMessageTagName, DebugMessageCodeFromDevice)
                    m_Monitor.StartMonitoring()
                Catch ex As ArgumentException
                    m_Monitor = lonService.CreateMessageTagMonitor(AlternateDebugMessageTagName, DebugMessageCodeFromDevice)
                    m_Monitor.StartMonitoring()
                End Try

                m_LastDebugPointReceivedDate = DateTime.Now
                ' Starting estimate is 368640 divided by the code size, never below 1. A code size
                ' of 4096 gives 90; any size above 368640 gives 1; a code size of zero throws
                ' DivideByZeroException.
                m_CurrentNumberOfLoopsWithoutDebug = Math.Max((368640 \ m_Output.CodeSize), 1)


                ' Send the Start Debug message
                SendStartDebugMessage()

                ' Update the debugger's state
                m_Active = True
                ' m_Active is still False during the first start message, so that send does not
                ' restart the keep-alive timer; the explicit Start below does.
                m_Paused = False

                ' Listen to new debug infos
                AddHandler m_Monitor.UpdateReceived, AddressOf OnMessageTagUpdateReceived

                ' Start the keep alive timer, on the device side this is used to track for how long
                ' the device will keep sending periodic debug infos.
                m_KeepAliveTimer.Start()

                ' Notify that the debugging session has started.
                OnDebugSessionStarted(EventArgs.Empty)

                ' Refresh the virtual debug points
                RefreshVirtualDebugPoints()
            End If
        End Sub

        Public Overrides Sub StopDebugging()
            Dim stopping As Boolean
            SyncLock m_StateLock
                stopping = m_Active
                m_Active = False
            End SyncLock
            If stopping Then
                ' Update the debugger's state
                m_Paused = False

                ' Stop the keep alive timer
                m_KeepAliveTimer.Stop()

                ' Stop monitoring for new debug infos
                RemoveHandler m_Monitor.UpdateReceived, AddressOf OnMessageTagUpdateReceived
                ' The handler is removed before the monitor is stopped and released, so no update
                ' can arrive for a session already marked inactive.
                m_Monitor.StopMonitoring()
                m_Monitor = Nothing

                ' Send the Stop Debug message
                If CType(Device.GetOwnerOfType(Of IObjectServer)(), IConnectionService).IsOpen Then
                    ' The stop message is sent only while the server connection is open.
                    SendStopDebugMessage()
                End If

                ' Notify that the debugging session has finished.
                OnDebugSessionFinished(EventArgs.Empty)
            End If
        End Sub

        Public Overrides Sub PauseDebugging()
            If m_Active Then
                ' Send the Stop Debug message
                SendStopDebugMessage()

                ' Stop the keep alive timer
                SyncLock m_StateLock
                    m_KeepAliveTimer.Stop()

                    ' Pausing keeps the monitor and its handler attached, so messages that still
                    ' arrive are processed.
                    m_Paused = True
                End SyncLock
            End If
        End Sub

        Public Overrides Sub ResumeDebugging()
            If m_Paused Then
                ' Send the Start Debug message
                SendStartDebugMessage()

                ' Start the keep alive timer, unless the send ended the session
                If m_Active Then
                    m_KeepAliveTimer.Start()

                    m_Paused = False
                End If
            End If
        End Sub

        Private Sub OnMessageTagUpdateReceived(ByVal sender As Object, ByVal e As MessageTagUpdateReceivedEventArgs)
            ' Notify the base class that a debug event was received
            ManageDebugEventReceived()

            ' Process the debug values contained in the message.
            '
            ' Each debug value is represented by an 8 byte value:
            ' - The first 4 bytes represent the address of the debug instruction, encoded
            '   with the standard byte order.
            ' - The next 4 bytes represent the value of the debug instruction, encoded
            '   in SFP format.
            Dim address As Integer
            Dim value As Single
            Dim dp As ShortStackDebugPoint

            Dim rawValue As Byte() = e.RawValue

            If (rawValue IsNot Nothing) Then
                ' Each pass reads one 8-byte record: a 4-byte address followed by a 4-byte value.
                For index As Integer = 0 To rawValue.Length - 2 Step 8
                    address = BinaryConverter.ToInt32(rawValue, index, Endianness.BigEndian)
                    ' Only the end-loop marker adjusts the loop count. More than 1.5 s since the
                    ' last marker lowers it by 10%, less than 1.4 s raises it by 10%, and anything
                    ' in between leaves it unchanged. The Double result is rounded back to
                    ' Integer, so 5 becomes 6 or 4, and values of 4 or less never change.
                    If address = EndLoopDebugAddress Then
                        If DateTime.Now.Subtract(m_LastDebugPointReceivedDate).TotalSeconds > 1.5 Then
                            m_CurrentNumberOfLoopsWithoutDebug -= (m_CurrentNumberOfLoopsWithoutDebug * 0.1)
                        ElseIf DateTime.Now.Subtract(m_LastDebugPointReceivedDate).TotalSeconds < 1.4 Then
                            m_CurrentNumberOfLoopsWithoutDebug += (m_CurrentNumberOfLoopsWithoutDebug * 0.1)
                        End If

                        ' Capped at 32767.
                        If m_CurrentNumberOfLoopsWithoutDebug > Short.MaxValue Then m_CurrentNumberOfLoopsWithoutDebug = Short.MaxValue
                        m_LastDebugPointReceivedDate = DateTime.Now
                    End If


                    ' Addresses with no registered debug point, including the end-loop marker,
                    ' return Nothing and their value is ignored.
                    dp = GetDebugPoint(address)

                    If dp IsNot Nothing Then
                        ' Get the debug value in SFP format
                        value = BinaryConverter.ToSingle(rawValue, index + 4, Endianness.BigEndian)

                        ' Convert the debug value from SFP and notify that a debug value was
                        ' received for this debug point.
                        ManageDebugValueReceived(dp, value)
                    End If
                Next index
            End If
        End Sub


        Protected Overrides Function CreateVirtualDebugPoint(ByVal block As Block, output As IOutputPort) As DebugPoint
            Return New ShortStackDebugPoint(block, output, Nothing, True)
        End Function

        Private Function GetDebugPoint(ByVal address As Integer) As ShortStackDebugPoint
            ' Unknown addresses return Nothing rather than throwing.
            If m_DebugPoints.ContainsKey(address) Then
                Return m_DebugPoints(address)
            End If
            Return Nothing
        End Function

        Private WithEvents m_KeepAliveTimer As New System.Timers.Timer(KeepAliveTimerInterval * 1000)


        Private Sub SendStartDebugMessage()
            ' The timer stays stopped while sending. It is restarted afterwards only if the
            ' session is still active, so a send that aborts the session leaves the timer stopped.
            m_KeepAliveTimer.Stop()

            Try
                ' Create the debug message.
                ' The first byte of the payload is the Start Debug code,
                ' the next 4 bytes are the refresh interval.
                Dim payload As Byte() = New Byte(4) {}

                payload(0) = StartDebugCode
                ' The configured refresh interval is written as a big-endian Single.
                BinaryConverter.PutBytes(Me.MinimumRefreshInterval, payload, 1, Endianness.BigEndian)
                Dim msgStartDebug As New ExplicitMessage(ExplicitMessageType.Write, _
                                                         ExplicitMessageCode.DebugService, _
                                                         payload)

                ' Send the message
                Device.GetService(Of ILonService)().SendMessage(msgStartDebug, 3, 50)

                ' Reset the failure counter
                m_StartDebugFailCount = 0

            Catch ex As Exception
                ' This counts consecutive failures; it is reset by any successful send and at the
                ' start of each session.
                m_StartDebugFailCount += 1

                If m_StartDebugFailCount >= StartDebugRetryCount Then
                    ' We failed to send the command to the device 4 times in a row, 
                    ' this is more than likely a fatal error thus we should stop
                    ' the debugging process.
                    StopDebugging()
                    ' StopDebugging clears m_Active before the timer check below, so the timer is
                    ' not restarted after an abort.
                    ErrorManager.LogMessage("Too many failures when sending the Debug command to the device. Debugging has been aborted.", "Debugging aborted", MessageSeverity.Error)
                Else
                    ' Log the error.
                    ErrorManager.LogError(ex, "Unable to send the Debug command to the device. The error was: ")
                End If
            End Try

            SyncLock m_StateLock
                If m_Active AndAlso Not m_Paused Then m_KeepAliveTimer.Start()
            End SyncLock
        End Sub

        Private Sub SendStopDebugMessage()
            Try
                ' Create the debug message.
                ' The first byte of the 3 byte payload is the Stop Debug code.
                Dim payload As Byte() = New Byte(2) {}

                payload(0) = 0
                Dim msgStopDebug As New ExplicitMessage(ExplicitMessageType.Write, _
                                                         ExplicitMessageCode.DebugService, _
                                                         payload)

                ' Send the message
                Device.GetService(Of ILonService)().SendMessage(msgStopDebug, 3, 50)

            Catch ex As Exception
                ' Log the error.
                ErrorManager.LogError(ex, "Unable to send the Stop Debug command to the device. The error was: ")
            End Try

        End Sub

        Private Sub m_KeepAliveTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles m_KeepAliveTimer.Elapsed
            ' While the connection is open, the start message is resent every keep-alive period; a
            ' closed connection ends the session.
            If CType(Device.GetOwnerOfType(Of IObjectServer)(), IConnectionService).IsOpen Then
                SendStartDebugMessage()
            Else
                StopDebugging()
            End If
        End Sub

    End Class

End Namespace
