Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.ApiVersion
Imports Braretix.Network.Data.Rest.Services

Partial Public NotInheritable Class ObjectServerCreator

    ''' <summary>
    ''' Opens a device's REST API at "serverendpoint" (over HTTPS when "secureconnection" is True)
    ''' and gives the device the services of the highest API version both sides support. The
    ''' device is its own object server.
    ''' </summary>
    Public Shared Function CreateAndOpenRestObjectServer(settings As Dictionary(Of String, String)) As ConnectionContext
        Dim device As New DynamicDevice()
        Dim communicationService As New RestCommunicationService(device)
        device.AddService(communicationService)
        communicationService.Open(GetSetting(settings, "username"), GetSetting(settings, "password"), GetEndPoint(GetSetting(settings, "serverendpoint")), GetBoolean(settings, "secureconnection"))

        Dim apiVersion As UInteger = RestApiVersionHelper.GetRemotelySupportedApiVersions(communicationService).Where(Function(version) version <= 2UI).DefaultIfEmpty(1UI).Max()
        RestServiceCreatorFactory.GetCreator(apiVersion).CreateServices(communicationService, device)

        Return New ConnectionContext(device, Nothing, device)
    End Function

End Class
