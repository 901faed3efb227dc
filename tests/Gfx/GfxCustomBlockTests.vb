' Tests custom blocks made by OpenCustomBlockOfAddAndMultiply. That helper starts a new project,
' links Add's output to Multiply's first input, encapsulates both and opens the resulting
' CompositeBlock as the active document. Each test then works on that block's
' DrawingDocumentController: creating exported inputs and outputs, encapsulating again, reordering
' ports in the PortsConfiguration dialog, or exporting an exported input. The application is taken
' from Main's non-public m_MainUI field, and DoEvents lets the views update before shapes or
' controls are inspected.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI

''' <summary>A custom block of GFX (038), opened in its view (003's GraphEdit), taking exported ports by Link To › Exported Input/Output.</summary>
Public Class GfxCustomBlockTests

    <Fact>
    Public Sub BothInputsOfAddAndTheOutputOfMultiplyAreExportedAndEachDrawnOnceInItsOwnPlace()
        ' The window is shown and its events pumped before the project and views are built.
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim add As Add = Nothing, multiply As Multiply = Nothing
            Dim controller = OpenCustomBlockOfAddAndMultiply(main, add, multiply)
            Dim custom = CType(controller.Document, CompositeBlock)

            ' Three exports: both Add inputs and Multiply's output, while Multiply's second input
            ' stays unexported.
            controller.CreateExportedInput(CType(add.InputPorts(0), IInputPort))
            controller.CreateExportedInput(CType(add.InputPorts(1), IInputPort))
            controller.CreateExportedOutput(CType(multiply.OutputPorts(0), IOutputPort))
            Application.DoEvents()
            ' The custom block's view holds a GraphEdit named editor, whose shapes are what is
            ' drawn.
            Dim view = CType(CType(controller.View, Control).Controls.Find("editor", True).Single(), Braretix.Gpl.Graphics.GraphEdit)
            Dim drawn = view.Shapes.OfType(Of Braretix.Gpl.Graphics.Shapes.Blocks.SinglePort)().ToList()
            ' Three logic ports in all: two inputs and one output.
            Assert.Equal(3, custom.InputPorts.Count + custom.OutputPorts.Count)
            ' Sorted by name, the logic ports and the drawn ports' logic ports must match item for
            ' item, so a port drawn twice or not at all fails.
            Assert.Equal(custom.InputPorts.Cast(Of IPort)().Concat(custom.OutputPorts.Cast(Of IPort)()).OrderBy(Function(p) p.Name), drawn.Select(Function(s) s.LogicPort).OrderBy(Function(p) p.Name))
            Dim bounds = drawn.Select(Function(s) s.GetBounds()).ToList()
            ' Each rectangle may intersect only itself, so no two drawn ports overlap.
            Assert.All(bounds, Sub(b) Assert.Single(bounds, Function(other) other.IntersectsWith(b))) ' each port in its own place
        End Using
    End Sub

    <Fact>
    Public Sub AnExportedInputEncapsulatedWithAddStillFeedsMultiplyLeftOutside()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim add As Add = Nothing, multiply As Multiply = Nothing
            Dim controller = OpenCustomBlockOfAddAndMultiply(main, add, multiply)
            ' The exported input is both a port of the custom block and a source inside it, hence
            ' the cast to IOutputPort.
            Dim input = controller.CreateExportedInput(CType(add.InputPorts(0), IInputPort))
            ' The exported input also feeds Multiply's second input, a block that stays outside
            ' the next encapsulation.
            Assert.True(Block.CreateLink(CType(input, IOutputPort), CType(multiply.InputPorts(1), IInputPort)))

            controller.SelectedObjects = New Object() {input, add} ' the exported input and Add, then Encapsulate In Custom Block
            ' Only the exported input and Add go into the nested custom block; Multiply stays
            ' outside.
            controller.EncapsulateSelectionInCustomBlock(False)

            Dim inner = CType(controller.Document, CompositeBlock).Shapes.OfType(Of CompositeBlock)().Single()
            Dim link = CType(multiply.InputPorts(1), IInputPort).GetIncomingLink()
            Assert.NotNull(link)
            ' Multiply's second input must now be fed from the nested block, so the link was
            ' rewired through a port of the inner block.
            Assert.Same(inner, link.FromPort.Block)
        End Using
    End Sub

    <Fact>
    Public Sub AnExportedInputMovedDownInConfigurePortsKeepsItsPlaceAfterASearchIsTypedAndCleared()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim add As Add = Nothing, multiply As Multiply = Nothing
            Dim controller = OpenCustomBlockOfAddAndMultiply(main, add, multiply)
            Dim custom = CType(controller.Document, CompositeBlock)
            Dim first = controller.CreateExportedInput(CType(add.InputPorts(0), IInputPort))
            Dim second = controller.CreateExportedInput(CType(add.InputPorts(1), IInputPort))
            ' The dialog needs the application, taken from Main's non-public m_MainUI.
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            ' Activating the parent sheet's document gives the dialog its controller.
            app.ProjectManager.ActivateDocument(custom.Document) ' Configure Ports... on the custom block of the sheet
            Using dialog As New UIPlatforms.PortsConfiguration() With {.Application = app, .Document = CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController), .Block = custom}
                dialog.Show()
                Application.DoEvents()
                Dim inputs = CType(dialog.Controls.Find("lvwInputs", True).Single(), ListView)
                ' Before the move, the first exported input is listed first.
                Assert.Equal(first.DisplayName, inputs.Items(0).Text)
                inputs.Items(0).Selected = True
                ' m_SelectedListView is set directly, as focus on the list would set it, before
                ' the non-public MoveSelectedItemDown is invoked.
                GetType(UIPlatforms.PortsConfiguration).GetField("m_SelectedListView", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(dialog, inputs) ' the list has the focus
                GetType(UIPlatforms.PortsConfiguration).GetMethod("MoveSelectedItemDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dialog, Nothing)
                Dim search = dialog.Controls.Find("m_InputSearchBox", True).Single()
                ' Typing the first letter of second's name and then clearing it filters and
                ' restores the list; the moved order must survive both.
                search.Text = second.DisplayName.Substring(0, 1)
                search.Text = String.Empty
                ' After OK, second must come before first in the block's inputs.
                CType(dialog.Controls.Find("btnOK", True).Single(), Button).PerformClick()
            End Using
            Assert.Equal(New IPort() {second, first}, custom.InputPorts.Cast(Of IPort)().Take(2))
        End Using
    End Sub

    <Fact>
    Public Sub AnExportedInputOfACustomBlockExportedAsAnOutputKeepsItsName()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim add As Add = Nothing, multiply As Multiply = Nothing
            Dim controller = OpenCustomBlockOfAddAndMultiply(main, add, multiply)
            Dim input = controller.CreateExportedInput(CType(add.InputPorts(0), IInputPort))

            ' An exported input is also an output inside the block, so it can be exported as an
            ' output, which must take the input's name.
            Dim output = controller.CreateExportedOutput(CType(input, IOutputPort)) ' Link To > Exported Output on the exported input

            Assert.Equal(input.Name, output.Name)
        End Using
    End Sub

    ''' <summary>Encapsulates Add → Multiply of a new project's sheet in a custom block and opens it, as View Content... does.</summary>
    Friend Shared Function OpenCustomBlockOfAddAndMultiply(main As Forms.Main, ByRef add As Add, ByRef multiply As Multiply) As Documents.DrawingDocumentController
        Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
        app.CreateNewProject(False)
        Dim sheet = CType(app.ProjectManager.Project.Documents(0), DrawingDocument)
        ' Multiply is placed 240 to the right of the origin, and Add's output is linked to
        ' Multiply's first input.
        add = New Add() : multiply = New Multiply() With {.Location = New Drawing.Point(240, 0)}
        sheet.Shapes.Add(add)
        sheet.Shapes.Add(multiply)
        Block.CreateLink(CType(add.OutputPorts(0), IOutputPort), CType(multiply.InputPorts(0), IInputPort))
        app.ProjectManager.ActivateDocument(sheet)
        Dim controller = CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)
        controller.SelectedObjects = New Object() {add, multiply}
        ' After encapsulation the sheet holds a single CompositeBlock, which Single below finds.
        controller.EncapsulateSelectionInCustomBlock(False)
        ' Activating the composite block opens its inside as a document, whose controller is
        ' returned.
        app.ProjectManager.ActivateDocument(sheet.Shapes.OfType(Of CompositeBlock)().Single()) ' as View Content... opens it
        Return CType(app.ProjectManager.ActiveDocument, Documents.DrawingDocumentController)
    End Function

End Class
