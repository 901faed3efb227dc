Imports System.Net
Imports System.Threading
Imports Braretix.Network.Data.Rest.Authentication
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports RestSharp

''' <summary>Requests of part 009 (REST client) sent by RestSharp to an HTTP listener on 127.0.0.1.</summary>
Public Class RestRequestTests
    Implements IDisposable

    ''' <summary>What the listener saw of one request.</summary>
    Private Class SeenRequest
        Public Method As String
        Public Path As String
        Public ContentType As String
        Public Body As String
        ''' <summary>
        ''' The request's own header collection, kept by reference and read after the response has
        ''' been closed.
        ''' </summary>
        Public Headers As Specialized.NameValueCollection
    End Class

    Private ReadOnly m_Listener As New HttpListener()
    Private ReadOnly m_Seen As New List(Of SeenRequest)
    Private ReadOnly m_BaseUrl As String
    ''' <summary>
    ''' By default every request gets an empty 200; tests needing other behaviour replace this
    ''' before sending.
    ''' </summary>
    Private m_Answer As Action(Of HttpListenerRequest, HttpListenerResponse) = Sub(q, r) r.StatusCode = 200

    Public Sub New()
        Dim port = FreePort()
        ' Resources are relative to /api/rest/, so a request for "info" arrives at the path
        ' /api/rest/info.
        m_BaseUrl = "http://127.0.0.1:" & port & "/api/rest/"
        m_Listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        ' The localhost prefix lets the redirect test send the client to a different host name
        ' that the same listener still serves.
        m_Listener.Prefixes.Add("http://localhost:" & port & "/")
        m_Listener.Start()
        ' A background thread does not keep the test process alive if the listener never stops.
        Dim t As New Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Serve()
        ' GetContext throws once Dispose closes the listener, and the Catch returns, ending the
        ' thread.
        While m_Listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = m_Listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim seen As New SeenRequest With {.Method = ctx.Request.HttpMethod, .Path = ctx.Request.Url.AbsolutePath,
                .ContentType = ctx.Request.ContentType, .Headers = ctx.Request.Headers}
            Using reader As New StreamReader(ctx.Request.InputStream)
                seen.Body = reader.ReadToEnd()
            End Using
            ' Locked against the test thread. The tests read m_Seen after a synchronous Execute
            ' has returned, by which time the entry was added, since adding happens before the
            ' answer is sent.
            SyncLock m_Seen
                m_Seen.Add(seen)
            End SyncLock
            m_Answer(ctx.Request, ctx.Response)
            ' Sends the response even when the answer set only a status code.
            ctx.Response.Close()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Close()
    End Sub

    Private Function NewClient() As RestClient
        ' Cookie storage is required for the session cookie set by the sign-in to be sent on later
        ' requests.
        Return New RestClient(m_BaseUrl) With {.CookieContainer = New CookieContainer()}
    End Function

    <Fact>
    Public Sub GenericPostsCarryRouteVerbBodyHeadersAndVersionAndOtherMethodsAreRefused()
        ' POST, API version 2 and the route "services/items", which arrives under /api/rest/.
        Dim info As New GenericRequestCreationInfo(Method.POST, 2, "services/items")
        info.Body = New SimpleBodyCreationInfo("{""name"":""a""}", BodyType.JsonString)
        info.Headers.Add("X-Trace", "t1")

        ' Two steps: the creation info becomes a generic request, and that becomes the RestSharp
        ' request that is sent.
        Dim request = RestRequestFactory.CreateRequest(GenericRequestFactory.CreateRequest(info))
        Dim response = NewClient().Execute(request)

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' The requested version travels on the request object as its ApiVersions list.
        Assert.Equal({2UI}, DirectCast(request, RestRequestWithVersions).ApiVersions)
        Dim seen = m_Seen.Single()
        Assert.Equal("POST", seen.Method)
        Assert.Equal("/api/rest/services/items", seen.Path)
        Assert.StartsWith("application/json", seen.ContentType)
        Assert.Equal("{""name"":""a""}", seen.Body)
        Assert.Equal("t1", seen.Headers("X-Trace"))

        info = New GenericRequestCreationInfo(Method.POST, 2, "files")
        ' One part carries the form field name, the file name, the raw bytes and the part's
        ' content type; the listener sees all of these in the multipart body.
        info.Body = New MultiPartBodyCreationInfo({New BodyPartCreationInfo("path", "conf.json", Text.Encoding.UTF8.GetBytes("PAYLOAD"), "application/json")})

        NewClient().Execute(RestRequestFactory.CreateRequest(GenericRequestFactory.CreateRequest(info)))

        seen = m_Seen.Last()
        Assert.StartsWith("multipart/form-data", seen.ContentType)
        Assert.Contains("name=""path""", seen.Body)
        Assert.Contains("filename=""conf.json""", seen.Body)
        Assert.Contains("PAYLOAD", seen.Body)
        ' Only POST builds here; PUT throws at creation, before anything is sent.
        Assert.Throws(Of InvalidOperationException)(Function() GenericRequestFactory.CreateRequest(New GenericRequestCreationInfo(Method.PUT, 2, "x")))
    End Sub

    <Fact>
    Public Sub AuthenticatorsSignInOnceThenTheCookieCarriesTheRequests()
        ' Any request bearing the session cookie gets 200. A request to any path but the challenge
        ' that carries exactly this Authorization value gets the cookie. Everything else gets 401.
        m_Answer = Sub(q, r)
                       If q.Cookies("session") IsNot Nothing Then
                           r.StatusCode = 200
                       ElseIf q.Url.AbsolutePath <> "/api/rest/challenge" AndAlso q.Headers("Authorization") = "Basic dTpw" Then
                           r.AppendCookie(New Cookie("session", "s1", "/"))
                           r.StatusCode = 200
                       Else
                           r.StatusCode = 401
                       End If
                   End Sub
        Dim client = NewClient()
        client.Authenticator = New HttpBasicWithCookieAuthenticator("Basic dTpw")

        Assert.Equal(HttpStatusCode.OK, client.Execute(RestRequestFactory.CreateRequest(New InformationRequest())).StatusCode)
        Assert.Equal(HttpStatusCode.OK, client.Execute(RestRequestFactory.CreateRequest(New InformationRequest())).StatusCode)
        Assert.Equal({"/api/rest/info", "/api/rest/info"}, m_Seen.Select(Function(x) x.Path))
        ' The first request carries the credentials and receives the cookie; the second carries
        ' the cookie only.
        Assert.Equal({"Basic dTpw", Nothing}, m_Seen.Select(Function(x) x.Headers("Authorization")))

        m_Seen.Clear()
        client = NewClient()
        client.Authenticator = New HttpBasicWithChallengeAndCookieAuthenticator("Basic dTpw")

        Assert.Equal(HttpStatusCode.OK, client.Execute(RestRequestFactory.CreateRequest(New InformationRequest())).StatusCode)
        ' Traced through the answer: the challenge gets 401 because its path is excluded,
        ' /auth/signin without credentials gets 401, the same path with them gets the cookie, and
        ' info then passes with the cookie alone.
        Assert.Equal({"/api/rest/challenge", "/auth/signin", "/auth/signin", "/api/rest/info"}, m_Seen.Select(Function(x) x.Path))
        Assert.Equal({Nothing, Nothing, "Basic dTpw", Nothing}, m_Seen.Select(Function(x) x.Headers("Authorization")))
    End Sub

    <Fact>
    Public Sub SignInAskingForBearerGetsTheCredentialsByPost()
        ' Info or any request with an Authorization header gets 200; the rest get 401 with a
        ' Bearer challenge.
        m_Answer = Sub(q, r)
                       If q.Url.AbsolutePath = "/api/rest/info" OrElse q.Headers("Authorization") IsNot Nothing Then
                           r.StatusCode = 200
                       Else
                           r.AddHeader("WWW-Authenticate", "Bearer realm=""device""")
                           r.StatusCode = 401
                       End If
                   End Sub
        Dim client = NewClient()
        client.Authenticator = New HttpBasicWithChallengeAndCookieAuthenticator("Basic dTpw")

        client.Execute(RestRequestFactory.CreateRequest(New InformationRequest()))

        ' After the Bearer challenge, the credentials are sent in a POST to /auth/signin, which is
        ' entry 2.
        Assert.Equal({"GET /api/rest/challenge", "GET /auth/signin", "POST /auth/signin", "GET /api/rest/info"}, m_Seen.Select(Function(x) x.Method & " " & x.Path))
        Assert.Equal("Basic dTpw", m_Seen(2).Headers("Authorization"))
    End Sub

    <Fact>
    Public Sub ConfigurationPropertyReadCarriesTheFromDeviceFlag()
        Dim read As New Braretix.Network.Data.Rest.Requests.V1.Lon.RestReadConfigurationPropertyValueRequest() With {.MemoryOffset = 12, .FromDevice = True}

        ' The memory offset goes into the path; the flag is written as Boolean text, followed by
        ' the fixed encode=bin.
        Assert.Equal("configuration-properties/12/value?from-device=True&encode=bin", RestRequestFactory.CreateRequest(read).Resource)
    End Sub

    <Fact>
    Public Sub PlainTextAnswerIsConvertedToTheAskedType()
        m_Answer = Sub(q, r)
                       r.ContentType = "text/plain"
                       Dim bytes = Text.Encoding.UTF8.GetBytes("42")
                       r.OutputStream.Write(bytes, 0, bytes.Length)
                   End Sub
        Dim client = NewClient()
        ' Without a handler for text/plain, the answer "42" would not be deserialized into the
        ' Integer asked for below.
        client.AddHandler("text/plain", New PlainTextDeserializer())

        Dim response = client.Execute(Of Integer)(RestRequestFactory.CreateRequest(New GenericGetRequest() With {.ResourcePath = "count"}))

        Assert.Equal(42, response.Data)
        Assert.Equal("GET", m_Seen.Single().Method)
    End Sub

    <Fact>
    Public Sub ChallengeRedirectedToAnotherHostOverHttpNeverGetsTheCredentials()
        m_Answer = Sub(q, r)
                       If q.Url.AbsolutePath = "/api/rest/challenge" Then
                           ' The challenge is redirected over plain HTTP to the localhost name on
                           ' the same listener, where login answers 401.
                           r.Redirect(m_BaseUrl.Replace("127.0.0.1", "localhost") & "login")
                       ElseIf q.Url.AbsolutePath = "/api/rest/login" Then
                           r.StatusCode = 401
                       Else
                           r.StatusCode = 200
                       End If
                   End Sub
        Dim client = NewClient()
        client.Authenticator = New HttpBasicWithChallengeAndCookieAuthenticator("Basic dTpw")

        client.Execute(RestRequestFactory.CreateRequest(New InformationRequest()))

        Assert.Equal({"/api/rest/challenge", "/api/rest/login", "/api/rest/info"}, m_Seen.Select(Function(x) x.Path))
        ' The client follows the redirect to login and then requests info, yet none of the three
        ' requests carries an Authorization header.
        Assert.All(m_Seen, Sub(x) Assert.Null(x.Headers("Authorization")))
    End Sub
End Class
