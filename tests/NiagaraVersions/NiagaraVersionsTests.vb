' The test class builds a temporary tree with two niagara-* folders, each holding module jars,
' plus one folder without modules. Each jar is a zip whose META-INF/module.xml carries the module
' name and vendorVersion. Each test runs niagaraVersions.exe with a -c command and checks the exit
' code and output. The tests cover folder lookup by major and minor version, install and upgrade
' checks, printing the baja version, and error exits.
Imports System.IO.Compression

''' <summary>The niagaraVersions console program (041) on a Niagara-style folder tree.</summary>
Public Class NiagaraVersionsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own tree, which Dispose
    ''' removes.
    ''' </summary>
    Private ReadOnly m_Tree As New TempFolder()
    Private ReadOnly m_Exe As String = ProgramRun.Beside("niagaraVersions.exe")

    Public Sub New()
        ' The baja version 3.5.40 differs from its folder's 3.5.39, so folder names and module
        ' versions can be told apart in the results.
        AddModule("niagara-3.5.39", "baja", "3.5.40")
        AddModule("niagara-3.5.39", "lonworks", "3.5.38")
        AddModule("niagara-3.6.10", "baja", "3.6.10")
        ' This folder has no modules, so it must never be listed, and baseVersion on it fails.
        Directory.CreateDirectory(Path.Combine(m_Tree.Path, "not-niagara"))
    End Sub

    Private Sub AddModule(folder As String, moduleName As String, version As String)
        Dim modules = Path.Combine(m_Tree.Path, folder, "modules")
        Directory.CreateDirectory(modules)
        Using zip = ZipFile.Open(Path.Combine(modules, moduleName & ".jar"), ZipArchiveMode.Create)
            ' The manifest entry is left empty; only module.xml carries the version.
            zip.CreateEntry("META-INF/MANIFEST.MF")
            Using w As New StreamWriter(zip.CreateEntry("META-INF/module.xml").Open())
                w.Write("<module name=""" & moduleName & """ vendorVersion=""" & version & """/>")
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Tree.Dispose()
    End Sub

    <Fact>
    Public Sub FindListsTheFoldersOfTheSameMajorAndMinor()
        Dim run = ProgramRun.Start(m_Exe, "-c=find", "-b=" & m_Tree.Path, "-v=3.5.1")
        Assert.Equal(0, run.ExitCode)
        ' With -v=3.5.1 only the 3.5 folder matches. Splitting on both LF and CR, with empty parts
        ' dropped, accepts either line ending.
        Assert.Equal({"niagara-3.5.39"}, run.Output.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries))

        run = ProgramRun.Start(m_Exe, "-c=find", "-b=" & m_Tree.Path, "-v=3.5.1", "-a")
        ' -a lists both niagara folders but never not-niagara; sorting makes the comparison
        ' independent of output order.
        Assert.Equal({"niagara-3.5.39", "niagara-3.6.10"}, run.Output.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub IsInstallAnswersOneForANewerCandidateOfTheSameMinor()
        ' lonworks is 3.5.38 in the folder: 3.5.39 is newer in the same minor and gives 1, the
        ' equal 3.5.38 gives 0, and 3.6.1 in another minor gives 0.
        Assert.Equal(1, ProgramRun.Start(m_Exe, "-c=isInstall", "-b=" & m_Tree.Path, "-s=niagara-3.5.39", "-m=lonworks", "-v=3.5.39").ExitCode)
        Assert.Equal(0, ProgramRun.Start(m_Exe, "-c=isInstall", "-b=" & m_Tree.Path, "-s=niagara-3.5.39", "-m=lonworks", "-v=3.5.38").ExitCode)
        Assert.Equal(0, ProgramRun.Start(m_Exe, "-c=isInstall", "-b=" & m_Tree.Path, "-s=niagara-3.5.39", "-m=lonworks", "-v=3.6.1").ExitCode)
    End Sub

    <Fact>
    Public Sub UpgradeVersionAnswersOneForAnyNewerCandidateAndTwoForAMissingJar()
        Dim folder = Path.Combine(m_Tree.Path, "niagara-3.5.39")
        ' upgradeVersion takes the folder itself through -p. 3.6.1 is newer than 3.5.38 and gives
        ' 1 even across minors, the older 3.5.1 gives 0, and the absent bacnet jar gives 2.
        Assert.Equal(1, ProgramRun.Start(m_Exe, "-c=upgradeVersion", "-p=" & folder, "-m=lonworks", "-v=3.6.1").ExitCode)
        Assert.Equal(0, ProgramRun.Start(m_Exe, "-c=upgradeVersion", "-p=" & folder, "-m=lonworks", "-v=3.5.1").ExitCode)
        Assert.Equal(2, ProgramRun.Start(m_Exe, "-c=upgradeVersion", "-p=" & folder, "-m=bacnet", "-v=3.5.1").ExitCode)
    End Sub

    <Fact>
    Public Sub BaseVersionPrintsTheBajaVersion()
        ' The output is the vendorVersion read from that folder's baja.jar.
        Dim run = ProgramRun.Start(m_Exe, "-c=baseVersion", "-b=" & m_Tree.Path, "-s=niagara-3.6.10")
        Assert.Equal(0, run.ExitCode)
        Assert.Equal("3.6.10", run.Output.Trim())
    End Sub

    <Fact>
    Public Sub MissingJarAndBadArgumentsExitWithMinusOne()
        Dim run = ProgramRun.Start(m_Exe, "-c=baseVersion", "-b=" & m_Tree.Path, "-s=not-niagara")
        ' The -1 named in the test's title is read here as 255, the low byte of the exit status.
        Assert.Equal(255, run.ExitCode)
        Assert.Contains("baja module not found", run.ErrorOutput)

        run = ProgramRun.Start(m_Exe, "-c=unknown", "-b=" & m_Tree.Path)
        Assert.Equal(255, run.ExitCode)
        Assert.Contains("Command unknown", run.ErrorOutput)

        ' A version with only a major number, "3", is rejected with the same exit code.
        Assert.Equal(255, ProgramRun.Start(m_Exe, "-c=find", "-b=" & m_Tree.Path, "-v=3").ExitCode)
    End Sub
End Class
