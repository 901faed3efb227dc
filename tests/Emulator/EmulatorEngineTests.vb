' Checks that EngineController.OverrideNetworkValue reads the value in the request body
' independently of the thread's culture. OverrideEngine implements IEngineService and records only
' the value passed to OverrideNetworkValue, so the test can see what the controller parsed. The
' controller receives a request containing <Value>1.5</Value>, and the call runs under de-DE,
' whose decimal separator is a comma. The original culture is restored in Finally.
Imports System.Globalization
Imports System.Net.Http
Imports System.Threading
Imports Braretix.Emulator.Device.Model.Services.Engine
Imports Braretix.Emulator.Device.Rest.Controllers.Engine

''' <summary>The device emulator's engine routes (016 EngineController), called as the REST host calls them.</summary>
Public Class EmulatorEngineTests

    ''' <summary>An engine that keeps the network value override it is given.</summary>
    Private Class OverrideEngine
        Implements IEngineService
        ''' <summary>
        ''' Holds the last overridden value; the index is not kept.
        ''' </summary>
        Public Overridden As Single
        Public Sub OverrideNetworkValue(index As Integer, value As Single) Implements IEngineService.OverrideNetworkValue
            Overridden = value
        End Sub
        Public Sub StartDebugger() Implements IEngineService.StartDebugger
        End Sub
        Public Sub StopDebugger() Implements IEngineService.StopDebugger
        End Sub
        Public Function GetResourceList() As IEnumerable(Of IResourceInfo) Implements IEngineService.GetResourceList
            Return Nothing
        End Function
        Public Sub ResetPersistency() Implements IEngineService.ResetPersistency
        End Sub
        Public Sub ResetPersistency(index As Integer) Implements IEngineService.ResetPersistency
        End Sub
        Public Function IsConfigManagerBusy() As Boolean Implements IEngineService.IsConfigManagerBusy
            Return False
        End Function
        Public Function ReadResourceMultiple(references As IEnumerable(Of ResourcePropertyReference)) As IEnumerable(Of ResourcePropertyReference) Implements IEngineService.ReadResourceMultiple
            Return Nothing
        End Function
        Public Sub SetTimer(index As Integer, value As Integer) Implements IEngineService.SetTimer
        End Sub
        Public Sub SetInternalTimer(index As Integer, value As Integer) Implements IEngineService.SetInternalTimer
        End Sub
    End Class

    <Fact>
    Public Sub ADottedOverrideValueIsTakenAsSentOnAHostWithACommaDecimalCulture()
        Dim engine As New OverrideEngine()
        ' The body goes on Request.Content; only the index 3 is passed to the route method.
        Dim controller As New EngineController(engine) With {.Request = New HttpRequestMessage() With {.Content = New StringContent("<Value>1.5</Value>")}}
        Dim culture = Thread.CurrentThread.CurrentCulture
        ' Under de-DE, a culture-dependent parse of "1.5" would not yield 1.5.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            controller.OverrideNetworkValue(3)
        Finally
            ' Restoring the culture in Finally keeps de-DE from leaking to later code on this
            ' thread, even if the call throws.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' 1.5 is exactly representable as a Single, so exact equality is a sound check here.
        Assert.Equal(1.5F, engine.Overridden)
    End Sub

End Class
