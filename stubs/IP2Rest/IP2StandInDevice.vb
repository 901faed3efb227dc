' Stand-in for an IP2 controller's REST API, which can't be had here: the controller's own identity (what its
' platform service reports) and its sign-in, the folder that holds the files of its GFX service, and its resources:
' what is written to a URI is kept and answered back, GFX's configurations (each key with the URIs it wrote, transient
' or not) are read back with what those URIs hold now, batches run their requests, the program takes the state asked of it, and
' BACnet property reads are answered from the objects kept.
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

    ''' <summary>What each resource URI holds (the URI without /api/rest/vN/ and query).</summary>
    Private ReadOnly m_Resources As New Dictionary(Of String, JToken)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>GFX's configurations: each key with the references GFX wrote under it (url, transient).</summary>
    Private ReadOnly m_Configurations As New Dictionary(Of String, JArray)

    ''' <summary>
    ''' Runs one request on the controller's resources: returns its status and sets what it answers (Nothing: no body).
    ''' </summary>
    Public Function Execute(method As String, uri As String, body As JToken, ByRef answer As JToken) As Net.HttpStatusCode
        Dim path As String = ResourcePath(uri)
        answer = Nothing
        SyncLock m_Resources
            Dim program = Text.RegularExpressions.Regex.Match(path, "^services/gfx/programs/([^/]+)/(stop|run|pause|restart|start-debug|stop-debug|debug-data)$")
            Select Case True
                Case method = "POST" AndAlso path = "services/batch"
                    Dim responses As New JArray()
                    For Each entry As JToken In body("requests")
                        Dim entryAnswer As JToken = Nothing
                        Dim status = Execute(entry.Value(Of String)("method"), entry.Value(Of String)("url"), entry("body"), entryAnswer)
                        Dim response As New JObject(New JProperty("id", entry("id")), New JProperty("status", CInt(status)))
                        If entryAnswer IsNot Nothing Then
                            response.Add("headers", New JObject(New JProperty("Content-Type", "application/json")))
                            response.Add("body", entryAnswer)
                        End If
                        responses.Add(response)
                    Next
                    answer = New JObject(New JProperty("responses", responses))
                Case method = "POST" AndAlso path = "services/gfx/configuration/write"
                    Dim references As New JArray()
                    For Each reference As JToken In body("references")
                        ' a transient reference does not replace what its URI holds (an input's write of its module)
                        If Not (If(reference.Value(Of Boolean?)("transient"), False) AndAlso m_Resources.ContainsKey(ResourcePath(reference.Value(Of String)("url")))) Then Execute("PUT", reference.Value(Of String)("url"), reference("body"), Nothing)
                        references.Add(New JObject(New JProperty("url", reference("url")), New JProperty("transient", If(reference("transient"), False))))
                    Next
                    m_Configurations(body.Value(Of String)("key")) = references
                Case method = "POST" AndAlso path = "services/gfx/configuration/read"
                    Dim configurations As New JObject()
                    For Each key As String In If(body?("keys")?.Values(Of String)(), m_Configurations.Keys.ToList()) ' no keys: all of them
                        If m_Configurations.ContainsKey(key) Then
                            configurations(key) = New JObject(New JProperty("key", key), New JProperty("references", New JArray(
                                m_Configurations(key).Select(AddressOf ReadBack))))
                        End If
                    Next
                    answer = configurations
                Case path = "services/gfx/configuration"
                    ' each configuration key with the URIs written under it
                    answer = New JObject(m_Configurations.Select(Function(c) New JProperty(c.Key, New JArray(c.Value.Select(Function(r) r("url"))))))
                Case path.StartsWith("services/gfx/configuration/delete")
                    Dim key As String = path.Substring("services/gfx/configuration/delete".Length).Trim("/"c)
                    ' what the configuration's own (not transient) references wrote goes with it
                    If m_Configurations.ContainsKey(key) Then m_Configurations(key).Where(Function(r) Not r.Value(Of Boolean)("transient")).ToList().ForEach(Sub(r) m_Resources.Remove(ResourcePath(r.Value(Of String)("url"))))
                    m_Configurations.Remove(key)
                Case method = "POST" AndAlso path = "services/bacnet/local/objects/read-property-multiple"
                    answer = New JObject(New JProperty("results", New JArray(body("property-references").Select(Function(r) ReadProperty(r)))))
                Case program.Success
                    If Not m_Resources.ContainsKey("services/gfx/programs/" & program.Groups(1).Value) Then m_Resources("services/gfx/programs/" & program.Groups(1).Value) = New JObject()
                    Dim resource = m_Resources("services/gfx/programs/" & program.Groups(1).Value)
                    Select Case program.Groups(2).Value
                        Case "stop" : resource("state") = "Stopped"
                        Case "run", "restart" : resource("state") = "Running"
                        Case "pause" : resource("state") = "Paused"
                        Case "debug-data" : answer = New JObject()
                    End Select
                Case method = "PUT" OrElse method = "POST"
                    If path.StartsWith("services/gfx/programs/") Then body("state") = "Stopped" ' loaded, not run yet
                    If path.StartsWith("services/bacnet/local/objects/") AndAlso TypeOf body Is JObject AndAlso TypeOf If(m_Resources.ContainsKey(path), m_Resources(path), Nothing) Is JObject Then
                        ' a BACnet object takes the properties written and keeps the others (a schedule's weekly schedule
                        ' stays when its name is written)
                        Dim kept = CType(m_Resources(path).DeepClone(), JObject)
                        For Each written As JProperty In CType(body, JObject).Properties()
                            kept(written.Name) = written.Value
                        Next
                        body = kept
                    End If
                    m_Resources(path) = body
                    answer = body
                Case method = "GET" AndAlso m_Resources.ContainsKey(path)
                    answer = m_Resources(path)
                Case method = "GET" AndAlso m_Resources.Keys.Any(Function(k) IsChild(path, k))
                    ' a collection: each resource kept right under it, by its identifier
                    answer = New JObject(m_Resources.Where(Function(r) IsChild(path, r.Key)).Select(Function(r) New JProperty(System.Uri.UnescapeDataString(r.Key.Substring(path.Length + 1)), r.Value)))
                Case method = "DELETE" AndAlso m_Resources.ContainsKey(path)
                    m_Resources.Remove(path)
                Case Else
                    Return Net.HttpStatusCode.NotFound
            End Select
        End SyncLock
        Return Net.HttpStatusCode.OK
    End Function

    ''' <summary>
    ''' One BACnet property read ({type, instance, property}), answered ASN-encoded (base64) from the object kept under
    ''' services/bacnet/local/objects/ with that object-identifier, as a device would: a kept property by its JSON name, the
    ''' present value from the default value, a priority array of nulls, no reliability fault, no status flag set, in service.
    ''' </summary>
    Private Function ReadProperty(reference As JToken) As JObject
        Dim result = CType(reference.DeepClone(), JObject)
        Dim type As String = reference.Value(Of String)("type")
        Dim kept As JToken = m_Resources.Where(Function(r) r.Key.StartsWith("services/bacnet/local/objects/") AndAlso r.Value?("object-identifier") IsNot Nothing AndAlso
                                                   String.Equals(r.Value("object-identifier").Value(Of String)("object-type"), type, StringComparison.OrdinalIgnoreCase) AndAlso
                                                   r.Value("object-identifier").Value(Of Integer)("object-instance") = reference.Value(Of Integer)("instance")).Select(Function(r) r.Value).FirstOrDefault()
        Dim name As String = Text.RegularExpressions.Regex.Replace(reference.Value(Of String)("property"), "(?<=.)([A-Z])", "-$1").ToLowerInvariant()
        Dim value As Byte() = Nothing
        If kept IsNot Nothing Then
            Dim stored As JToken = If(kept(name), If(name = "present-value", kept("default-value"), Nothing))
            Select Case True
                Case name = "present-value" AndAlso type.StartsWith("Binary")
                    value = Tagged(9, {CByte(If(stored IsNot Nothing AndAlso stored.Type <> JTokenType.Null AndAlso CBool(stored), 1, 0))})
                Case name = "present-value" AndAlso type.StartsWith("MultiState")
                    value = Tagged(2, {CByte(If(stored Is Nothing OrElse stored.Type = JTokenType.Null, 1, CInt(stored)))})
                Case name = "present-value"
                    value = Tagged(4, BitConverter.GetBytes(If(stored Is Nothing OrElse stored.Type = JTokenType.Null, 0.0F, CSng(stored))).Reverse().ToArray())
                Case name = "priority-array"
                    value = New Byte(15) {} ' sixteen nulls
                Case name = "reliability" OrElse name = "event-state" OrElse name = "units" AndAlso stored IsNot Nothing
                    value = Tagged(9, {CByte(If(stored Is Nothing, 0, CInt(stored)))})
                Case name = "status-flags"
                    value = Tagged(8, {4, 0}) ' four flags, none set
                Case name = "out-of-service"
                    value = {&H10}
                Case stored Is Nothing
                Case stored.Type = JTokenType.String
                    value = Tagged(7, {CByte(0)}.Concat(Text.Encoding.UTF8.GetBytes(CStr(stored))).ToArray())
                Case stored.Type = JTokenType.Boolean
                    value = {CByte(&H10 Or If(CBool(stored), 1, 0))}
                Case stored.Type = JTokenType.Integer
                    value = Tagged(2, BitConverter.GetBytes(CUInt(stored)).Reverse().SkipWhile(Function(b) b = 0).DefaultIfEmpty(CByte(0)).ToArray())
                Case stored.Type = JTokenType.Float
                    value = Tagged(4, BitConverter.GetBytes(CSng(stored)).Reverse().ToArray())
            End Select
        End If
        If value Is Nothing Then
            result("error") = 1
            result("error-class") = If(kept Is Nothing, "Object", "Property")
            result("error-code") = If(kept Is Nothing, "UnknownObject", "UnknownProperty")
        Else
            result("value") = Convert.ToBase64String(value)
        End If
        Return result
    End Function

    ''' <summary>A BACnet application-tagged value: tag number and length, then the data.</summary>
    Private Shared Function Tagged(tag As Integer, data As Byte()) As Byte()
        If data.Length < 5 Then Return {CByte(tag << 4 Or data.Length)}.Concat(data).ToArray()
        Return {CByte(tag << 4 Or 5), CByte(data.Length)}.Concat(data).ToArray()
    End Function

    ''' <summary>True when the resource kept at uri is an element of the collection at path (one more segment).</summary>
    Private Shared Function IsChild(path As String, uri As String) As Boolean
        Return uri.StartsWith(path & "/", StringComparison.OrdinalIgnoreCase) AndAlso uri.IndexOf("/"c, path.Length + 1) < 0
    End Function

    ''' <summary>
    ''' A reference of a configuration as read back: its url, transient when GFX wrote it so, and what its URI holds now.
    ''' </summary>
    Private Function ReadBack(reference As JToken) As JObject
        Dim answer As New JObject(New JProperty("url", reference("url")))
        If reference.Value(Of Boolean)("transient") Then answer.Add("transient", True)
        Dim path As String = ResourcePath(reference.Value(Of String)("url"))
        answer.Add("body", If(m_Resources.ContainsKey(path), m_Resources(path), New JObject()))
        Return answer
    End Function

    ''' <summary>A request's URI as the resources are kept: no /api/rest/vN/ before it, no query after it.</summary>
    Private Shared Function ResourcePath(uri As String) As String
        Dim path As String = uri.Split("?"c)(0).Trim("/"c)
        Return Text.RegularExpressions.Regex.Replace(path, "^(api/rest/)?v[0-9]+/", "")
    End Function

    ''' <summary>
    ''' True when the request's HTTP basic credentials are this controller's.
    ''' </summary>
    Public Function IsSignedIn(authorization As String) As Boolean
        Return authorization = "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(UserName & ":" & Password))
    End Function

End Class
