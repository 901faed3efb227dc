' Checks three separate parts of synchronization: how the unit-system request is built, how
' RemoveCompleted trims the change list, and how the hardware output JSON reader maps the output
' mode to DuoUseTriac.
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests

''' <summary>IP2 synchronization (034): the project's unit system written to the controller, the change list trimmed of finished changes, and a hardware output's output mode read back from it.</summary>
Public Class IP2SynchronizationTests

    <Fact>
    Public Sub TheProjectUnitSystemIsPostedAsJsonToTheSystemUnitsService()
        ' The factory turns the creation info into a concrete request. DirectCast fails unless
        ' that request is a GenericJsonBodyPostRequest.
        Dim metric = DirectCast(GenericRequestFactory.CreateRequest(IP2MeasurementSystemSynchronizer.CreateMeasurementSystemWriteRequestCreationInfo(MeasurementSystem.Metric)), GenericJsonBodyPostRequest)
        Dim us = DirectCast(GenericRequestFactory.CreateRequest(IP2MeasurementSystemSynchronizer.CreateMeasurementSystemWriteRequestCreationInfo(MeasurementSystem.US)), GenericJsonBodyPostRequest)

        Assert.Equal("services/platform/miscellaneous/system-units", metric.ResourcePath)
        ' Metric is sent as "Si" and US as "Us", each wrapped in a $value object.
        Assert.Equal("{""$value"": ""Si""}", metric.BodyJson)
        Assert.Equal("{""$value"": ""Us""}", us.BodyJson)
    End Sub

    <Fact>
    Public Sub RemoveCompletedKeepsOnlyTheChangesStillToRun()
        Dim pending As New ChangeSynchronizationInfo(Nothing, ChangeSynchronizationAction.Write)
        Dim succeeded As New ChangeSynchronizationInfo(Nothing, ChangeSynchronizationAction.Write)
        Dim failed As New ChangeSynchronizationInfo(Nothing, ChangeSynchronizationAction.Write)
        succeeded.SetState(ChangeSynchronizationState.Succeeded)
        failed.SetState(ChangeSynchronizationState.Failed)
        ' Only pending keeps its initial state. The other two are set to Succeeded and Failed.
        Dim changes As New ChangeSynchronizationInfoCollection() From {pending, succeeded, failed}

        ' Both Succeeded and Failed count as completed, so only pending is left.
        changes.RemoveCompleted()

        Assert.Equal({pending}, changes.ToArray())
    End Sub

    <Fact>
    Public Sub AHardwareOutputReadsItsOutputModeFromTheController()
        Dim output As New Braretix.Gpl.Model.Configuration.IP2.IP2BacnetHardwareOutputResource(0)
        Dim readers As New Braretix.Shared.ObjectRead.ObjectReaderResolver()
        readers.RegisterObjectReader(output.GetType(), GetType(IP2HardwareOutputResourceHardwareIOJsonReader))

        ' "Duo12Vdc" gives False and "Duo24Vac" gives True. Reading into the same output twice
        ' shows the reader sets the flag in both directions.
        Braretix.Shared.Properties.ObjectJsonHelper.ReadFromJToken(output, Newtonsoft.Json.Linq.JObject.Parse("{""default-value"": 0, ""output-mode"": ""Duo12Vdc""}"), readers)
        Assert.False(output.DuoUseTriac.Value)

        Braretix.Shared.Properties.ObjectJsonHelper.ReadFromJToken(output, Newtonsoft.Json.Linq.JObject.Parse("{""default-value"": 0, ""output-mode"": ""Duo24Vac""}"), readers)
        Assert.True(output.DuoUseTriac.Value)
    End Sub

End Class
