' Stand-in for an IP2 controller's REST API, which can't be had here: the controller's own identity (what its
' platform service reports) and its sign-in, and the folder that holds the files of its GFX service.
Imports Newtonsoft.Json.Linq

Public Class IP2StandInDevice

    Public Property UserName As String = "admin"
    Public Property Password As String = "admin"
    ''' <summary>The model id GFX picks the device template (and so the platform) by.</summary>
    Public Property ModelId As String = "IP2Controller"
    Public Property FilesFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Files")

    ''' <summary>The host id: one per controller, fixed for this one's life.</summary>
    Public ReadOnly Property HostId As String = Guid.NewGuid().ToString("N")

    ''' <summary>
    ''' The platform service's resource: the model, the host id and the network settings (its host name, made from
    ''' the host id, so that each controller has its own).
    ''' </summary>
    Public Function GetPlatform() As JObject
        Return New JObject(
            New JProperty("model-name", "IP2 Controller"),
            New JProperty("model-id", ModelId),
            New JProperty("host-id", HostId),
            New JProperty("network", New JObject(New JProperty("hostname", "ip2-" & HostId.Substring(0, 6)), New JProperty("interfaces", New JObject()))))
    End Function

    ''' <summary>
    ''' True when the request's HTTP basic credentials are this controller's.
    ''' </summary>
    Public Function IsSignedIn(authorization As String) As Boolean
        Return authorization = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(UserName & ":" & Password))
    End Function

End Class
