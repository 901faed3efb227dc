' Controls jobs on an IP device through the device's REST communication service. A job is
' cancelled with a POST to jobs/{id}/cancel, and its state is read with a GET whose XML content is
' loaded into a BacnetIPJobState. The device is fixed at construction, and each call resolves the
' service from it again. StopJob and GetJobState are overridable, and TryStopJob wraps StopJob so
' callers get a Boolean instead of an exception.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data.Rest.Requests
Imports RestSharp

Namespace Configuration.IP

    Public Class BacnetIPJobManager

#Region "Private members"

        Private m_Device As IDevice

#End Region

#Region "Private properties"

        ''' <summary>
        ''' String.Format replaces {0} with the job id, so the id "7" gives "jobs/7/cancel".
        ''' </summary>
        Private ReadOnly Property StopJobRestPath As String = "jobs/{0}/cancel"

        Private ReadOnly Property JobStateRestPath As String = "jobs/{0}?encode=xml"

        Private Property Logger As NLog.Logger = NLog.LogManager.GetLogger("JobManager")

#End Region

#Region "Public properties"
        Public ReadOnly Property Device As IDevice
            Get
                Return m_Device
            End Get
        End Property

#End Region

#Region "Public methods"

        Public Sub New(device As IDevice)
            Me.m_Device = device
        End Sub

#End Region

#Region "Protected methods"

        ''' <summary>
        ''' Any exception from StopJob, including one thrown by an override, is swallowed and
        ''' reported only as False.
        ''' </summary>
        Protected Function TryStopJob(jobId As String) As Boolean
            Try
                StopJob(jobId)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stop the specified job on the device
        ''' </summary>
        ''' <param name="jobId">The id of the job to stop.</param>
        Protected Overridable Sub StopJob(jobId As String)
            Dim requestPost = New GenericPostRequest With _
            {
                .ApiVersions = New UInteger() {1},
                .ResourcePath = [String].Format(StopJobRestPath, jobId)
            }

            m_Device.GetService(Of IRestCommunicationService)().SendRequest(requestPost)
        End Sub

        ''' <summary>
        ''' Retrieve the IP job state.
        ''' </summary>
        ''' <param name="jobId">The id of the Job.</param>
        ''' <returns>The IP job state.</returns>
        Protected Overridable Function GetJobState(jobId As String) As BacnetIPJobState
            Dim jobState = New BacnetIPJobState()

            Try
                Dim jobResponseRest As IRestResponse(Of List(Of String)) = m_Device.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))([String].Format(JobStateRestPath, jobId), 1)

                ObjectXmlHelper.ReadFromXml(jobState, jobResponseRest.Content)
                Logger.Debug([String].Format("GetJobState ID={0}: {1}", jobId, jobState))
            Catch ex As Exception

                ' On any failure the state is reported as finished (progress 100, not running), so
                ' a caller polling it stops waiting instead of seeing an error.
                jobState.Progress.Value = 100
                jobState.Running.Value = False

                Logger.Debug([String].Format("GetJobState ID={0} Exception.", jobId), ex)
            End Try

            Return jobState
        End Function

#End Region
    End Class
End Namespace
