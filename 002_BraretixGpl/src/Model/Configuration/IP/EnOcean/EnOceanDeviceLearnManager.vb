' Runs the EnOcean device learn process as a background task against a device's REST service.
' StartLearnMode launches LearnWorker, which posts a start-learn request, polls the resulting job
' once a second until it stops running, and reads the first learned device into DeviceId,
' EquipmentProfile and RSSI. When the task ends, its continuation starts a new run unless the run
' was canceled, a non-default device id was read, or an error message was stored. In those cases
' it raises LearnedDataReceived instead, through the synchronization object when one was given.
' StopLearnMode only cancels; one lock guards the cancellation source and the restart decision.
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports NLog
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Model.Configuration.IP.EnOcean
    ''' <summary>
    ''' Manages EnOcean learning process.
    ''' </summary>
    Public Class EnOceanDeviceLearnManager
        Inherits BacnetIPJobManager
        Implements IEnOceanDeviceLearnManager
#Region "Shared declarations"

#End Region

#Region "Private constructors and destructors"

#End Region

#Region "Public constructors and destructors"

        ''' <summary>
        ''' Passes Nothing as the synchronization object, so LearnedDataReceived is raised on the
        ''' thread that runs the task continuation.
        ''' </summary>
        Public Sub New(ByVal device As IDevice, ByVal learnParameters As EnOceanDeviceStartLearnRequestParameters)
            Me.New(device, Nothing, learnParameters)
        End Sub

        ''' <summary>
        ''' The parameters are stored as given and serialized as the body of every start-learn
        ''' request.
        ''' </summary>
        Public Sub New(ByVal device As IDevice,
                       ByVal synchronizationObject As System.ComponentModel.ISynchronizeInvoke,
                       ByVal learnParameters As EnOceanDeviceStartLearnRequestParameters)
            MyBase.New(device)
            m_SynchronizationObject = synchronizationObject
            m_StartLearnParameters = learnParameters
        End Sub

#End Region

#Region "Public properties"
        ''' <summary>
        ''' Raised once learning stops because of a cancel, a learned device or a stored error.
        ''' Handlers tell these apart through DeviceId and ErrorMessage.
        ''' </summary>
        Public Event LearnedDataReceived As IEnOceanDeviceLearnManager.LearnedDataReceivedEventHandler Implements IEnOceanDeviceLearnManager.LearnedDataReceived

        ''' <summary>
        ''' Holds DefaultDeviceId until a learned device is read; any other value ends the learn
        ''' loop.
        ''' </summary>
        Public Property DeviceId As String Implements IEnOceanDeviceLearnManager.DeviceId
            Get
                Return m_DeviceId
            End Get
            Protected Set(value As String)
                m_DeviceId = value
            End Set
        End Property

        ''' <summary>
        ''' Set from the learned device's type and stays 0 until a device is read.
        ''' </summary>
        Public Property EquipmentProfile As Integer Implements IEnOceanDeviceLearnManager.EquipmentProfile
            Get
                Return m_EquipmentProfile
            End Get
            Protected Set(value As Integer)
                m_EquipmentProfile = value
            End Set
        End Property

        Public Property RSSI As Short Implements IEnOceanDeviceLearnManager.RSSI
            Get
                Return m_RSSI
            End Get
            Protected Set(value As Short)
                m_RSSI = value
            End Set
        End Property

        ''' <summary>
        ''' Empty means no error, and any other value stops the automatic restart. Nothing in this
        ''' class clears it, so once it is set, later runs on this instance stop after one pass.
        ''' </summary>
        Public Property ErrorMessage As String
            Get
                Return m_ErrorMessage
            End Get
            Protected Set(value As String)
                m_ErrorMessage = value
            End Set
        End Property
#End Region

#Region "Public events"

#End Region

#Region "Public methods"

#End Region

