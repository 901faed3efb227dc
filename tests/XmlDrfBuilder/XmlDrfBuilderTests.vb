''' <summary>The XmlDrfBuilder console program (020): its commands and exit codes.</summary>
Public Class XmlDrfBuilderTests

    Private ReadOnly m_Exe As String = ProgramRun.Beside("Braretix.Gpl.XmlDrfBuilder.exe")

    <Fact>
    Public Sub ListOfAnEmptyDestinationSucceeds()
        Using folder As New TempFolder()
            Dim run = ProgramRun.Start(m_Exe, "list", "-dest:" & folder.Path)
            Assert.Equal(0, run.ExitCode)
            Assert.Contains("Xml Drf sets", run.Output)
        End Using
    End Sub

    <Fact>
    Public Sub BadArgumentsExitWithOne()
        Dim run = ProgramRun.Start(m_Exe, "bogus")
        Assert.Equal(1, run.ExitCode)
        Assert.Contains("unknown command", run.Output)

        run = ProgramRun.Start(m_Exe, "generate", "-dest:" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        Assert.Equal(1, run.ExitCode)
    End Sub
End Class
