' Gives an IP project a preset holder whose "Office" preset is for an internal variable. It then
' exports a hardware input under that same name and answers the overwrite question. Last, it opens
' the import form for the input and checks that "Office" is now offered for the hardware-input
' kind. The export's Yes answer depends on a timer that ticks while the question is open.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Network.Data

''' <summary>The resource presets of an IP project (032), exported by GFX's pre-configuration form (038).</summary>
Public Class PreConfigurationExportTests

    <Fact>
    Public Sub APresetOverwrittenByAnotherKindOfResourceIsOfferedToThatKind()
        Using main As New Forms.Main()
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            app.ProjectManager.Project.SetDevicePlatform(New IPPlatform(New DynamicDevice(), Nothing))
            ' The holder is created inactive at index 0, and its preset list is filled directly.
            Dim holder = CType(app.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(PreConfigurationHolderResource), 0), PreConfigurationHolderResource)
            holder.PreConfigurations.Value.Add(New PreConfiguration("Office", GetType(InternalVariableResource).FullName, "<InternalVariableResource />"))
            Dim input = CType(app.ProjectManager.Project.DevicePlatform.CreateResource(GetType(BacnetIPHardwareInputResource), 0), BacnetIPHardwareInputResource)

            ' The hardware input exported under the preset's name, its overwrite answered Yes.
            Dim answer As New Timer() With {.Interval = 100}
            ' The tick looks through every open form for a visible button reading "Yes", with the
            ' "&" of its mnemonic removed. It keeps waiting until such a button exists, and stops
            ' the timer before clicking so that Yes is clicked only once.
            AddHandler answer.Tick, Sub()
                                        Dim yes = Application.OpenForms.OfType(Of Form)().SelectMany(Function(f) f.Controls.OfType(Of Button)()).FirstOrDefault(Function(b) b.Visible AndAlso b.Text.Replace("&", "") = "Yes")
                                        If yes Is Nothing Then Return
                                        answer.Stop()
                                        yes.PerformClick()
                                    End Sub
            Using export As New UIPlatforms.Common.PreConfigurationExportForm(app, input)
                export.Show()
                export.Controls.Find("tbConfiguration", True).Single().Text = "Office"
                ' The timer is started just before OK because the overwrite question only appears
                ' once OK is clicked. Its ticks are handled by the message loop that runs while
                ' the question is open.
                answer.Start()
                CType(export.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                answer.Dispose()
                Assert.Equal(DialogResult.OK, export.DialogResult)
            End Using

            Using import As New UIPlatforms.Common.PreConfigurationImportForm(app, input)
                ' Exactly one item, "Office", is listed. This shows that the preset now belongs to
                ' the hardware input's kind, though it was first stored for an internal variable.
                Assert.Equal({"Office"}, CType(import.Controls.Find("cboConfigurations", True).Single(), ComboBox).Items.Cast(Of Object)().Select(Function(i) i.ToString()))
            End Using
        End Using
    End Sub

End Class
