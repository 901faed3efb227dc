''' <summary>The Lexicon Conversion Tool (027) as its users start it: its wizard is the main form.</summary>
Public Class LexiconToolStartTests

    <Fact>
    Public Sub WizardOpensAndStaysOpen()
        Dim info As New ProcessStartInfo("mono", """" & ProgramRun.Beside("RALNEZO.Gpl.Lexicon.Tool.exe") & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using tool = Process.Start(info)
            ' An error while the wizard loads its pages ends the program; the open wizard keeps it running.
            Dim ended As Boolean = tool.WaitForExit(15000)
            If Not ended Then tool.Kill()
            Assert.False(ended, "the tool ended at start with exit code " & If(ended, tool.ExitCode.ToString(), ""))
        End Using
    End Sub

End Class
