' Runs change detection for one IP2 timer against a controller whose REST link answers the
' configuration read from a JObject. A device template is merged first, so the CD17 model has its
' configuration and timer endpoints. The device then gets an information service and the REST
' link, and only then does a project on the IP2 platform create the timer. Detection is requested
' twice on the same global manager: first while the controller holds exactly what the project
' writes, then after one value in that JSON is edited. The second result is also checked in the
' manager's own results.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Services.Virtuals
Imports Newtonsoft.Json.Linq
Imports RestSharp

''' <summary>IP2 change detection (034): a project timer against the configuration its controller reports.</summary>
Public Class IP2ChangeDetectionTests

    ''' <summary>The controller's REST link, answering the GFX configuration read with what it holds.</summary>
    Private Class ControllerRest
        Implements IRestCommunicationService
        ''' <summary>
        ''' Keyed by resource Id, each entry is the JSON the controller reports for that resource,
        ''' and the whole object goes back as one response body.
        ''' </summary>
        Public Configurations As New JObject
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
            ' Any request other than the configuration read fails the test here, so detection must
            ' use only this path.
            Assert.Equal("services/gfx/configuration/read", DirectCast(request, Braretix.Network.Data.Rest.Requests.GenericPostRequest).ResourcePath)
            ' The body is built from the current contents on each call, so edits to Configurations
            ' between detections are seen by the next read.
            Return New RestResponse With {.Content = Configurations.ToString(), .StatusCode = Net.HttpStatusCode.OK}
        End Function
        Public Function SendRequest(Of T As New)(request As Object) As IRestResponse(Of T) Implements IRestCommunicationService.SendRequest
            ' The typed and GET requests throw NotSupportedException, so only the untyped read
            ' above can return data.
            Throw New NotSupportedException()
        End Function
        Public Function SendGetRequest(Of T As New)(path As String) As IRestResponse(Of T) Implements IRestCommunicationService.SendGetRequest
            Throw New NotSupportedException()
        End Function
        Public Function SendGetRequest(Of T As New)(path As String, version As UInteger) As IRestResponse(Of T) Implements IRestCommunicationService.SendGetRequest
            Throw New NotSupportedException()
        End Function
    End Class

    <Fact>
    Public Sub ATimerChangedOnTheControllerIsDetectedAndAnUnchangedOneIsNot()
        ' The merge registers the CD17 model and its configuration and timer endpoints before the
        ' information service below names a device of that model.
        IP2DeviceTemplateManager.Instance.MergeWith("<DeviceTemplates><DeviceTemplate modelType='CD17' modelName='CD17'><Components>" &
            "<Configuration><Read method='POST' uri='services/gfx/configuration/read'/><Write method='POST' uri='services/gfx/configuration/write'/></Configuration>" &
            "<Timer maximum='4'><Write method='PUT' uri='services/timers/1' encoding='EncodeObjectInJson'/></Timer></Components></DeviceTemplate></DeviceTemplates>")
        Dim device As New DynamicDevice()
        ' The REST link's Owner is set to the same device it is then added to.
        Dim rest As New ControllerRest With {.Owner = device}
        device.AddService(New VirtualDeviceInformationService(device, "IP2", "1", "CD17", "CD17", New Version(1, 0)))
        device.AddService(rest)
        Dim project As New Project()
        project.SetDevicePlatform(New IP2Platform(device, Nothing))
        ' CreateNextResource creates the next timer; the cast to IIP2Resource gives access to Id
        ' and ProvideWriteRequests.
        Dim timer = DirectCast(project.ResourceManager.CreateNextResource(GetType(IP2TimerResource)), IIP2Resource)

        ' The controller holds what the project would write: nothing to synchronize.
        Dim written = TryCast(timer.ProvideWriteRequests()(0).Data.Body, Braretix.Network.Data.Rest.Requests.SimpleBodyCreationInfo).Data
        rest.Configurations(timer.Id) = JObject.Parse(written)
        Dim manager = IP2ChangeDetectionManager.GetOrCreateGlobalInstance(project)
        Dim same = manager.RequestDetection()
        ' WaitForCompletion is needed before Error and Results are read.
        same.WaitForCompletion()
        Assert.Null(same.Error)
        ' There is one result for the one timer, and its Null Change means no difference was
        ' found.
        Assert.Null(Assert.Single(same.Results).Change)

        ' One value changed on the controller: a change, with its detail.
        rest.Configurations(timer.Id)("references")(0)("body")("direction") = "Down"
        Dim changed = manager.RequestDetection()
        changed.WaitForCompletion()
        Dim detail = Assert.Single(Assert.Single(changed.Results).Change.Details)
        ' The detail carries both sides: the project's Up against the controller's Down.
        Assert.Equal({"Up", "Down"}, {detail.ProjectValue, detail.DeviceValue})
        ' The manager takes the results when the item's Done state reaches it, just after the wait ends.
        Threading.SpinWait.SpinUntil(Function() manager.DetectionResults.Count > 0, 5000)
        ' Assert.Same shows that the manager holds the same detail object as the request's result.
        Assert.Same(detail, Assert.Single(manager.DetectionResults).Change.Details.Single())
    End Sub

End Class
