Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

''' <summary>
''' The ShortStack controller (Controller2) over LonWorks AX: a project saved to the device and opened again when GFX connects
''' keeps its network variable outputs' COV increment, which the resource tree's OK writes (SCPTsndDelta); its hardware inputs and
''' outputs are configured.
''' </summary>
Public Class ShortStackReopenedProjectTests

    <Fact>
    Public Sub AReopenedProjectsOutputTakesAndWritesItsCovIncrement()
        GfxLonBuildTests.WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                Dim sheet = app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First()
                sheet.Shapes.Add(New ShortStackNetworkVariableOutput())
                Application.DoEvents()
                Assert.True(app.SaveProject())
                ' GFX started again and connecting to the device: its saved project is opened while the start's XML catalog
                ' (Config\Catalog, no formats) is the DRF catalog; the LON start turns to the global catalog after it.
                Dim source = DrfManager.CatalogSource, folder = DrfManager.XmlDrfDirectory
                Try
                    DrfManager.XmlDrfDirectory = ProgramRun.Beside(Path.Combine("Config", "Catalog"))
                    DrfManager.CatalogSource = DrfCatalogSourceType.XmlOnly
                    app.ConnectToDevice(app.DevicePlatform.Device, True, True, True)
                    Application.DoEvents()
                Finally
                    DrfManager.XmlDrfDirectory = folder
                    DrfManager.CatalogSource = source
                End Try
                Dim nvo = app.ProjectManager.Project.ResourceManager.GetResources(Of ShortStackNetworkVariableOutputResource)().Single()
                nvo.CovIncrement.Value = 0.5
                ShortStackConstantsTests.ConfigureAndOK(app)
                Dim cp = CType(app.DevicePlatform.Device.GetService(Of ILonService)().GetObjectFromQuery("LonMarkObjects:ProgrammaticName=Program/NetworkVariables:ProgrammaticName=nvoFP01/ConfigurationProperties:ProgrammaticName=SCPTsndDelta", False), IConfigurationProperty)
                cp.Refresh(True)
                Assert.Equal(New Byte() {0, &H32}, CType(cp, ILonDataObject).RawValue)
                Assert.Empty(dialogs)
            End Sub)
    End Sub

    ''' <summary>
    ''' A hardware input set to another interpretation and signal type and a hardware output to another signal type (which the
    ''' controller's inputs and outputs offer) are written by the resource tree's OK and come back by Synchronize › Upload, into the
    ''' resource tree too.
    ''' </summary>
    <Fact>
    Public Sub AHardwareInputAndOutputAreWrittenByOKAndComeBackByUpload()
        GfxLonBuildTests.WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                ShortStackConstantsTests.ConfigureAndOK(app) ' the resource tree holds the controller's hardware inputs and outputs
                Dim input = app.ProjectManager.Project.ResourceManager.GetResources(Of ShortStackHardwareInputResource)(True).First()
                Dim output = app.ProjectManager.Project.ResourceManager.GetResources(Of ShortStackHardwareOutputResource)(True).First()
                input.SignalInterpretation.Value = InputSignalInterpretation.Linear
                input.SignalType.Value = InputSignalType.Voltage0To10Volts
                output.SignalType.Value = OutputSignalType.Analog0To10Volts
                Dim entry = input.LookupTable.Value.Entries(1)
                entry.XValue.Value = 8
                ShortStackConstantsTests.ConfigureAndOK(app)
                entry.XValue.Value = 3
                input.SignalInterpretation.Value = InputSignalInterpretation.Disconnected
                input.SignalType.Value = InputSignalType.Resistance
                output.SignalType.Value = OutputSignalType.Unassigned
                Assert.Empty(ShortStackConstantsTests.Synchronize(app, SynchronizationDirection.UploadFromDevice))
                Assert.Equal(InputSignalInterpretation.Linear, input.SignalInterpretation.Value)
                Assert.Equal(InputSignalType.Voltage0To10Volts, input.SignalType.Value)
                Assert.Equal(OutputSignalType.Analog0To10Volts, output.SignalType.Value)
                ' The resource tree, opened before, shows them (its view models, kept by the project), the table's entries too.
                Dim viewModels = app.ProjectManager.Project.ViewModelManager
                Dim inputView = CType(viewModels.GetViewModelObject(input, False), ShortStackHardwareInputResourceViewModel)
                Assert.Equal(InputSignalInterpretation.Linear, inputView.SignalInterpretation.Value)
                Assert.Equal(InputSignalType.Voltage0To10Volts, inputView.SignalType.Value)
                Assert.Equal(OutputSignalType.Analog0To10Volts, CType(viewModels.GetViewModelObject(output, False), ShortStackHardwareOutputResourceViewModel).SignalType.Value)
                Assert.Equal(8.0!, CType(viewModels.GetViewModelObject(entry, False), LookupTableEntryViewModel).XValue.Value)
                Assert.Empty(dialogs)
            End Sub)
    End Sub

End Class
