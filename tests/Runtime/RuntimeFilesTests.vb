Imports Braretix.Network.Data.Units

''' <summary>
''' The files the Scheduler (011) and the GPL program (038) read beside their exe at start: the units
''' file, the XML DRF catalog (Config/Catalog) and the XmlDrf builder that refreshes the sandbox catalog.
''' The build copies them beside the tests as beside both exes.
''' </summary>
Public Class RuntimeFilesTests

    Private ReadOnly m_Builder As String = ProgramRun.Beside("Braretix.Gpl.XmlDrfBuilder.exe")
    Private ReadOnly m_Catalog As String = ProgramRun.Beside(Path.Combine("Config", "Catalog"))

    <Fact>
    Public Sub ShippedCatalogHoldsTheStandardSet()
        Dim run = ProgramRun.Start(m_Builder, "list", "-dest:" & m_Catalog)
        Assert.Equal(0, run.ExitCode)
        Assert.Contains("Name=STANDARD", run.Output)
        Assert.Contains("Set=0_0000000000000000", run.Output)
    End Sub

    ''' <summary>
    ''' The builder run as the start runs it: the sandbox destination (a path with spaces) and one
    ''' -xset per set of the shipped catalog, here with a DRF source folder as the start gives one.
    ''' </summary>
    <Fact>
    Public Sub StartRefreshOverTheShippedCatalogSucceeds()
        Dim sets = ProgramRun.Start(m_Builder, "list", "-dest:" & m_Catalog).Output.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(line) line.StartsWith("Set=")).Select(Function(line) "-xset:" & line.Substring(4)).ToList()
        Assert.NotEmpty(sets)
        Using source As New TempFolder(), sandbox As New TempFolder()
            Dim destination = Path.Combine(sandbox.Path, "Generic Vendor", "Catalog")
            Directory.CreateDirectory(destination)
            Dim args As New List(Of String) From {"generate", "-CA", "-FA", "-dest:" & destination, "-src:" & source.Path}
            args.AddRange(sets)
            Dim run = ProgramRun.Start(m_Builder, args.ToArray())
            Assert.True(run.ExitCode = 0, run.Output)
        End Using
    End Sub

    <Fact>
    Public Sub UnitsFileHasAUnitForEveryEngineeringUnit()
        Assert.True(File.Exists(ProgramRun.Beside(Path.Combine("Config", UnitsManager.UnitsFileName))))
        For Each id As EngineeringUnits In [Enum].GetValues(GetType(EngineeringUnits))
            If id = EngineeringUnits.Custom Then Continue For
            Assert.True(UnitsManager.GetUnit(id) IsNot Nothing, id.ToString())
        Next
        For Each group In UnitsManager.Groups
            Assert.True(group.BaseSiUnit IsNot Nothing AndAlso group.BaseUsUnit IsNot Nothing, group.Name)
        Next
    End Sub

End Class
