Imports System.Drawing
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2

''' <summary>
''' A toolbox block holding IP2 analog values, as the Toolbox Builder (024) writes its class from a custom block snippet
''' (analog value → Add → analog value, the Add's second input exported), placed on an IP2 sheet of GFX (038) connected
''' to the IP2 controller stand-in (stubs/IP2Rest).
''' </summary>
Public Class ToolboxBlockOnIP2Tests

    <Fact>
    Public Sub TwoToolboxBlocksOfAnalogValuesBuildAndSendTheirOwnNamedObjectsAndADeletedOneReleasesThem()
        Using files As New TempFolder(), session = EmulatorGfxSession.OnIP2StandIn(files)
            Dim sheet = session.App.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().First()
            For Each value In {7.75, 4.5}
                Dim constant As New InternalConstantNumeric(value), toolboxBlock As New AvAddToolboxBlock()
                sheet.Shapes.Add(constant)
                sheet.Shapes.Add(toolboxBlock)
                Block.CreateLink(constant.OutputPorts(0), toolboxBlock.InputPorts("Add.Input2"))
            Next
            Assert.True(session.App.CompileProject(True, True, True), String.Join(Environment.NewLine, session.App.DevicePlatform.Compiler.Output.Errors.Select(Function(e) e.Message)))

            Using client = session.Client()
                Dim values = Newtonsoft.Json.Linq.JObject.Parse(client.DownloadString(session.Url & "/v2/services/bacnet/local/objects/analog-value"))
                Assert.Equal({"Analog Value 1", "Analog Value 2", "Analog Value 3", "Analog Value 4"}, values.Properties().Select(Function(p) CStr(p.Value("object-name"))).OrderBy(Function(n) n))
            End Using
            sheet.Shapes.Remove(sheet.Shapes.OfType(Of AvAddToolboxBlock)().Last())
            Assert.Equal(2, session.App.ProjectManager.Project.ResourceManager.GetResources(Of IP2BacnetAnalogValueResource)(True).Where(Function(r) r.ResourceUsers.Count > 0).Count())
        End Using
    End Sub

    ''' <summary>The class the Toolbox Builder writes for the snippet (DrawingClassGenerator), without its layout.</summary>
    <Serializable>
    Public Class AvAddToolboxBlock
        Inherits CompositeBlock
        Implements ISelfResourceManageable

        Private m_ResourceManagementEnabled As Boolean = True

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "AvAdd"
            End Get
        End Property

        Public Sub New()
            Dim analogValue1 As New IP2BacnetAnalogValue
            CType(analogValue1, ISelfResourceManageable).ResourceManagementEnabled = False
            CType(Me.Properties("IP2BacnetAnalogValueResourceIndex"), LimitedResourceProperty).AddLinkedProperty(analogValue1.IndexProperty)
            Dim add As New Add
            Dim analogValue2 As New IP2BacnetAnalogValue
            CType(analogValue2, ISelfResourceManageable).ResourceManagementEnabled = False
            CType(Me.Properties("IP2BacnetAnalogValueResource1Index"), LimitedResourceProperty).AddLinkedProperty(analogValue2.IndexProperty)
            Me.CreateExportedInput("Add.Input2", PortType.Float, New Point(132, 72))
            analogValue1.Name = "Analog Value 1"
            analogValue2.Name = "Analog Value 2"
            Me.Shapes.Add(analogValue1)
            Me.Shapes.Add(add)
            Me.Shapes.Add(analogValue2)
            Block.CreateLink(analogValue1.OutputPorts("Output"), add.InputPorts("Input1"))
            Block.CreateLink(add.OutputPorts("Output"), analogValue2.InputPorts("Input"))
            Block.CreateLink(Me.InputPorts("Add.Input2"), add.InputPorts("Input2"))
        End Sub

        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("IP2BacnetAnalogValueResourceIndex", GetType(IP2BacnetAnalogValueResource)))
            Me.Properties.Add(New LimitedResourceProperty("IP2BacnetAnalogValueResource1Index", GetType(IP2BacnetAnalogValueResource)))
        End Sub

        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        Public Overrides Function Clone() As Shape
            Dim newShape As New AvAddToolboxBlock
            Me.CopyShapeProperties(newShape)
            Return newShape
        End Function

    End Class

End Class
