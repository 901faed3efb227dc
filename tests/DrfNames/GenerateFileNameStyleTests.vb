''' <summary>XmlDrfBuilder (020) generate with -FN:SP: the Xml Drf set files are named by scope and program id.</summary>
Public Class GenerateFileNameStyleTests

    <Fact>
    Public Sub ScopeAndProgramStyleNamesTheFileByItsProgramId()
        Using src As New TempFolder(), dest As New TempFolder()
            ' The source folder holds a single .typ file with scope 3 and programId
            ' 90:00:01:00:00:00:00:00.
            File.WriteAllText(Path.Combine(src.Path, "ACME.typ"), "<TypeFile scope='3' programId='90:00:01:00:00:00:00:00'><NVTs><Type id='1' name='UNVT_level' type='UnsignedShort' size='1' max='100' /></NVTs></TypeFile>")

            Dim run = ProgramRun.Start(ProgramRun.Beside("Braretix.Gpl.XmlDrfBuilder.exe"), "generate", "-dest:" & dest.Path, "-src:" & src.Path, "-FN:SP")

            Assert.Equal(0, run.ExitCode)
            ' The run must exit with 0 and write exactly one file. Its name is the scope, an
            ' underscore, then the program id with its colons dropped.
            Assert.Equal({"3_9000010000000000.xml"}, Directory.GetFiles(dest.Path).Select(Function(f) Path.GetFileName(f)))
        End Using
    End Sub

End Class
