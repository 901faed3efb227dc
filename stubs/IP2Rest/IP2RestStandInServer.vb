' Stand-in for an IP2 controller's REST API, which can't be had here: answers on http://127.0.0.1:port/api/rest
' what GFX asks when it connects (019 ObjectServerCreator, 009's REST v2 services, 034's IP2Platform and RestGfxService):
' the API versions (open to all), then, with the controller's HTTP basic credentials only (401 otherwise), the v1 sign-in
' (info), the v2 platform service (whole, by $select, or one field), the installed packages (none) and the GFX service's
' files read from and written to the files folder, and a file posted to a resource (kept and read back); every other request
' goes to the controller's resources (IP2StandInDevice.Execute).
Imports System.Net
Imports Newtonsoft.Json.Linq

Public Class IP2RestStandInServer

    Private Const RootPath As String = "/api/rest"

    Private ReadOnly m_Device As IP2StandInDevice
    Private ReadOnly m_Listener As New HttpListener()
    ''' <summary>Files posted to the controller's resources (a SmartVue common's store), by path, answered back to a GET.</summary>
    Private ReadOnly m_Stores As New Dictionary(Of String, Byte())

    Public Sub New(device As IP2StandInDevice, port As Integer)
        m_Device = device
        m_Listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
        m_Listener.Start()
    End Sub

    ''' <summary>
    ''' Answers the requests one after another until the process ends.
    ''' </summary>
    Public Sub Run()
        Do
            Dim context As HttpListenerContext = m_Listener.GetContext()
            Try
                Answer(context.Request, context.Response)
            Catch ex As Exception
                Console.Error.WriteLine(ex)
                Try
                    context.Response.StatusCode = HttpStatusCode.InternalServerError
                Catch closed As ObjectDisposedException ' already answered (HttpListener refused the request itself)
                End Try
            End Try
            Try
                context.Response.Close()
            Catch closed As ObjectDisposedException
            End Try
        Loop
    End Sub

    Private Sub Answer(request As HttpListenerRequest, response As HttpListenerResponse)
        Dim path As String = request.Url.AbsolutePath.TrimEnd("/"c)
        Console.WriteLine("{0} {1}", request.HttpMethod, request.Url.PathAndQuery)
        If Not path.StartsWith(RootPath, StringComparison.OrdinalIgnoreCase) Then
            response.StatusCode = HttpStatusCode.NotFound
            Return
        End If
        path = path.Substring(RootPath.Length).Trim("/"c)

        If path.Length = 0 AndAlso request.HttpMethod = "GET" Then
            WriteJson(response, New JObject(New JProperty("Versions", New JArray(1, 2))))
            Return
        End If
        If Not m_Device.IsSignedIn(request.Headers("Authorization")) Then
            response.StatusCode = HttpStatusCode.Unauthorized
            Return
        End If

        Dim platform As JObject = m_Device.GetPlatform()
        Select Case True
            Case request.HttpMethod = "POST" AndAlso path.StartsWith("v2/services/gfx/files/")
                WriteFile(request, IO.Path.Combine(m_Device.FilesFolder, path.Substring("v2/services/gfx/files/".Length).TrimStart("/"c).Replace("//", "/")))
            Case request.HttpMethod = "POST" AndAlso If(request.ContentType, "").StartsWith("multipart/form-data")
                m_Stores(path) = ReadFormFile(request)
            Case request.HttpMethod <> "GET"
                Answer(request, response, path)
            Case m_Stores.ContainsKey(path)
                response.ContentType = "application/octet-stream"
                response.OutputStream.Write(m_Stores(path), 0, m_Stores(path).Length)
            Case path = "v1/info"
                response.StatusCode = HttpStatusCode.NoContent ' signed in
            Case path = "v2/services/platform"
                Dim selected As String = request.QueryString("$select")
                If selected IsNot Nothing Then
                    For Each name As String In platform.Properties().Select(Function(p) p.Name).Except(selected.Split(","c)).ToList()
                        platform.Remove(name)
                    Next
                End If
                WriteJson(response, platform)
            Case path.StartsWith("v2/services/platform/") AndAlso platform(path.Substring("v2/services/platform/".Length)) IsNot Nothing
                WriteJson(response, New JObject(New JProperty("$value", platform(path.Substring("v2/services/platform/".Length)))))
            Case path = "v2/services/packages"
                WriteJson(response, New JObject(New JProperty("packages", New JObject())))
            Case path.StartsWith("v2/services/gfx/files/")
                Dim file As String = IO.Path.Combine(m_Device.FilesFolder, path.Substring("v2/services/gfx/files/".Length).TrimStart("/"c).Replace("//", "/"))
                If IO.File.Exists(file) Then
                    Dim data As Byte() = IO.File.ReadAllBytes(file)
                    response.ContentType = "application/octet-stream"
                    response.OutputStream.Write(data, 0, data.Length)
                Else
                    response.StatusCode = HttpStatusCode.NotFound
                End If
            Case Else
                Answer(request, response, path)
        End Select
    End Sub

    ''' <summary>A file GFX uploads (multipart form, one part): its bytes are written to the file, folders made as needed.</summary>
    Private Shared Sub WriteFile(request As HttpListenerRequest, file As String)
        Dim data As Byte() = ReadFormFile(request)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        IO.File.WriteAllBytes(file, data)
    End Sub

    ''' <summary>The bytes of the one file part of a posted multipart form.</summary>
    Private Shared Function ReadFormFile(request As HttpListenerRequest) As Byte()
        Dim latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591) ' one char a byte
        Dim body As String
        Using reader As New IO.StreamReader(request.InputStream, latin1)
            body = reader.ReadToEnd()
        End Using
        Dim boundary As String = "--" & request.ContentType.Substring(request.ContentType.IndexOf("boundary=") + "boundary=".Length).Trim(""""c)
        Dim start As Integer = body.IndexOf(vbCrLf & vbCrLf, body.IndexOf(boundary)) + 4
        Return latin1.GetBytes(body.Substring(start, body.IndexOf(vbCrLf & boundary, start) - start))
    End Function

    ''' <summary>A request on the controller's resources: its JSON body in, the status and JSON answer out.</summary>
    Private Sub Answer(request As HttpListenerRequest, response As HttpListenerResponse, path As String)
        Dim body As JToken = Nothing
        Using reader As New IO.StreamReader(request.InputStream)
            Dim text As String = reader.ReadToEnd()
            If text.Trim().Length > 0 Then body = JToken.Parse(text)
        End Using
        Dim answer As JToken = Nothing
        response.StatusCode = m_Device.Execute(request.HttpMethod, path, body, answer)
        If answer IsNot Nothing Then WriteJson(response, answer)
    End Sub

    Private Shared Sub WriteJson(response As HttpListenerResponse, value As JToken)
        Dim data As Byte() = Text.Encoding.UTF8.GetBytes(value.ToString(Newtonsoft.Json.Formatting.None))
        response.ContentType = "application/json"
        response.OutputStream.Write(data, 0, data.Length)
    End Sub

End Class
