Imports Braretix.Gpl.UI.Startup
Imports Braretix.Network.Data
Imports Braretix.Plugin

''' <summary>GFX (038): a server connected in place of another closes the one it replaces.</summary>
Public Class GfxServerReplacedTests

    <Fact>
    Public Sub ConnectingToAnotherServerClosesTheReplacedOne()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port, "LonStandIn.xml")
        Try
            GfxLonBuildTests.WithGfxOn("Controller2", ShortStackPidLoopTests.LonWorksAX(port),
                Sub(app, main, dialogs)
                    Dim replaced = app.ObjectServer
                    app.ConnectToDevice(Nothing, False, False, False) ' as File › Connect To Server does before its dialog
                    Using handler As New LnsConnectionHandler() ' the dialog's LNS server type, network StandInNetwork
                        CType(handler, IDirectConnectionHandler).Initialize()
                        handler.Controls.Find("cbNetwork", True).Single().Text = "StandInNetwork"
                        Dim server = CType(handler, IDirectConnectionHandler).Connect(GplApplicationRuntimeManager.Instance)
                        Try
                            Assert.Same(server, app.ObjectServer)
                            Assert.True(server.IsOpen)
                            Assert.False(replaced.IsOpen) ' else its reader reports the lost connection through the closed window at exit
                        Finally
                            CType(server, IEventSynchronizable).Synchronizer = Nothing ' as GFX's stop does before it closes the server
                            server.CloseConnection()
                        End Try
                    End Using
                End Sub)
        Finally
            standIn.Kill()
        End Try
    End Sub

End Class
