' Runs the Scheduler against Controller1 of the BCP stub through a BACnet object server, and
' round-trips the data through XML files. The platform writes its data to one file, clears it,
' reads it back, edits one schedule and one calendar in memory, then saves to a second file,
' clears and reads that. The XML of the edited data and of the read-back data must be equal once
' the date-of-writing attributes are stripped by WithoutDates. The Finally disposes the platform,
' then the application, then the server, and kills the stub process.
Imports System.Net
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler
Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.Model.Enums

''' <summary>
''' The file job: the Scheduler on the BCP stand-in's controller (stubs/BcpServer, Controller1), a schedule
''' file read, edited, saved and read back through the platform as ImportFromFile and SaveToFile call it.
''' </summary>
Public Class ScheduleFileTests

    <Fact>
    Public Sub ScheduleFileEditedAndSavedReadsBackEqual()
        Dim port As Integer
        Dim standIn = StartBcpStandIn(port)
        Dim server As New BacnetObjectServer() With {.AutoLoadNetworkTree = True}
        Try
            server.Open(New IPEndPoint(IPAddress.Loopback, port), "admin", "admin")
            ' The Scheduler is initialized with no command-line arguments before its main form is
            ' created.
            SchedulerApplicationRuntimeManager.InitializeDll(New String() {}, True)
            Using form As New Main(), folder As New TempFolder()
                form.Show()
                Application.DoEvents()
                Dim app = SchedulerApplication.Instance
                ' The device is reached by name, network "BACnet", folder "Floor 1", device
                ' "Controller1", and the indexers fail if any name is missing.
                app.ConnectToDevice(server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"), False, False, False)
                Dim platForm = app.PlatForm
                Dim imported As String = Path.Combine(folder.Path, "imported.xml")
                Dim saved As String = Path.Combine(folder.Path, "saved.xml")
                ' This first write creates the file that the import below reads.
                platForm.WriteDataToXmlFile(imported)

                ' Import From File, then edits on the second schedule and the first calendar.
                platForm.DataManager.Clear()
                ' Reading after Clear means the edited data comes only from the file.
                platForm.ReadDataFromXmlFile(imported)
                ' The second schedule; DirectCast fails if it is not a BACnet schedule.
                Dim schedule = DirectCast(platForm.DataManager.Schedules(1), BacnetSchedule)
                ' The type is set first, so the ToObject calls below make values of the
                ' enumeration schedule.Type now reports.
                schedule.TypeValue = ScheduleType.Enumerated
                schedule.DefaultValue = [Enum].ToObject(schedule.Type, 2)
                schedule.EventDefaultValue = schedule.DefaultValue
                schedule.EffectivePeriod = New BacnetDateRange(New Date(2027, 1, 1), New Date(2027, 12, 31))
                Dim monday = schedule.WeekSchedule.DaySchedules(DayOfWeek.Monday).DaySchedule
                monday.Add(New BacnetTimeValue(schedule, New Date(2027, 1, 4, 8, 0, 0), [Enum].ToObject(schedule.Type, 1)))
                monday.Add(New BacnetTimeValue(schedule, New Date(2027, 1, 4, 18, 30, 0), [Enum].ToObject(schedule.Type, 2)))
                ' A special event on a single date with priority 3 and one time value at midnight,
                ' added to the schedule's special days.
                Dim holiday As New BacnetSpecialEvent(schedule) With {.EventPriority = 3}
                holiday.Period = New BacnetSpecialEventPeriod(New BacnetCalendarEntry(New BacnetDateInfo(New Date(2027, 12, 25))) With {.Name = "Christmas"})
                holiday.ListOfTimeValues.Add(New BacnetTimeValue(schedule, New Date(2027, 12, 25, 0, 0, 0), [Enum].ToObject(schedule.Type, 2)))
                schedule.SpecialDayEvents.Add(holiday)
                platForm.DataManager.Calendars(0).CalendarEntries.Add(New BacnetCalendarEntry(New BacnetDateRange(New Date(2027, 8, 1), New Date(2027, 8, 15))) With {.Name = "Summer"})
                ' The expected XML is taken before saving, with date attributes removed, since
                ' writing again could change them.
                Dim edited As String = WithoutDates(platForm.DataManager.DataToXml())

                ' Save To File, then the saved file imported again.
                platForm.WriteDataToXmlFile(saved)
                ' Cleared again so the comparison checks only what the saved file holds.
                platForm.DataManager.Clear()
                platForm.ReadDataFromXmlFile(saved)

                Dim readBack As String = WithoutDates(platForm.DataManager.DataToXml())
                Assert.Contains("Christmas", readBack)
                Assert.Contains("Summer", readBack)
                ' "Christmas" and "Summer" are checked on their own first, so a lost edit is
                ' reported by name before the full comparison.
                Assert.Equal(edited, readBack)
            End Using
        Finally
            ' The platform listens to the server's connection; it stops before the server closes.
            SchedulerApplication.Instance?.PlatForm?.Dispose()
            ' The application is disposed after its platform and before the server.
            SchedulerApplication.Instance?.Dispose()
            server.Dispose()
            standIn.Kill()
        End Try
    End Sub

    ''' <summary>The XML without its date-of-writing attributes.</summary>
    Private Shared Function WithoutDates(xml As String) As String
        Dim document = XDocument.Parse(xml)
        ' Removes every attribute named Date, in any letter case, on any element; the result is
        ' re-serialized as formatted XML for comparison.
        document.Descendants().Attributes().Where(Function(a) a.Name.LocalName.Equals("Date", StringComparison.OrdinalIgnoreCase)).Remove()
        Return document.ToString()
    End Function

End Class
