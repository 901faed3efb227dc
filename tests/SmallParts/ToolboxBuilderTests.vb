''' <summary>The Toolbox Builder program (024).</summary>
Public Class ToolboxBuilderTests

    <Fact>
    Public Sub ProgramStartsWithTheGeneratorWindow()
        Dim info As New ProcessStartInfo("mono", """" & ProgramRun.Beside("RALNEZO.Gpl.ToolboxBuilder.exe") & """")
        info.UseShellExecute = False
        info.RedirectStandardError = True
        Using p = Process.Start(info)
            Dim err = p.StandardError.ReadToEndAsync()
            ' A start that fails (no main form, a form resource missing) ends the process at once.
            Dim exited = p.WaitForExit(8000)
            If Not exited Then p.Kill()
            Assert.False(exited, err.Result)
        End Using
    End Sub

End Class
