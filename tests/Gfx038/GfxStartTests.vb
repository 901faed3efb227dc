''' <summary>The GFX program (038) as its users start it: Startup.GplApplicationRuntimeManager.Main under Mono.</summary>
Public Class GfxStartTests

    <Fact>
    Public Sub MainWindowStartsAndStaysOpen()
        Dim info As New ProcessStartInfo("mono", """" & ProgramRun.Beside("RALNEZO.Gpl.UI.exe") & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using gfx = Process.Start(info)
            ' A failed start ends the process (an unhandled error or a refused start); the main window's loop keeps it running.
            Dim ended As Boolean = gfx.WaitForExit(20000)
            If Not ended Then gfx.Kill()
            Assert.False(ended, "the program ended at start with exit code " & If(ended, gfx.ExitCode.ToString(), ""))
        End Using
    End Sub

End Class
