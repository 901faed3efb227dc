' Checks two rules of the IP2 model: how a reported package version string becomes a four-part
' Version, and which job statuses count as running.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2

''' <summary>IP2 (034): package versions a controller reports, and a job's running flag from its status.</summary>
Public Class IP2DeviceAndJobTests

    <Fact>
    Public Sub SemanticPackageVersionsTakeBuildAndRevisionFromTheirMetadata()
        Assert.Equal(New Version(2, 1, 7, 3), IP2DeviceRequirementManager.ParseDevicePackageVersion("2.1.0-beta+7.3"))
        Assert.Equal(New Version(2, 1, 5, 0), IP2DeviceRequirementManager.ParseDevicePackageVersion("2.1.5-rc"))
        Assert.Equal(New Version(3, 4, 5, 6), IP2DeviceRequirementManager.ParseDevicePackageVersion("3.4.5.6"))
        ' Text that does not parse as a version gives DefaultPackageVersion rather than an
        ' exception.
        Assert.Equal(IP2DeviceRequirementManager.DefaultPackageVersion, IP2DeviceRequirementManager.ParseDevicePackageVersion("not a version"))
    End Sub

    <Fact>
    Public Sub AJobRunsUntilItsStatusSaysItEnded()
        Dim job As New IP2JobState()

        ' Waiting and Idle count as running; among these four statuses, only Completed and
        ' Canceled end the job.
        job.Status.Value = IP2JobStatus.Waiting
        Assert.True(job.Running.Value)
        job.Status.Value = IP2JobStatus.Completed
        Assert.False(job.Running.Value)
        job.Status.Value = IP2JobStatus.Idle
        Assert.True(job.Running.Value)
        job.Status.Value = IP2JobStatus.Canceled
        Assert.False(job.Running.Value)
    End Sub

End Class
