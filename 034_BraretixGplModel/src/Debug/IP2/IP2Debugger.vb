Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.Compilation.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports System.Timers
Imports Braretix.Shared.Configuration
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Debug.IP
Imports Braretix.Shared.Tools

Namespace Debug.IP2
	''' <summary>
	''' Polls debug values from the device on a one-shot timer and resends the start-debug command
	''' as the keep-alive.
	''' </summary>
	Public Class IP2Debugger
		Inherits StackBased.StackBasedDebugger

		''' <summary>
		''' Debugging is stopped after this many consecutive start-debug failures. Any success
		''' resets the count.
		''' </summary>
		Private Const StartDebugRetryCount As Int32 = 4

		''' <summary>
		''' Interval in seconds at which the keep-alive is sent to the device.
		''' </summary>
		Private Const KeepAliveUpdateInterval As Int32 = 10

		Private m_ProgramInstanceId As Int32
		Private m_Output As IP2Output
		Private m_DebugPoints As Dictionary(Of Int32, DebugPoint)
		Private m_ConnectionService As IConnectionService
		Private m_Project As Project

		Private m_Active As Boolean
		Private m_Paused As Boolean
		Private m_StartDebugFailCount As Int32

		''' <summary>
		''' Overwritten from configuration in the constructor.
		''' </summary>
		Private m_DebugRefreshTime As Single = 1.0F
		Private m_LastKeepAliveSentTime As Date

		''' <summary>
		''' Used to refresh the debug data as well as send a keep alive message to the device at regular time intervals.
		''' </summary>
		''' <remarks>
		''' As soon as a timer elapses, the keep alive timer has to be disabled (has to prevent the program from sending too many messages to the device when 
		''' there is a communication failure or if the device cannot respect the timeout). Once the message has been sent to the device and the response has been 
		''' fully processed, the keep alive timer can be restarted. If this rule is not respected, the keep alive timer must be re-implemented.
		''' </remarks>
		WithEvents m_ReadFileTimer As Timers.Timer

		Private m_Logger As NLog.Logger = NLog.LogManager.GetLogger(Logging.LoggerNameProvider.Debugger)

		Public Shadows ReadOnly Property Platform() As Platforms.IP2.IP2Platform
			Get
				Return CType(MyBase.Platform, IP2Platform)
			End Get
		End Property

		Public Overrides ReadOnly Property Active() As Boolean
			Get
				' Active is false while paused, so StopDebugging and PauseDebugging do nothing
				' during a pause.
				Return (m_Active And (Not m_Paused))
			End Get
		End Property

		''' <summary>
		''' Setting this does not change the timer interval, which is fixed in the constructor.
		''' </summary>
		Public Property DebugRefreshTime() As Single
			Get
				Return m_DebugRefreshTime
			End Get
			Set(ByVal value As Single)
				m_DebugRefreshTime = value
			End Set
		End Property

		Public Overrides ReadOnly Property RequiresPauseBeforeSendingData As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property Paused() As Boolean
			Get
				Return m_Paused
			End Get
		End Property

		Protected Overloads Overrides ReadOnly Property Project() As Project
			Get
				Return m_Project
			End Get
		End Property

		Protected ReadOnly Property ProgramInstanceId() As Int32
			Get
				Return m_ProgramInstanceId
			End Get
		End Property

		Protected ReadOnly Property Output() As IP2Output
			Get
				Return m_Output
			End Get
		End Property

		Public Sub New(platform As Platforms.IP.IPPlatform, programInstanceId As Int32, synchronizingObject As System.ComponentModel.ISynchronizeInvoke)
			MyBase.New(platform, synchronizingObject)
			m_ProgramInstanceId = programInstanceId
			m_DebugRefreshTime = ConfigurationTools.GetSection(Of IPDebuggerConfigurationSection)().DebuggerTimeInterval
			' Interval is in milliseconds, so a 1.5 s refresh gives 1500. AutoReset is off, so
			' each tick fires once and the handler decides whether to restart.
			m_ReadFileTimer = New System.Timers.Timer() With {
				.Interval = m_DebugRefreshTime * 1000,
				.AutoReset = False,
				.Enabled = False
			}
		End Sub

		Protected Overloads Overrides Sub InternalStartDebugging(project As Project, output As Compilation.CompilationOutput)
			' A running session is stopped first, so the address map and timer start from a clean
			' state.
			If Active Then
				StopDebugging()
			End If
			m_Output = CType(output, IP2Output)
			m_Project = project
			m_ConnectionService = Platform.Device.GetRoot().GetService(Of IConnectionService)()
			m_DebugPoints = New Dictionary(Of Int32, DebugPoint)()
			' Keyed by instruction address, the key the device uses in its debug data. Every point
			' must be an IPDebugPoint, and a duplicate address makes Add throw.
			For Each point In m_Output.DebugPoints.Values
				Dim ipPoint = CType(point, IPDebugPoint)
				m_DebugPoints.Add(ipPoint.DebugInstruction.Address, point)
			Next

			m_StartDebugFailCount = 0
			If Not Active Then
				' Throws if the program is not running, so m_Active stays false and no timer
				' starts.
				VerifyProgramState()
				' m_Active is not yet set here, so this call never starts the timer itself. A
				' failure is only logged and counted, and the session still starts.
				SendStartDebugMessage()

				m_Active = True
				m_Paused = False

				' Start the live values reading timer.
				m_ReadFileTimer.Start()
				OnDebugSessionStarted(EventArgs.Empty)
				RefreshVirtualDebugPoints()
			End If
		End Sub

		''' <summary>
		''' Throws IP2ProgramStateException, including the device's state details, unless the
		''' program is Running.
		''' </summary>
		Private Sub VerifyProgramState()
			Dim programStateDetails As String = Nothing
			Dim program As New Platforms.IP2.IP2Program(ProgramInstanceId, Platform)
			Dim state As Platforms.IP2.IP2ProgramState = program.GetProgramStateAndLastError(programStateDetails)
			If state <> Platforms.IP2.IP2ProgramState.Running Then
				Dim details As String = program.FormatProgramStateDetails(state, programStateDetails)
				Dim err As String = String.Format("The program is not running. {0}", details)
				Throw New Platforms.IP2.IP2ProgramStateException(program, Platforms.IP2.IP2ProgramState.Running, err)
			End If
		End Sub

		Public Overloads Overrides Sub StopDebugging()
			If Active Then
				' Change the Active state.
				m_Active = False
				m_Paused = False
				' Stop the read timer.
				m_ReadFileTimer.Stop()
				' Send the stop debug messages.
				If m_ConnectionService.IsOpen Then
					' The stop command is sent only over an open connection. The session ends
					' locally either way.
					SendStopDebugMessage()
				End If
				OnDebugSessionFinished(EventArgs.Empty)
			End If
		End Sub

		Public Overloads Overrides Sub PauseDebugging()
			If Active Then
				' Send the Stop Debug message to the controller to disable the live value update.
				SendStopDebugMessage()
				' Stop the read timer.
				m_ReadFileTimer.Stop()
				' m_Active stays true, so ResumeDebugging can restore the session by clearing only
				' m_Paused.
				m_Paused = True
			End If
		End Sub

		Public Overloads Overrides Sub ResumeDebugging()
			If Paused Then
				' Start the live values reading timer.
				SendStartDebugMessage()
				' SendStartDebugMessage starts the timer only when Active, which is false while
				' paused, so the timer is started here.
				m_ReadFileTimer.Start()
				m_Paused = False
				m_Active = True
			End If
		End Sub

		Protected Overrides Function CreateVirtualDebugPoint(block As Shapes.Blocks.Block, output As Shapes.Blocks.IOutputPort) As DebugPoint
			Return New IPDebugPoint(block, output, Nothing, True)
		End Function

		''' <summary>
		''' Returns Nothing for addresses not in the map, so device records for unknown addresses
		''' are skipped.
		''' </summary>
		Private Function GetDebugPoint(address As Int32) As IPDebugPoint
			Dim point As IPDebugPoint
			If m_DebugPoints.ContainsKey(address) Then
				point = CType(m_DebugPoints(address), IPDebugPoint)
			Else
				point = Nothing
			End If
			Return point
		End Function

		''' <summary>
		''' Sends the Debug data reading command to the IP2 module.
		''' </summary>
		Private Sub SendStartDebugMessage()
			' Stopped so no tick overlaps the send. It is restarted only if still Active
			' afterwards, which is false after an abort.
			m_ReadFileTimer.Stop()
			Try
				Dim ip2Program As New Platforms.IP2.IP2Program(ProgramInstanceId, Platform)
				ip2Program.StartDebugging()
				m_StartDebugFailCount = 0
				' The keep-alive clock moves only on success, so a failed send is retried on the
				' next tick.
				m_LastKeepAliveSentTime = Date.Now
			Catch ex As Exception
				m_StartDebugFailCount += 1
				' With a retry count of 4, the fourth consecutive failure ends the session.
				If m_StartDebugFailCount >= StartDebugRetryCount Then
					StopDebugging()
					m_Logger.Error("Too many failures when sending the Debug command to the device. Debugging has been aborted.", ex)
				Else
					m_Logger.Error("Unable to send the Debug command to the device.", ex)
				End If
			End Try

			If Active Then
				m_ReadFileTimer.Start()
			End If
		End Sub

		Private Sub SendStopDebugMessage()
			Try
				Dim ip2Program As New Platforms.IP2.IP2Program(ProgramInstanceId, Platform)
				ip2Program.StopDebuging()
			Catch ex As Exception
				m_Logger.Log(NLog.LogLevel.Error, "Unable to send the Stop Debug command to the device.", ex)
			End Try
		End Sub

		''' <summary>
		''' Handles the KeepAliveTimer.Elapsed events.
		''' </summary>
		''' <param name="sender">The object that has sent this event.</param>
		''' <param name="e">KeepAliveTimerElapsed event arguments.</param>
		Private Sub m_KeepAliveTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles m_ReadFileTimer.Elapsed
			' A closed connection ends the session instead of restarting the timer.
			If m_ConnectionService.IsOpen Then
				' Try to read the latest debug information.
				ReadDebugData()
				' Send the Start Debug message at intervals less than the value of the keep alive timeout.
				If Date.Now.Subtract(m_LastKeepAliveSentTime).TotalSeconds > KeepAliveUpdateInterval Then
					' With a 1 s refresh, this runs on the first tick more than 10 s after the
					' last successful send. SendStartDebugMessage restarts the timer itself.
					SendStartDebugMessage()
				Else
					' StopDebugging or PauseDebugging may have run meanwhile, so the timer is
					' restarted only while still active.
					If Active Then
						' Restart the Keep Alive timer.
						m_ReadFileTimer.Start()
					End If
				End If
			Else
				StopDebugging()
			End If
		End Sub

		''' <summary>
		''' Reads the latest debug data from the device. If a recoverable error occurs, then the functioni
		''' will still return the latest values for the debug points.
		''' </summary>
		Private Sub ReadDebugData()
			' Errors are logged as warnings and swallowed. Points keep their previous values and
			' polling continues.
			Try
				Dim ip2Program As New Platforms.IP2.IP2Program(ProgramInstanceId, Platform)
				Dim debugFileData() As Byte = ip2Program.GetDebugData()
				UpdateDebugPoints(debugFileData)
			Catch ex As Exception
				m_Logger.Log(NLog.LogLevel.Warn, "Error occured while reading the device debug data.", ex)
			End Try
		End Sub

		Private Sub UpdateDebugPoints(debugData() As Byte)
			' Called for every read, even when the data holds no records.
			ManageDebugEventReceived()
			' Each 8-byte record is a little-endian Int32 address followed by a little-endian
			' Single value. For example, bytes 0–3 hold an address, bytes 4–7 its value, and the
			' next record starts at 8.
			For i = 0 To debugData.Length - 1 Step 8
				Dim address As Int32 = BinaryConverter.ToInt32(debugData, i, Endianness.LittleEndian)
				Dim point As IPDebugPoint = GetDebugPoint(address)
				If point IsNot Nothing Then
					Dim value As Single = BinaryConverter.ToSingle(debugData, i + 4, Endianness.LittleEndian)
					ManageDebugValueReceived(point, value)
				End If
			Next
		End Sub

	End Class
End Namespace
