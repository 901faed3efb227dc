Imports System.Net

''' <summary>The device emulator's REST host (016) started through its own Startup on 127.0.0.1.</summary>
Public Class EmulatorRestHostTests

    ''' <summary>Starts the REST host as RestServer does (WebApp.Start of its Startup class).</summary>
    Private Shared Function StartHost(baseAddress As String) As IDisposable
        Dim startup = Type.GetType("Braretix.Emulator.Device.Rest.Configuration.Startup, RALNEZO.Emulator.Device.Rest", True)
        Dim start = GetType(Microsoft.Owin.Hosting.WebApp).GetMethods().Single(Function(m) m.Name = "Start" AndAlso m.IsGenericMethodDefinition AndAlso m.GetParameters()(0).ParameterType Is GetType(String)).MakeGenericMethod(startup)
        Return DirectCast(start.Invoke(Nothing, New Object() {baseAddress}), IDisposable)
    End Function

    <Fact>
    Public Sub RestHostAnswersApiRestWithItsVersions()
        Dim baseAddress = "http://127.0.0.1:" & FreePort()
        Using host = StartHost(baseAddress)
            Using client As New WebClient()
                Dim body = client.DownloadString(baseAddress & "/api/rest")
                Assert.Equal("{""versions"":[1]}", body)
                Assert.StartsWith("application/json", client.ResponseHeaders("Content-Type"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RestHostListsNoNLightChannelsAsXml()
        Dim baseAddress = "http://127.0.0.1:" & FreePort()
        Using host = StartHost(baseAddress)
            Using client As New WebClient()
                ' The query GFX's nLight channel list sends (007 NLightChannelInfoCollection)
                Dim body = client.DownloadString(baseAddress & "/api/rest/v1/protocols/nlight/channels?&encode=xml&$expand=*($levels=1)")
                Assert.Contains("<NLightChannels", body)
            End Using
        End Using
    End Sub

End Class
