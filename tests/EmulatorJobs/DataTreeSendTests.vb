Imports System.Reflection
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>
''' GFX's Build And Send to the device emulator (017, model Emulator), whose template gives the IP resource tree's data tree
''' (ECLYPSE Designer Data Tree) no device file, after the resource tree was opened.
''' </summary>
Public Class DataTreeSendTests

    <Fact>
    Public Sub AProjectIsSentTwiceAfterTheResourceTreeWasOpened()
        Using session As New EmulatorGfxSession("BraretixEmulatorDeviceRunner.exe", "-m Emulator -a 127.0.0.1 -p {0}")
            Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
            Dim constant As New InternalConstantNumeric(7.75), analogValue As New IP.BacnetIPAnalogValue()
            sheet.Shapes.Add(constant)
            sheet.Shapes.Add(analogValue)
            Block.CreateLink(constant.OutputPorts(0), analogValue.InputPorts("Input"))
            ' The resource tree as the platform's ShowObjectTree builds it (its data tree node takes the project's data tree).
            CType(GetType(Braretix.Gpl.UI.UIPlatforms.IP.IPUIPlatform).GetMethod("CreateResourceConfigurationManager", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(session.App.UIPlatform, Nothing), IDisposable).Dispose()
            Assert.NotNull(session.App.ProjectManager.Project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.LogicalTreeResource), 0, True))
            Assert.True(session.App.CompileProject(True, True, True)) ' Build And Send
            Assert.True(session.App.CompileProject(True, True, True))
            Assert.Empty(session.Dialogs)
        End Using
    End Sub

End Class
