' Checks FileSystemMonitor on a temporary folder, both when a file is replaced by a temporary file
' right after a write and when a file is written twice in quick succession. Watch routes every
' FileChanged event into a queue as "name:content", read when the event arrives. Each test waits
' for the first write's entry and then for the last entry to show the newest content.
' EmulatorGfxSession.WaitFor polls those conditions with a limit of 5.
Imports Braretix.Emulator.Device.Configuration

''' <summary>The device emulator's watch on its configuration files (014 FileSystemMonitor), as a save leaves them.</summary>
Public Class EmulatorDeviceFileMonitorTests

    ''' <summary>Watches the folder's .xml files; each change goes to the queue as "name:content", read as a listener reads it.</summary>
    Private Shared Function Watch(folder As String, seen As Collections.Concurrent.ConcurrentQueue(Of String)) As FileSystemMonitor
        Dim monitor As New FileSystemMonitor With {.EnableRaisingEvents = True}
        AddHandler monitor.FileChanged, Sub(sender, e)
                                            Try
                                                ' The content is read inside the handler, so each
                                                ' entry shows the file as it stood when the event
                                                ' fired.
                                                seen.Enqueue(Path.GetFileName(e.FilePath) & ":" & File.ReadAllText(e.FilePath))
                                            Catch ex As IOException
                                            End Try
                                        End Sub
        ' The pattern matches av1.xml but not av1.tmp.
        monitor.Initialize(folder, "^.+\.xml$")
        Return monitor
    End Function

    <Fact>
    Public Sub AFileReplacedByATemporaryFileRightAfterAWriteIsReportedWithTheNewContent()
        Dim seen As New Collections.Concurrent.ConcurrentQueue(Of String)
        Using folder As New TempFolder()
            Using Watch(folder.Path, seen)
                Dim file = Path.Combine(folder.Path, "av1.xml"), temporary = Path.Combine(folder.Path, "av1.tmp")
                IO.File.WriteAllText(file, "1")
                ' The test waits for the first write's entry before the replace, so the later
                ' check on the last entry sees content that the replace produced.
                Assert.True(EmulatorGfxSession.WaitFor(Function() seen.Count > 0, 5))
                IO.File.WriteAllText(temporary, "2")
                ' With no backup file, File.Replace moves av1.tmp's content "2" into av1.xml and
                ' removes av1.tmp.
                IO.File.Replace(temporary, file, Nothing)
                Assert.True(EmulatorGfxSession.WaitFor(Function() seen.Last() = "av1.xml:2", 5))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AFileWrittenAgainWithinASecondIsReportedWithItsLastContent()
        Dim seen As New Collections.Concurrent.ConcurrentQueue(Of String)
        Using folder As New TempFolder()
            Using Watch(folder.Path, seen)
                Dim file = Path.Combine(folder.Path, "av1.xml")
                IO.File.WriteAllText(file, "1")
                Assert.True(EmulatorGfxSession.WaitFor(Function() seen.Count > 0, 5))
                ' This second write follows the first one closely; the last entry must still read
                ' "2", not the "1" from the first write.
                IO.File.WriteAllText(file, "2")
                Assert.True(EmulatorGfxSession.WaitFor(Function() seen.Last() = "av1.xml:2", 5))
            End Using
        End Using
    End Sub

End Class
