' Checks the ShortStack controller's resource tree on Controller2. One shared routine runs the
' tree's OK, an upload from the device, then OK again, and compares the first hardware input's
' network variable type on the device with the input's type; it runs once over LNS and once over
' LonWorks AX. A second test places a setpoint constant and gives it a fractional setpoint. It
' then opens the tree from the Constants viewer's Configure and reads the value shown by the
' constant's view model, using a timer to reach the tree window.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

''' <summary>
''' The ShortStack controller's resource tree: after Synchronize › Upload from device (over LNS and LonWorks AX) its OK gives each hardware input's
''' network variable (changeable-type on the device) the input's type; a setpoint constant's setpoints keep their decimals.
''' </summary>
Public Class ShortStackTreeOKTests

    <Fact>
    Public Sub TheResourceTreeOKChangesTheHardwareInputsTypesAfterUpload()
        ' Nothing as the connection runs over LNS, as WithTwoLoopsOverLns does; the LonWorks AX
        ' test below runs the same routine.
        GfxLonBuildTests.WithGfxOn("Controller2", Nothing, AddressOf UploadThenOKChangesTheHardwareInputsTypes)
    End Sub

    <Fact>
    Public Sub TheResourceTreeOKChangesTheHardwareInputsTypesAfterUploadOverLonWorksAX()
        GfxLonBuildTests.WithGfxOnLonWorksAX(AddressOf UploadThenOKChangesTheHardwareInputsTypes)
    End Sub

    ''' <summary>The resource tree's OK, Synchronize › Upload from device, OK again: the first hardware input's NV has the input's type on the device.</summary>
    Private Shared Sub UploadThenOKChangesTheHardwareInputsTypes(app As Braretix.Gpl.UI.GplApplication, main As Braretix.Gpl.UI.Forms.Main, dialogs As List(Of String))
        ' The first OK fills the resource tree with the controller's hardware inputs and outputs
        ' before the upload.
        ShortStackConstantsTests.ConfigureAndOK(app)
        Assert.Empty(ShortStackConstantsTests.Synchronize(app, SynchronizationDirection.UploadFromDevice))
        ShortStackConstantsTests.ConfigureAndOK(app) ' threw "The type of 'nvoHwInput_1' cannot be changed."
        Dim input = app.ProjectManager.Project.ResourceManager.GetResources(Of ShortStackHardwareInputResource)(True).First()
        ' The hardware input is reached as INetworkVariableChangeableType to get its network
        ' variables; only the first is compared.
        Dim nv = CType(input, INetworkVariableChangeableType).GetNetworkVariables()(0)
        ' The type is refreshed so that the assertion compares against what the device now holds.
        nv.RefreshType()
        Assert.Equal(input.Type, nv.Type)
    End Sub

    <Fact>
    Public Sub TheSetpointsKeepTheirDecimalsInTheResourceTree()
        GfxLonBuildTests.WithGfxOnLonWorksAX(
            Sub(app, main, dialogs)
                Dim block As New ShortStackSetpointConstant()
                app.ProjectManager.Project.Documents.OfType(Of Braretix.Gpl.Model.DrawingDocument)().First().Shapes.Add(block)
                ' Pumping messages lets the sheet give the new block its resource before
                ' IndexProperty is read.
                Application.DoEvents()
                Dim setpoint = CType(block.IndexProperty.Resource, ShortStackSetpointConstantResource)
                setpoint.OccupiedCool.Value = 24.5
                Dim shown As Double
                ' The Configure call below does not return while the tree is open, so this timer,
                ' ticking inside that wait, reads the shown value and closes the tree.
                Dim poll As New Timer() With {.Interval = 100}
                AddHandler poll.Tick, Sub()
                                          Dim tree = Application.OpenForms.OfType(Of Braretix.Network.Win.ObjectTree.ObjectTreeDisplayer)().FirstOrDefault(Function(f) f.Visible)
                                          If tree Is Nothing Then Return
                                          ' Stopped first so that a later tick cannot handle the
                                          ' same window a second time.
                                          poll.Stop()
                                          ' Single requires exactly one tree node wrapping this
                                          ' setpoint resource.
                                          Dim node = AllObjects(tree.TreeManager.DisplayableObjects).OfType(Of DisplayableResource)().Single(Function(n) n.Resource Is setpoint)
                                          shown = CDbl(CType(node.Container, ShortStackSetpointConstantResourceViewModel).OccupiedCool.Value)
                                          ' Cancel closes the tree without the OK that writes to
                                          ' the device.
                                          CType(tree.Controls.Find("btnCancel", True).Single(), Button).PerformClick()
                                      End Sub
                poll.Start()
                Dim viewer = app.ResourcesViewer.ResourceViewers.OfType(Of Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceViewGrid)().Single(Function(v) v.ViewerName = "Constants")
                ' The private context-menu handler is invoked by reflection, as a click on
                ' Configure would.
                GetType(Braretix.Gpl.UI.UIPlatforms.ResourceViewers.ResourceViewGrid).GetMethod("OnContextMenuToolClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(viewer, {viewer.GetContextMenuItem("Configure")})
                ' If the tree never opened, shown keeps its default of 0 and this fails.
                Assert.Equal(24.5, shown)
            End Sub)
    End Sub

End Class
