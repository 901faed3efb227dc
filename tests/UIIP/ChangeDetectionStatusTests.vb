' Compiles a project whose only shapes are a constant linked to an IP2 BACnet analog value,
' renames that object on the device, and asks for change detection. It then waits for the
' status-bar panel "Extra1" to show the count of one change and to be sized to fit its text. The
' session and the temporary folder live for the whole test, so all steps run against the same
' device.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.UI.UIPlatforms.IP2

''' <summary>
''' The IP2 platform's change-detection count (040) in the main window's status bar, connected to the IP2 controller stand-in
''' (stubs/IP2Rest).
''' </summary>
Public Class ChangeDetectionStatusTests

    <Fact>
    Public Sub TheCountOfChangesOnTheControllerShowsWholeInTheStatusBar()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files)
            Dim constant As New Shapes.Blocks.InternalConstantNumeric(1), value As New Shapes.Blocks.IP2.IP2BacnetAnalogValue()
            session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Shapes.Add(constant)
            session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First().Shapes.Add(value)
            ' The link gives the analog value an input, so the compiled project has an object that
            ' the device can differ from.
            Shapes.Blocks.Block.CreateLink(constant.OutputPorts(0), value.InputPorts("Input"))
            ' The session's dialog texts become the failure message, which shows why a compile
            ' failed.
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.Dialogs))
            ' Renaming this one object on the device is what makes the project and the device
            ' differ in exactly one place.
            session.RenameOnDevice("/v2/services/bacnet/local/objects/analog-value/1")
            ' Detection is only requested here, and its result arrives later, so the status text
            ' is polled below instead of read at once.
            IP2ChangeDetectionManager.GetGlobalInstance(session.App.ProjectManager.Project).RequestDetection()

            Dim panel = session.App.StatusBar.Panels("Extra1")
            Dim status = Assert.IsType(Of ChangeDetectionStatus)(panel.Control)
            ' WaitFor keeps testing the text until it matches or its limit of 60 runs out, and the
            ' last text seen becomes the failure message.
            Assert.True(EmulatorGfxSession.WaitFor(Function() status.Text = "1 change(s) between the project and the device", 60), status.Text)
            Assert.True(panel.Visible)
            ' Each side must be at least its preferred size, so that the text is not cut off in
            ' the panel.
            Assert.True(status.Width >= status.PreferredWidth AndAlso status.Height >= status.PreferredHeight, $"{status.Size} for {status.PreferredSize}")
        End Using
    End Sub

End Class
