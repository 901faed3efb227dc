Imports Braretix.Shared.Runtime

''' <summary>GFX instances tell the device each one holds through InstanceInformation (012): only running instances count.</summary>
Public Class InstanceInformationTests

    <Fact>
    Public Sub AFolderLeftUnderTheIdOfALaterProcessIsNoRunningInstance()
        Dim instances As String = Path.Combine(Path.GetTempPath(), ApplicationInformation.ApplicationName & ".Instances")
        Using other As Process = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
            Dim folder As String = Path.Combine(instances, other.Id.ToString())
            Try
                Directory.CreateDirectory(folder)
                File.WriteAllText(Path.Combine(folder, "startTime"), other.StartTime.Ticks.ToString())
                Assert.Contains(other.Id, InstanceInformation.Instance.GetListOfApplicationInstancesProcessIds())
                ' The folder a former process of the same id left (another start time) is not that process's.
                File.WriteAllText(Path.Combine(folder, "startTime"), (other.StartTime.Ticks - 1).ToString())
                Assert.DoesNotContain(other.Id, InstanceInformation.Instance.GetListOfApplicationInstancesProcessIds())
            Finally
                other.Kill()
                Directory.Delete(folder, True)
            End Try
        End Using
    End Sub

End Class
