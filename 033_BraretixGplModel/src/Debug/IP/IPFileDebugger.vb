Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Configuration
Imports System.ComponentModel
Imports NLog
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Compilation.IP
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Debug.StackBased
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports System.IO

Namespace Debug.IP
''' <summary>
''' Debugger for IP Devices
''' </summary>
Public Class IPFileDebugger
    Inherits StackBasedDebugger

    Private Const StartDebugCode As Integer = &HFF
    Private Const StopDebugCode As Integer = &H0
    ''' <summary>
    ''' Four consecutive failed start messages abort the session; any success resets the count.
    ''' </summary>
    Private Const StartDebugRetryCount As Integer = 4
    ''' <summary>
    ''' Seconds between start messages resent as keep-alive.
    ''' </summary>
    Private Const KeepAliveUpdateInterval As Integer = 10

    Private m_ProgramInstanceId As Integer
    Private m_Output As IPOutput
    Private m_DebugPoints As Dictionary(Of Integer, DebugPoint)
    Private m_ConnectionService As IConnectionService
    Private m_Project As Project
    Private m_Active As Boolean
    Private m_Paused As Boolean
    Private m_StartDebugFailCount As Integer
    ''' <summary>
    ''' Seconds; overwritten by configuration in the constructor. The timer interval is this times
    ''' 1000, e.g. 1 gives 1000 ms.
    ''' </summary>
    Private m_DebugRefreshTime As Single = 1
    Private m_LastKeepAliveSentTime As Date
    ''' <summary>
    ''' One-shot timer (AutoReset False): each tick restarts it only after its work, so debug file
    ''' reads never overlap. With no SynchronizingObject set, ticks run on a thread-pool thread.
    ''' </summary>
    Private WithEvents m_ReadFileTimer As Timers.Timer
    Private m_Logger As Logger = LogManager.GetLogger(Logging.LoggerNameProvider.Debugger)

    Public Shadows ReadOnly Property Platform As IPPlatform
        Get
            Return CType(MyBase.Platform, IPPlatform)
        End Get
    End Property

    ''' <summary>
    ''' False while paused, so PauseDebugging and StopDebugging do nothing on a paused session; only
    ''' ResumeDebugging leaves that state.
    ''' </summary>
    Public Overrides ReadOnly Property Active As Boolean
        Get
            Return Me.m_Active And Not Me.m_Paused
        End Get
    End Property

    ''' <summary>
    ''' Changing it later changes the period passed to StartDebug but not the timer interval fixed
    ''' in the constructor.
    ''' </summary>
    Public Property DebugRefreshTime As Single
        Get
            Return Me.m_DebugRefreshTime
        End Get
        Set(value As Single)
            Me.m_DebugRefreshTime = value
        End Set
    End Property

    Public Overrides ReadOnly Property RequiresPauseBeforeSendingData As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Paused As Boolean
        Get
            Return Me.m_Paused
        End Get
    End Property

    Protected Overrides ReadOnly Property Project As Project
        Get
            Return Me.m_Project
        End Get
    End Property

    Public Sub New(ByVal platform As IPPlatform, ByVal programInstanceId As Integer, ByVal synchronizingObject As ISynchronizeInvoke)
        MyBase.New(platform, synchronizingObject)

        Me.m_ProgramInstanceId = programInstanceId
        m_DebugRefreshTime = ConfigurationTools.GetSection(Of IPDebuggerConfigurationSection)().DebuggerTimeInterval

        ' Build timer with device read file timeout
        m_ReadFileTimer = New Timers.Timer With {
            .Interval = CDbl(m_DebugRefreshTime * 1000),
            .AutoReset = False,
            .Enabled = False}

    End Sub

    Protected Overrides Sub InternalStartDebugging(ByVal project As Project, output As CompilationOutput)
        If Active Then
            StopDebugging()
        End If

        Me.m_Output = CType(output, IPOutput)
        Me.m_Project = project

        'Get connection service
        Me.m_ConnectionService = Me.Platform.Device.GetRoot().GetService(Of IConnectionService)()

        ' Build list of assigned debug points
        Me.m_DebugPoints = New Dictionary(Of Integer, DebugPoint)
        ' Every output debug point must be an IPDebugPoint, and Add throws on two points with the
        ' same instruction address. That address is the key found in the debug file records.
        For Each _dPt As IPDebugPoint In Me.m_Output.DebugPoints.Values
            Me.m_DebugPoints.Add(_dPt.DebugInstruction.Address, _dPt)
        Next

        ' Start the debugging session by setting the GFX Status variable to StartDebug Code. We need to retry few times if fails...
        m_StartDebugFailCount = 0

        If (Not Active) Then
            ' Throws before anything is sent if the program is not running, leaving the session
            ' inactive.
            Call VerifyProgramState()
            ' Sent while still inactive, so it does not start the timer itself; a failure only
            ' logs and the session starts anyway.
            Call SendStartDebugMessage()
            Me.m_Active = True
            Me.m_Paused = False
            Call m_ReadFileTimer.Start()
            Call MyBase.OnDebugSessionStarted(EventArgs.Empty)

            Call RefreshVirtualDebugPoints()
        End If
    End Sub

    Private Sub VerifyProgramState()
        ' Verify the program instance is running
        Dim _bacnetSrv As IBacnetService = Platform.Device.GetService(Of IBacnetService)()
        Dim _progInstObj As New ObjectIdentifier(ObjectType.Program, m_ProgramInstanceId)

        If _bacnetSrv.ReadObjectProperty(_progInstObj, PropertyIdentifier.ProgramState, GetType(ProgramState)) <> ProgramState.Running Then
            Dim _reason As String = _bacnetSrv.ReadObjectProperty(_progInstObj, PropertyIdentifier.ReasonForHalt, GetType(String))
            Throw New Exception("The program is not running. Reason : " & _reason)
        End If
    End Sub

    Public Overrides Sub StopDebugging()
        If Active Then
            ' Flags are cleared first so a tick already running sees Active False and does not
            ' restart the timer.
            Me.m_Active = False
            Me.m_Paused = False

            Call m_ReadFileTimer.Stop()

            If Me.m_ConnectionService.IsOpen Then
                ' The stop debug command will only be sent if the device still has an established connection.
                ' In any case, the StopDebugging method will be called if the connection is lost during a debug session.

                ' Stop the debugging session by setting the GFX Status variable
                Call SendStopDebugMessage()
            End If

            Call MyBase.OnDebugSessionFinished(EventArgs.Empty)
        End If

    End Sub

    ''' <summary>
    ''' Pause the debugger
    ''' </summary>
    Public Overrides Sub PauseDebugging()
        If Not Active Then Exit Sub

        ' The flag is set first so a tick already running sees Active False and does not
        ' restart the timer or resend the start command.
        Me.m_Paused = True
        ' Stop the debug file read timer
        Call SendStopDebugMessage()
        ' m_Active stays True, so ResumeDebugging can continue the same session.
        Call m_ReadFileTimer.Stop()
    End Sub

    ''' <summary>
    ''' Resume the debugger execution
    ''' </summary>
    Public Overrides Sub ResumeDebugging()
        If Not Paused Then Exit Sub

        'Set Debug status to RUN mode 
        Call SendStartDebugMessage()

        ' Restart watchdog timer
        Call m_ReadFileTimer.Start()
        Me.m_Paused = False
        Me.m_Active = True
    End Sub

    Protected Overrides Function CreateVirtualDebugPoint(block As Block, output As IOutputPort) As DebugPoint
        Return New IPDebugPoint(block, output, Nothing, True)
    End Function

    Private Function GetDebugPoint(address As Integer) As IPDebugPoint
        If Me.m_DebugPoints.ContainsKey(address) Then
            Return CType(Me.m_DebugPoints(address), IPDebugPoint)
        Else
            Return Nothing
        End If
    End Function

    Private Sub SendStartDebugMessage()
        ' The timer is held while sending and restarted only if the session is still active
        ' afterwards.
        Call m_ReadFileTimer.Stop()

        Try
            ' Send debug start command
            Call Me.Platform.Device.GetService(Of IGfxService)().StartDebug(DebugRefreshTime)
            Me.m_StartDebugFailCount = 0
            ' Remember when the last keep-alive was sent
            Me.m_LastKeepAliveSentTime = Date.Now()
        Catch ex As Exception
            Me.m_StartDebugFailCount += 1

            ' After the fourth consecutive failure StopDebugging clears Active, so the timer is
            ' not restarted below.
            If Me.m_StartDebugFailCount >= StartDebugRetryCount Then
                ' We have executed it many times without success...
                Call StopDebugging()
                Call m_Logger.Error("Too many failures when sending the Debug command to the device. Debugging has been aborted.", ex)
            Else
                Call m_Logger.Error("Unable to send the Debug command to the device.", ex)
            End If
        End Try

        If Active Then
            Call m_ReadFileTimer.Start()
        End If
    End Sub

    Private Sub SendStopDebugMessage()
        Try
            ' Stop the debugging session by setting the GFX Status variable
            Call Me.Platform.Device.GetService(Of IGfxService)().StopDebug()
        Catch ex As Exception
            ' Failures are only logged; stopping and pausing go ahead regardless.
            Call m_Logger.Log(LogLevel.Error, "Unable to send the Stop Debug command to the device.", ex)
        End Try
    End Sub

    Private Sub m_KeepAliveTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles m_ReadFileTimer.Elapsed
        If Not Me.m_ConnectionService.IsOpen Then

            ' The connection has been lost when not receiving a Debug message, stop the Debugger.
            Call StopDebugging()

        Else

            ' *** Status file read
            Call ReadDebugFile()

            ' Send keep alive every keepAliveUpdateInterval seconds
            If Active AndAlso Date.Now.Subtract(Me.m_LastKeepAliveSentTime).TotalSeconds > KeepAliveUpdateInterval Then
                ' This path restarts the timer itself. The test is strictly greater than 10 s, so
                ' at a 1 s refresh the start message goes out about every eleventh tick.
                Call SendStartDebugMessage()
            ElseIf Active Then
                ' Restart timer
                Call m_ReadFileTimer.Start()
            End If
        End If
    End Sub

    Private Sub ReadDebugFile()
        Dim _componentPath As String

        ' Format file path
        Dim _args As New Dictionary(Of DeviceFileComponentFormatParameter, String) From {
            {DeviceFileComponentFormatParameter.InstanceId, m_ProgramInstanceId}
        }
        ' The DebugData component's path template gets the program instance id substituted.
        _componentPath = DeviceFileComponent.FormatParameters(CType(Platform.DeviceTemplate.GetComponent("DebugData"), DeviceFileComponent).FilePath, _args)

        Try
            ' Read debugging status file
            Dim _content() As Byte = Platform.Device.GetService(Of IFileService).ReadFile(_componentPath)

            ' content will be 0 bytes if the program is found to be in a non-running state on the device.
            If _content.Length > 0 Then
                ' Empty content is passed on as is; UpdateDebugPoints then signals the event
                ' without updating any point.
                _content = GetDecompressedData(_content)
            End If

            ' Update status
            Call UpdateDebugPoints(_content)

        Catch ex As Exception
            ' Read, decompress and parse errors are only logged; the tick still restarts the
            ' timer.
            Call m_Logger.Log(LogLevel.Warn, "Error occured while reading the device debug file.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only the first entry of the archive is used; an empty archive gives an empty array.
    ''' </summary>
    Private Function GetDecompressedData(compressedData As Byte()) As Byte()
        Using _buffer = New MemoryStream(compressedData)
            Dim _streamList = ZipCompressionTools.DecompressStreams(_buffer)
            Dim _debugData() As Byte
            If (_streamList.Count > 0) Then
                _debugData = ZipCompressionTools.ReadStreamContent(_streamList(0).Stream)
            Else
                'Should not happen
                _debugData = {}
            End If

            For Each _stream In _streamList
                _stream.Stream.Dispose()
            Next

            Return _debugData
        End Using
    End Function

    Private Sub UpdateDebugPoints(debugData As Byte())
        Call ManageDebugEventReceived()

        ' Browse by chunk of 8
        For i As Integer = 0 To debugData.Length - 1 Step 8

            ' Records are 8 bytes: a little-endian Int32 address, then a little-endian Single
            ' value. The record at offset 16 has its address in bytes 16-19 and its value in
            ' 20-23. The length is expected to be a multiple of 8.
            Dim _address As Integer = BinaryConverter.ToInt32(debugData, i, Endianness.LittleEndian)
            Dim _debugPt As IPDebugPoint = Me.GetDebugPoint(_address)

            ' Addresses with no debug point are skipped without reading their value.
            If _debugPt IsNot Nothing Then
                ' Convert the bytes from i+4 to i+8 to single
                Dim _debugValue As Single = BinaryConverter.ToSingle(debugData, i + 4, Endianness.LittleEndian)
                Call ManageDebugValueReceived(_debugPt, _debugValue)
            End If
        Next

    End Sub

End Class
End Namespace
