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

    <Fact>
    Public Sub OpeningReadsASavedToolboxProjectAndNoOtherObjects()
        Using folder As New TempFolder(), generator As New Braretix.Gpl.ToolboxBuilder.Generator()
            Dim openToolbox = GetType(Braretix.Gpl.ToolboxBuilder.Generator).GetMethod("OpenToolbox", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Dim toolbox As New Braretix.Gpl.ToolboxBuilder.Model.Component() With {.File = Path.Combine(folder.Path, "PumpTools.tbx")}
            toolbox.AddNewContainer()
            toolbox.Save()
            openToolbox.Invoke(generator, {toolbox.File})

            ' A file another program saved with the same formatter holds other objects than a toolbox project's.
            Dim otherFile = Path.Combine(folder.Path, "Other.tbx")
            Using stream As New FileStream(otherFile, FileMode.Create)
                Dim formatter As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter()
                formatter.Serialize(stream, New System.Collections.ArrayList({"PumpTools"}))
            End Using
            Dim ex = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() openToolbox.Invoke(generator, {otherFile}))
            Assert.IsType(Of System.Runtime.Serialization.SerializationException)(ex.InnerException)
        End Using
    End Sub

End Class