#Region "Enocean Lea"
        ''' <summary>
        ''' Both relative REST paths request XML, and the learned-devices path also asks for all
        ''' nested data to be expanded.
        ''' </summary>
        Private ReadOnly Property StartLearnRestPath As String = "protocols/enocean/devices/start-learn?encode=xml"
        Private Const LearnedDevicesRestPath = "protocols/enocean/devices?encode=xml&$expand=*"
        ''' <summary>
        ''' The loop reads this id as "nothing learned yet" and keeps learning while m_DeviceId
        ''' still equals it.
        ''' </summary>
        Private ReadOnly DefaultDeviceId As String = "00000000"
        Private m_SynchronizationObject As System.ComponentModel.ISynchronizeInvoke
        ''' <summary>
        ''' This is non-Nothing only while a learn run is active. StartLearnMode, its continuation
        ''' and StopLearnMode all read or change it under m_LearnLock.
        ''' </summary>
        Private m_LearnProcessCancellationTokenSource As Threading.CancellationTokenSource
        Private ReadOnly m_LearnLock As New Object
        Private m_DeviceId As String = DefaultDeviceId
        Private m_EquipmentProfile As Integer = 0
        ''' <summary>
        ''' This is the RSSI reported until a device has been read.
        ''' </summary>
        Private m_RSSI As Short = -255
        Private m_ErrorMessage As String = String.Empty
        Private m_StartLearnParameters As EnOceanDeviceStartLearnRequestParameters
        Private Property Logger As NLog.Logger = NLog.LogManager.GetLogger(NameOf(EnOceanDeviceLearnManager))

        Public Sub StartLearnMode() Implements IEnOceanDeviceLearnManager.StartLearnMode
            Logger.Debug("StartLearnMode (start)")
            Try
                SyncLock m_LearnLock
                    ' A call made while a run is active does nothing, so at most one worker runs
                    ' at a time.
                    If m_LearnProcessCancellationTokenSource Is Nothing Then
                        m_LearnProcessCancellationTokenSource = New Threading.CancellationTokenSource
                        ' Task.Run gets the same token, so a cancel made before the task starts
                        ' skips LearnWorker. ContinueWith has no options, so the continuation runs
                        ' whether the task succeeds, faults or is canceled.
                        Threading.Tasks.Task.Run(Sub() LearnWorker(m_LearnProcessCancellationTokenSource.Token),
                                                    m_LearnProcessCancellationTokenSource.Token) _
                            .ContinueWith(Sub()
                                              Logger.Debug("StartLearnMode (done)")
                                              Dim keepLearning As Boolean
                                              SyncLock m_LearnLock
                                                  ' The cancel state is read before the source is
                                                  ' disposed, since the token cannot be queried safely
                                                  ' afterwards.
                                                  Dim token = m_LearnProcessCancellationTokenSource.Token
                                                  Dim wasCanceled = token.IsCancellationRequested

                                                  m_LearnProcessCancellationTokenSource.Dispose()
                                                  ' Clearing the field lets the restart below create a
                                                  ' fresh source. The lock keeps StopLearnMode waiting until then.
                                                  m_LearnProcessCancellationTokenSource = Nothing

                                                  ' For example, a run that is not canceled, still has
                                                  ' m_DeviceId equal to DefaultDeviceId and has no
                                                  ' stored error has learned nothing. keepLearning is
                                                  ' then True, and a new run starts. A learned device,
                                                  ' an error or a cancel makes it False.
                                                  keepLearning = Not wasCanceled AndAlso String.Equals(DefaultDeviceId, m_DeviceId) AndAlso String.IsNullOrEmpty(m_ErrorMessage)
                                                  ' StartLearnMode takes m_LearnLock again on the same
                                                  ' thread, which SyncLock allows, and sees the field
                                                  ' cleared above.
                                                  If keepLearning Then
                                                      'keep learning
                                                      StartLearnMode()
                                                  End If
                                              End SyncLock

                                              ' The event is raised outside the lock. A
                                              ' synchronous Invoke onto another thread then cannot
                                              ' wait on a thread that is itself blocked on
                                              ' m_LearnLock.
                                              If Not keepLearning Then
                                                  Dim action As Action = Sub()
                                                                             Logger.Trace("Raising LearnedDataReceived")
                                                                             RaiseEvent LearnedDataReceived(Me, EventArgs.Empty)
                                                                         End Sub

                                                  ' ISynchronizeInvoke.Invoke runs the handler
                                                  ' synchronously on the synchronization object's
                                                  ' thread.
                                                  If m_SynchronizationObject IsNot Nothing Then
                                                      m_SynchronizationObject.Invoke(action, Nothing)
                                                  Else
                                                      action()
                                                  End If
                                              End If

                                          End Sub)
                    End If
                End SyncLock
            Catch ex As Exception
                ' Only failures while setting up the task reach here; errors inside the worker are
                ' handled in LearnWorker.
                ErrorManager.LogError(ex,
                                  "Unable to send the start Learn command to the device. The error was: ")

            End Try
        End Sub

        ''' <summary>
        ''' Runs the three learn steps in order and checks for cancellation before each one.
        ''' Failures other than a cancel are stored in m_ErrorMessage instead of being thrown, which
        ''' tells the continuation to stop restarting.
        ''' </summary>
        Private Sub LearnWorker(cancellationToken As Threading.CancellationToken)
            Dim startLearnResponse As New EnOceanStartDeviceLearnResponse
            Try
                cancellationToken.ThrowIfCancellationRequested()
                startLearnResponse.JobId.Value = StartLearnDevice()

                cancellationToken.ThrowIfCancellationRequested()
                WaitForLearnToFinish(startLearnResponse.JobId.Value, cancellationToken)


                cancellationToken.ThrowIfCancellationRequested()
                ReadLearnedDevice()
            Catch tce As OperationCanceledException
                Logger.Trace($"LearnWorker (canceled).")
                ' On a cancel, the device job is asked to stop. A new OperationCanceledException
                ' is then thrown, and the continuation still runs and sees the token canceled.
                If Not TryStopJob(startLearnResponse.JobId.Value) Then
                    Logger.Debug("Failed to stop learn process")
                End If
                Throw New OperationCanceledException($"Learn process canceled.")
            Catch bre As RestRequestException

                ' A 404 means the device has no learn endpoint, so the stored message points to
                ' the firmware version.
                If bre.Response.StatusCode = System.Net.HttpStatusCode.NotFound Then
                    Dim errorMsg = "Not supported, check firmware version."
                    Logger.Debug(errorMsg, bre)
                    m_ErrorMessage = errorMsg
                Else
                    ' A 409 carries a job error body whose Details become the message. Any other
                    ' status code stores the exception message, which ends the learn loop.
                    If bre.Response.StatusCode = System.Net.HttpStatusCode.Conflict Then
                        Dim errorResponse = New BacnetIPJobErrorResponse
                        ObjectXmlHelper.ReadFromXml(errorResponse, bre.Response.Content)
                        Logger.Debug(errorResponse.Details.Value, bre)
                        m_ErrorMessage = errorResponse.Details.Value
                    Else
                        Logger.Debug(bre.Message, bre)
                        m_ErrorMessage = bre.Message
                    End If
                End If
            Catch ex As Exception
                ' The message is logged and stored in m_ErrorMessage, which ends the learn loop. A
                ' NullReferenceException's text is omitted from the log line.
                Dim errorMsg = $"Unknown error learning device{If(TypeOf ex Is NullReferenceException, String.Empty, ": " & ex.Message)}"
                Logger.Debug(errorMsg, ex)
                m_ErrorMessage = errorMsg
            End Try
        End Sub

        ''' <summary>
        ''' Posts the start-learn request and returns the id of the job it starts.
        ''' </summary>
        Protected Overridable Function StartLearnDevice() As String
            Dim startLearnResponse As New EnOceanStartDeviceLearnResponse
            Dim postRequest As New GenericXmlBodyPostRequest
            postRequest.ApiVersions = {1UI}
            postRequest.ResourcePath = StartLearnRestPath
            postRequest.BodyXml = ObjectXmlHelper.WriteToXml(m_StartLearnParameters)

            ' Errors from SendRequest propagate to LearnWorker, which turns RestRequestException
            ' status codes into error messages.
            Dim response = Device.GetService(Of IRestCommunicationService)().SendRequest(postRequest)

            ObjectXmlHelper.ReadFromXml(startLearnResponse, response.Content)
            Return startLearnResponse.JobId.Value
        End Function

        ''' <summary>
        ''' Reads the job state once, then again every 1000 ms while Running is True. The delay is
        ''' given the token, so a cancel ends the wait at once with an OperationCanceledException.
        ''' </summary>
        Private Sub WaitForLearnToFinish(jobId As String, cancellationToken As Threading.CancellationToken)
            Logger.Trace($"WaitForLearnToFinish (start).")
            Try
                Dim jobStatus = GetJobState(jobId)
                cancellationToken.ThrowIfCancellationRequested()

                While jobStatus.Running.Value
                    Logger.Trace($"WaitForLearnToFinish (waiting).")
                    Threading.Tasks.Task.Delay(1000, cancellationToken).GetAwaiter().GetResult()
                    jobStatus = GetJobState(jobId)
                End While
            Finally
                Logger.Trace($"WaitForLearnToFinish (done).")
            End Try
        End Sub

        ''' <summary>
        ''' Loads the learned-devices XML and reads only the first Device node. Its id, type and
        ''' RSSI are copied into the fields that the loop and the properties read.
        ''' </summary>
        Protected Overridable Sub ReadLearnedDevice()
            Try
                Dim doc = New NameResolutionXmlDocument With {.NameResolver = New XmlTypeNameResolver(System.Reflection.Assembly.GetExecutingAssembly())}

                Dim getRequest = Device.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(LearnedDevicesRestPath, 1UI)
                doc.LoadXml(getRequest.Content)
                Dim deviceXmlNode = doc.SelectNodes("//Device").Item(0)
                Dim learnedDeviceInfo = New EnOceanDeviceLearnInfo
                ObjectXmlHelper.ReadFromXmlNode(learnedDeviceInfo, deviceXmlNode)

                ' Validation runs before any field is assigned, so a failure here leaves the id,
                ' profile and RSSI unchanged.
                learnedDeviceInfo.ValidateProperties()
                m_DeviceId = learnedDeviceInfo.DeviceId.Value
                m_EquipmentProfile = learnedDeviceInfo.GetDeviceType
                m_RSSI = learnedDeviceInfo.RSSI.Value
            Catch ex As ArgumentException
                Logger.Debug(NameOf(ReadLearnedDevice), ex)
            Catch ex As Exception
                ' Any other failure is stored, which stops the loop and reports the message to
                ' event handlers.
                m_ErrorMessage = ex.Message
                Logger.Debug(NameOf(ReadLearnedDevice), ex)
            End Try
        End Sub
        ''' <summary>
        ''' Only requests cancellation; cleanup and the LearnedDataReceived event happen in the
        ''' continuation. Holding the lock keeps the cancel from reaching a source that is being
        ''' disposed.
        ''' </summary>
        Public Sub StopLearnMode() Implements IEnOceanDeviceLearnManager.StopLearnMode
            SyncLock m_LearnLock
                If m_LearnProcessCancellationTokenSource IsNot Nothing Then
                    m_LearnProcessCancellationTokenSource.Cancel()
                End If
            End SyncLock
        End Sub
#End Region

    End Class

End Namespace
