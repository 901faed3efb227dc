' Runs the IP2 EnOcean learn manager against a fake REST service attached to a dynamic device. The
' fake answers every accepted request with job 7 and answers the learned-device GET with a fixed
' id and RSSI; any other versioned GET throws. Learn starts learn mode, waits up to 15 seconds for
' LearnedDataReceived, stops learn mode and returns the manager so the tests can read its
' DeviceId, RSSI and ErrorMessage.
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data.Services
Imports RestSharp

''' <summary>Learning an EnOcean device's id on an IP2 controller (002, 031), as the DeviceId editor's Learn... button runs it.</summary>
Public Class EnOceanLearnTests

    ''' <summary>The controller's REST link: it starts learn job 7, reports the job done and answers the learned device.</summary>
    Private Class ControllerRest
        Implements IRestCommunicationService
        ''' <summary>
        ''' When set, the learn-device request throws a RestRequestException carrying this response.
        ''' When left Nothing, learning goes ahead.
        ''' </summary>
        Public LearnRefusal As IRestResponse
        Public Property Owner As INetworkObject Implements IService.Owner
        Public Property RequestErrorHandler As IRestRequestErrorHandler Implements IRestCommunicationService.RequestErrorHandler
        Public Event ConnectionStateChanged As IConnectionService.ConnectionStateChangedEventHandler Implements IConnectionService.ConnectionStateChanged
        Public ReadOnly Property ConnectionDisplayName As String = "127.0.0.1" Implements IConnectionService.ConnectionDisplayName
        Public ReadOnly Property IsOpen As Boolean = True Implements IConnectionService.IsOpen
        Public ReadOnly Property IsEnabledForCommunication As Boolean = True Implements IConnectionService.IsEnabledForCommunication
        Public Sub CloseConnection() Implements IConnectionService.CloseConnection
        End Sub
        Public Sub NotifyConnectionStateChanged(e As ConnectionStateChangedEventArgs) Implements IRestCommunicationService.NotifyConnectionStateChanged
        End Sub
        Public Function SendRequest(request As Object) As IRestResponse Implements IRestCommunicationService.SendRequest
            ' Only the learn-device POST can be refused. The cast expects every request sent here
            ' to be a GenericPostRequest.
            If DirectCast(request, GenericPostRequest).ResourcePath = "services/enocean/learn-device" AndAlso LearnRefusal IsNot Nothing Then
                Throw New RestRequestException("The controller is busy.", LearnRefusal)
            End If
            ' Every accepted request gets the same job answer with status OK.
            Return New RestResponse With {.Content = "{""job"":""7""}", .StatusCode = Net.HttpStatusCode.OK}
        End Function
        Public Function SendRequest(Of T As New)(request As Object) As IRestResponse(Of T) Implements IRestCommunicationService.SendRequest
            Throw New NotSupportedException()
        End Function
        Public Function SendGetRequest(Of T As New)(path As String) As IRestResponse(Of T) Implements IRestCommunicationService.SendGetRequest
            Throw New NotSupportedException()
        End Function
        Public Function SendGetRequest(Of T As New)(path As String, version As UInteger) As IRestResponse(Of T) Implements IRestCommunicationService.SendGetRequest
            ' Only this path yields device data. The values 0180ABCD and -60 are what
            ' LearnGivesTheDeviceTheControllerLearned expects back.
            If path = "services/enocean/learned-device" Then Return New RestResponse(Of T) With {.Content = "{""device-id"":""0180ABCD"",""rssi"":-60}", .StatusCode = Net.HttpStatusCode.OK}
            ' The job state: a job the controller no longer reports is taken as done.
            Throw New NotSupportedException()
        End Function
    End Class

    ''' <summary>
    ''' Both the service's Owner and the device's service list are set, so the device the manager is
    ''' given carries this REST service.
    ''' </summary>
    Private Shared Function Learn(rest As ControllerRest) As IP2EnOceanDeviceLearnManager
        Dim device As New DynamicDevice()
        rest.Owner = device
        device.AddService(rest)
        Dim manager As New IP2EnOceanDeviceLearnManager(device, New EnOceanDeviceStartLearnRequestParameters())
        Using received As New Threading.ManualResetEventSlim()
            AddHandler manager.LearnedDataReceived, Sub(sender, e) received.Set()
            manager.StartLearnMode()
            ' Wait returns False on timeout. StopLearnMode runs before the assert, so learn mode
            ' is stopped even when the wait fails.
            Dim ended = received.Wait(15000)
            manager.StopLearnMode()
            Assert.True(ended, "the learn did not end")
        End Using
        Return manager
    End Function

    <Fact>
    Public Sub LearnGivesTheDeviceTheControllerLearned()
        Dim manager = Learn(New ControllerRest())

        ' A successful learn leaves ErrorMessage empty, not Nothing.
        Assert.Equal("", manager.ErrorMessage)
        Assert.Equal("0180ABCD", manager.DeviceId)
        Assert.Equal(-60S, manager.RSSI)
    End Sub

    <Fact>
    Public Sub LearnRefusedByTheControllerEndsWithItsError()
        ' Even the refused learn must raise LearnedDataReceived, or Learn's assert fails.
        Dim manager = Learn(New ControllerRest With {.LearnRefusal = New RestResponse With {.StatusCode = Net.HttpStatusCode.ServiceUnavailable}})

        Assert.Equal("The controller is busy.", manager.ErrorMessage)
        ' The exception's message becomes ErrorMessage, and the device id reads as eight zeros.
        Assert.Equal("00000000", manager.DeviceId)
    End Sub

End Class
