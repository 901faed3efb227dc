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

        ' The destination is a fresh 32-hex-digit folder name under the temp path, and no -src is
        ' given; the test expects generate to fail here with exit code 1.
        run = ProgramRun.Start(m_Exe, "generate", "-dest:" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        Assert.Equal(1, run.ExitCode)
    End Sub
    <Fact>
    Public Sub ResourceFolderIsListedAndGenerated()
        Using src As New TempFolder(), dest As New TempFolder()
            ' The scope-0 file defines SNVT_switch with type id 95, which the ACME file's output
            ' node points to through refTypeIndex='95'.
            File.WriteAllText(Path.Combine(src.Path, "STANDARD.typ"), "<TypeFile scope='0' programId='00:00:00:00:00:00:00:00'><NVTs><Type id='95' name='SNVT_switch' type='Struct' size='2' field='2'><Nodes>" &
                "<Node name='value' type='UnsignedShort' size='1' max='100' scaleA='5' scaleB='-1' /><Node name='state' type='SignedShort' size='1' offset='1' min='-1' max='1' /></Nodes></Type></NVTs></TypeFile>")
            File.WriteAllText(Path.Combine(src.Path, "ACME.typ"), "<TypeFile scope='3' programId='90:00:01:00:00:00:00:00'><NVTs><Type id='1' name='UNVT_mode' type='Struct' size='3' field='2'><Nodes>" &
                "<Node name='mode' type='Enumeration' size='1' enumScope='3' enumIndex='1' max='1' /><Node name='output' type='Reference' size='2' offset='1' refTypeIndex='95' /></Nodes></Type></NVTs>" &
                "<CPTs><Type id='2' name='UCPT_delay' type='UnsignedLong' size='2' max='6553.5' scaleA='1' scaleB='-1' /></CPTs>" &
                "<Enums><Enum name='acme_mode_t' id='1'><Members><Member name='MODE_OFF'>0</Member><Member name='MODE_ON'>1</Member></Members></Enum></Enums></TypeFile>")

            Dim run = ProgramRun.Start(m_Exe, "list", "-src:" & src.Path)
            Assert.Equal(0, run.ExitCode)
            ' The set name comes from the file name ACME, scope 3 is printed as Manufacturer, and
            ' the colon-separated programId 90:00:01:00:00:00:00:00 is listed as the 16 hex digits
            ' 9000010000000000.
            Assert.Contains("Name=ACME" & Environment.NewLine & "Scope=3 (Manufacturer)" & Environment.NewLine & "ProgramId=9000010000000000", run.Output)

            run = ProgramRun.Start(m_Exe, "generate", "-dest:" & dest.Path, "-src:" & src.Path)
            Assert.Equal(0, run.ExitCode)
            Dim drfSet = XDocument.Load(Path.Combine(dest.Path, "ACME.xml")).Root
            ' The Reference node must resolve across files: refTypeIndex 95 in ACME.typ becomes
            ' fullTypeName SNVT_switch from STANDARD.typ.
            Assert.Equal("SNVT_switch", drfSet.Descendants("Node").Single(Function(n) n.@name = "output").@fullTypeName)
            ' The CPT's max must be written as the text 6553.5 from the source.
            Assert.Equal("6553.5", drfSet.Descendants("Type").Single(Function(t) t.@name = "UCPT_delay").@max)
            ' The enum members must appear in source order.
            Assert.Equal({"MODE_OFF", "MODE_ON"}, drfSet.Descendants("Member").Select(Function(m) m.@name))
            ' Only ACME.xml is expected; the test asserts that generate writes no STANDARD.xml for
            ' the scope-0 file.
            Assert.False(File.Exists(Path.Combine(dest.Path, "STANDARD.xml")))
        End Using
    End Sub
End Class
