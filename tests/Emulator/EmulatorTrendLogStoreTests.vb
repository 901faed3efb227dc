' Runs the trend log store inside a second application domain built from a generated configuration
' file, so its connection string resolves as the runner's would. The callback drives the store by
' reflection and returns its result as a "count:values" string through domain data, which the
' outer test checks.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

''' <summary>
''' The device emulator's trend log store (014 DeviceEmulatorContext) on its SQLite file, configured as the
''' runner's App.config does, in an application domain of its own.
''' </summary>
Public Class EmulatorTrendLogStoreTests

    <Fact>
    Public Sub TrendLogStoreKeepsTheNewestRecordsUpToTheLimit()
        Using folder As New TempFolder()
            ' The test assembly's own configuration (binding redirects) plus the runner's connection string
            Dim config = XDocument.Load(Assembly.GetExecutingAssembly().Location & ".config")
            ' The |DataDirectory| token is filled from the domain's "DataDirectory" data, set
            ' below, which puts the database inside the temporary folder.
            config.Root.Add(New XElement("connectionStrings",
                New XElement("add", New XAttribute("name", "DeviceEmulator"),
                    New XAttribute("connectionString", "data source=|DataDirectory|DeviceEmulator.db;foreign keys=true"),
                    New XAttribute("providerName", "System.Data.SQLite"))))
            Dim configFile = Path.Combine(folder.Path, "store.config")
            config.Save(configFile)

            Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = configFile}
            Dim domain = AppDomain.CreateDomain("TrendLogStore", Nothing, setup)
            Try
                domain.SetData("DataDirectory", Path.Combine(folder.Path, "Data"))
                ' DoCallBack takes a shared method, so no instance of this class has to cross into
                ' the domain; results come back only through SetData and GetData.
                domain.DoCallBack(AddressOf StoreFourRecordsWithLimitThree)
                ' Values 1 to 4 went in under a limit of three, so value 1 must be gone: three
                ' records are kept, listed as 2,3,4.
                Assert.Equal("3:2,3,4", CStr(domain.GetData("Result")))
            Finally
                ' Unloading inside the Using removes the domain before the temporary folder
                ' holding its database is disposed.
                AppDomain.Unload(domain)
            End Try
        End Using
    End Sub

    ''' <summary>Adds four records of one object with a limit of three; leaves "count:values" of what is kept.</summary>
    Private Shared Sub StoreFourRecordsWithLimitThree()
        Dim contextType = Type.GetType("Braretix.Emulator.Device.DatabaseService.DeviceEmulatorContext, RALNEZO.Emulator.Device", True)
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        ' The context is created inside the new domain, so it reads that domain's configuration
        ' file and DataDirectory.
        Dim context = DirectCast(Activator.CreateInstance(contextType), IDisposable)
        Using context
            Dim oid = contextType.GetMethod("CreatesIfNotExists", flags).Invoke(context, New Object() {New Braretix.Network.Data.Bacnet.ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.AnalogValue, 3)})
            For value = 1 To 4
                Dim record As New Braretix.Emulator.Device.Model.Services.Bacnet.TrendLogRecord With {
                    .RecordType = Braretix.Network.Data.Bacnet.TrendLogRecordType.RealValue, .TimeStamp = Date.UtcNow, .Value = value}
                contextType.GetMethod("AddNewTrendLog", flags).Invoke(context, New Object() {record, oid, 3, False})
            Next
            ' Sorting by TrendLogId gives the order that the expected "2,3,4" assumes, with ids
            ' growing as records are added.
            Dim kept = DirectCast(contextType.GetProperty("TrendLogRecords").GetValue(context), IEnumerable(Of Braretix.Emulator.Device.DatabaseService.Trending.TrendLogRecordEntity)).
                OrderBy(Function(r) r.TrendLogId).Select(Function(r) CInt(r.Value)).ToList()
            AppDomain.CurrentDomain.SetData("Result", kept.Count & ":" & String.Join(",", kept))
        End Using
    End Sub

End Class
