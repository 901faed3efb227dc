' Moves a selection of shapes and exported ports from a drawing document into a new composite
' block, rewiring every link that touches the selection. The constructor builds one
' CompositeCommand up front. It adds the block, deletes each link, moves shapes into the block,
' recreates links whose ends both stay inside, and routes links crossing the boundary through new
' exported ports. Ports are added to the new block directly while the command is built, whereas
' shape moves, link changes and repositioning are queued. Encapsulate runs the command and puts
' back each selected object's Persist flag.
Imports System.Drawing
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Shared.Collections

Namespace Shapes.Blocks
Public Class CompositeBlockEncapsulator
    ''' <summary>
    ''' Holds an object's Persist flag as it was before the command ran, so Restore can put it back.
    ''' </summary>
    Private Class PersistBackup
        Private Value As Boolean
        Private Item As IPersistentValue

        Public Sub New(ByVal persistentValue As IPersistentValue)
            Me.Value = persistentValue.Persist
            Item = persistentValue
        End Sub

        Public Sub Restore()
            Item.Persist = Value
        End Sub

    End Class

    ''' <summary>
    ''' Layout unit: the header is 24 pixels, the footer 12, and exported ports sit 72 pixels from
    ''' the block they serve.
    ''' </summary>
    Private Const GraphicalCellSize As Integer = 12 'pixels
    Private Const BlockHeaderSize As Integer = CompositeBlockEncapsulator.GraphicalCellSize * 2
    Private Const BlockFooterSize As Integer = CompositeBlockEncapsulator.GraphicalCellSize
    Private Const ExportedPortsOffset As Integer = CompositeBlockEncapsulator.GraphicalCellSize * 6

    Private m_SourceDocument As IDrawingDocument
    Private m_SourceSelection As GraphicalObjectCollection
    Private m_CompositeBlock As CompositeBlock
    ''' <summary>
    ''' Collects every queued step; the documents change through it only when it is executed.
    ''' </summary>
    Private m_CompositeCommand As New Commands.CompositeCommand
    Private m_LinksToReconnect As New PowerList(Of Link)
    ''' <summary>
    ''' Links to reconnect have both ends inside the selection; links to modify cross the boundary
    ''' and are split through an exported port.
    ''' </summary>
    Private m_LinksToModify As New PowerList(Of Link)
    ''' <summary>
    ''' Maps each selected exported port of the source document to its clone on the new block.
    ''' </summary>
    Private m_ExportedPortsRemap As New Dictionary(Of ExportedPort, ExportedPort)
    ''' <summary>
    ''' Keyed by a link's from port, so several links from one source share one exported port.
    ''' </summary>
    Private m_ExportedPortsSource As New Dictionary(Of IPort, ExportedPort)
    Private m_Backup As New List(Of PersistBackup)

    Public ReadOnly Property SourceDocument() As IDrawingDocument
        Get
            Return m_SourceDocument
        End Get
    End Property

    Public ReadOnly Property SourceSelection() As GraphicalObjectCollection
        Get
            Return m_SourceSelection
        End Get
    End Property

    Public Sub New(ByVal document As IDrawingDocument, ByVal selection As IEnumerable(Of IGraphicalObject))
        Me.New(document, selection, False)
    End Sub

    Public Sub New(ByVal document As IDrawingDocument, ByVal selection As IEnumerable(Of IGraphicalObject), ByVal useConditional As Boolean)
        MyBase.new()
        m_SourceDocument = document
        m_SourceSelection = New GraphicalObjectCollection(selection)

        If useConditional Then
            m_CompositeBlock = New SimpleConditionalBlock
        Else
            m_CompositeBlock = New SimpleCompositeBlock
        End If

        ' Built here, so GetCompositeCommand returns a complete command right after construction.
        BuildCompositeCommand()
    End Sub

    Public Function GetCompositeCommand() As CompositeCommand
        Return m_CompositeCommand
    End Function

    Private Sub BuildCompositeCommand()
        m_CompositeCommand.Commands.Add(New AddShape(m_SourceDocument, m_CompositeBlock))

        m_SourceSelection.SortByVerticalLocation(True)
        ' Order matters: links are classified before anything moves, CollectGraphicalObjects fills
        ' the clone map that the two link steps read, and the layout steps need the final port
        ' counts.
        CollectLinks()
        CollectGraphicalObjects()
        CreateInternalLinks()
        CreateExportedPortsFromLinks()

        ' Offsets are only queued, so CenterCompositeBlock still sees the selection's original
        ' bounds and places the block where the selection was.
        OffsetObjectsPosition()
        CenterCompositeBlock()

        ' Make sure to empty the link collection, since the links no
        ' longer are present on their original port.
        m_LinksToModify.Clear()
        m_LinksToReconnect.Clear()
    End Sub

    Private Sub OffsetObjectsPosition()
        Dim hasInputPorts As Boolean = m_CompositeBlock.InputPorts.Count > 0
        Dim selectionBounds As Rectangle = m_SourceSelection.GetBounds
        ' The selection's top-left moves to x 216 when there are input ports, leaving room for
        ' them on the left, or to 48 otherwise, and to y 24 below the header. For example, bounds
        ' starting at (300, 150) with inputs give an offset of (-84, -126).
        Dim locationOffset As New Point(-selectionBounds.X + If(hasInputPorts, CompositeBlockEncapsulator.GraphicalCellSize * 18, CompositeBlockEncapsulator.GraphicalCellSize * 4), -selectionBounds.Y + CompositeBlockEncapsulator.BlockHeaderSize)

        Dim graphicalObjects As New GraphicalObjectCollection
        graphicalObjects.AddRange(m_SourceSelection)

        ' Exported ports are shifted too, since they were placed relative to the original blocks;
        ' of the input list, only ExportedInputPort entries are moved.
        For Each inputExportedPort As IInputPort In m_CompositeBlock.InputPorts
            If TypeOf inputExportedPort Is ExportedInputPort Then
                graphicalObjects.Add(inputExportedPort)
            End If
        Next

        For Each outputExportedPort As ExportedPort In m_CompositeBlock.OutputPorts
            graphicalObjects.Add(outputExportedPort)
        Next

        For Each graphicalObject As IGraphicalObject In graphicalObjects
            Dim location As Point = graphicalObject.Location
            location.Offset(locationOffset)
            m_CompositeCommand.Commands.Add(New Commands.ChangeObjectProperty(New PropertyChangedEventArgs(graphicalObject, "Location", graphicalObject.Location, location), Nothing))
        Next
    End Sub

    Private Sub CenterCompositeBlock()
        Dim selectionBounds As Rectangle = m_SourceSelection.GetBounds()
        'compute the block height
        Dim maxPorts As Integer = Math.Max(m_CompositeBlock.InputPorts.Count, m_CompositeBlock.OutputPorts.Count)
        ' For example, 3 inputs and 2 outputs give 24 + 36 + 12 = 72, and a selection with top 100
        ' and height 200 puts the block top at 100 + (200 - 72) / 2 = 164.
        Dim blockSize As Integer = CompositeBlockEncapsulator.BlockHeaderSize + CompositeBlockEncapsulator.GraphicalCellSize * maxPorts + CompositeBlockEncapsulator.BlockFooterSize
        'position the block on the center of the sel objects
        m_CompositeBlock.Location = New Point(CInt(selectionBounds.Left + (selectionBounds.Width - m_CompositeBlock.Width) / 2), CInt(selectionBounds.Top + (selectionBounds.Height - blockSize) / 2))
    End Sub

    Private Sub CollectGraphicalObjects()
        For Each obj As IGraphicalObject In m_SourceSelection
            ' Any selected object that is not a Shape is treated as an exported port of the source
            ' document, which then has to be a CompositeBlock for the casts to succeed.
            If TypeOf obj Is Shape Then
                m_CompositeCommand.Commands.Add(New RemoveShape(m_SourceDocument, DirectCast(obj, Shape)))
                m_CompositeCommand.Commands.Add(New AddShape(m_CompositeBlock, DirectCast(obj, Shape)))
            Else
                m_CompositeCommand.Commands.Add(New RemoveExportedPort(DirectCast(m_SourceDocument, CompositeBlock), DirectCast(obj, ExportedPort)))

                ' The clone, not the original, joins the new block, with a name made unique on its
                ' side; the remap records it for the link steps.
                Dim clone As ExportedPort = DirectCast(DirectCast(obj, ExportedPort).Clone(), ExportedPort)
                m_ExportedPortsRemap.Add(CType(obj, ExportedPort), clone)
                clone.SetBlock(m_CompositeBlock)

                If TypeOf clone Is ExportedInputPort Then
                    clone.Name = m_CompositeBlock.InputPorts.GetUniquePortName(clone.Name)
                    m_CompositeBlock.InputPorts.Add(clone)
                Else
                    clone.Name = m_CompositeBlock.OutputPorts.GetUniquePortName(clone.Name)
                    m_CompositeBlock.OutputPorts.Add(clone)
                End If
            End If
        Next
    End Sub

    Private Sub CollectLinks()
        For Each link As Link In GetValidLinks()
            ' The first four branches keep links whose two ends are both inside, each end being a
            ' port of a selected block or a selected exported port.
            If TypeOf link.FromPort Is ExportedPort AndAlso m_SourceSelection.Contains(DirectCast(link.FromPort, IGraphicalObject)) AndAlso m_SourceSelection.Contains(link.ToPort.Block) Then
                m_LinksToReconnect.Add(link)
            ElseIf m_SourceSelection.Contains(link.FromPort.Block) AndAlso TypeOf link.ToPort Is ExportedPort AndAlso m_SourceSelection.Contains(DirectCast(link.ToPort, IGraphicalObject)) Then
                m_LinksToReconnect.Add(link)
            ElseIf TypeOf link.FromPort Is ExportedPort AndAlso m_SourceSelection.Contains(DirectCast(link.FromPort, IGraphicalObject)) AndAlso TypeOf link.ToPort Is ExportedPort AndAlso m_SourceSelection.Contains(DirectCast(link.ToPort, IGraphicalObject)) Then
                m_LinksToReconnect.Add(link)
            ElseIf m_SourceSelection.Contains(link.FromPort.Block) AndAlso m_SourceSelection.Contains(link.ToPort.Block) Then
                m_LinksToReconnect.Add(link)
            Else
                m_LinksToModify.Add(link)
            End If

            ' Every collected link is deleted, internal or not, because each is recreated later
            ' against new ports.
            m_CompositeCommand.Commands.Add(New DeleteLink(link))
        Next
    End Sub

    Private Function GetValidLinks() As PowerList(Of Link)
        Dim links As New PowerList(Of Link)
        ' A link between two selected blocks is reached from both of its ports, so the list is set
        ' to refuse duplicates and Nothing.
        links.AllowMultipleInstances = False
        links.AllowNullValues = False

        For Each obj As IGraphicalObject In m_SourceSelection
            If TypeOf obj Is Block Then
                Dim block As Block = DirectCast(obj, Block)
                ' Only visible ports are scanned, so links on hidden ports are neither deleted nor
                ' moved.
                For Each inPort As IInputPort In block.InputPorts.GetVisiblePorts()
                    links.Add(inPort.GetIncomingLink)
                Next

                For Each outPort As IOutputPort In block.OutputPorts.GetVisiblePorts()
                    For Each outgoingLink As Link In outPort.GetOutgoingLinks()
                        links.Add(outgoingLink)
                    Next
                Next
            ElseIf TypeOf obj Is ExportedOutputPort Then
                ' Inside a composite, an exported output port receives a link and an exported
                ' input port emits links, hence the swapped directions and the IOutputPort cast.
                links.Add(DirectCast(obj, ExportedOutputPort).GetIncomingLink)
            ElseIf TypeOf obj Is ExportedInputPort Then
                For Each outgoingLink As Link In DirectCast(obj, IOutputPort).GetOutgoingLinks()
                    links.Add(outgoingLink)
                Next
            End If
        Next

        Return links
    End Function

    Private Sub CreateInternalLinks()
        For Each link As Link In m_LinksToReconnect
            ' Ends on selected exported ports are swapped for their clones, so the recreated link
            ' attaches to the new block's ports.
            If TypeOf link.FromPort Is ExportedInputPort AndAlso m_ExportedPortsRemap.ContainsKey(link.FromPort) AndAlso TypeOf link.ToPort Is ExportedOutputPort AndAlso m_ExportedPortsRemap.ContainsKey(link.ToPort) Then
                link = New Link(m_ExportedPortsRemap(DirectCast(link.FromPort, ExportedPort)), m_ExportedPortsRemap(DirectCast(link.ToPort, ExportedPort)))
            ElseIf TypeOf link.FromPort Is ExportedInputPort AndAlso m_ExportedPortsRemap.ContainsKey(link.FromPort) Then
                link = New Link(m_ExportedPortsRemap(DirectCast(link.FromPort, ExportedPort)), link.ToPort)
            ElseIf TypeOf link.ToPort Is ExportedOutputPort AndAlso m_ExportedPortsRemap.ContainsKey(link.ToPort) Then
                link = New Link(link.FromPort, DirectCast(m_ExportedPortsRemap(DirectCast(link.ToPort, ExportedPort)), IInputPort))
            End If

            m_CompositeCommand.Commands.Add(New Commands.CreateLink(link))
        Next
    End Sub

    Private Sub CreateExportedPortsFromLinks()
        For Each link As Link In m_LinksToModify
            ' A link out of a selected exported port, or into the enclosing document's own port,
            ' leaves through an exported output. A link from the enclosing document, or from
            ' outside into a selected block, enters through an exported input, and the rest leave
            ' as outputs.
            If TypeOf link.FromPort Is ExportedPort AndAlso m_ExportedPortsRemap.ContainsKey(DirectCast(link.FromPort, ExportedPort)) Then
                CreateExportedOutput(New Link(m_ExportedPortsRemap(DirectCast(link.FromPort, ExportedPort)), link.ToPort))
            ElseIf link.ToPort.Block Is m_SourceDocument Then
                CreateExportedOutput(link)
            ElseIf link.FromPort.Block Is m_SourceDocument Then
                CreateExportedInput(link)
            ElseIf m_SourceSelection.Contains(link.ToPort.Block) Then
                CreateExportedInput(link)
            Else
                CreateExportedOutput(link)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates an exported input port that is placed on the left side of the composite block and binds it to the from port of the given link.
    ''' </summary>
    ''' <param name="sourceLink">A given source link that needs to transfer through the encapsulator</param>
    Private Sub CreateExportedInput(ByVal sourceLink As Link)
        ' A source already exported reuses its port, and only the link to the new target is added.
        ' The map is shared with CreateExportedOutput.
        If m_ExportedPortsSource.ContainsKey(sourceLink.FromPort) Then
            m_CompositeCommand.Commands.Add(New Commands.CreateLink(New Link(m_ExportedPortsSource(sourceLink.FromPort), sourceLink.ToPort)))
            Exit Sub
        End If

        Dim name As String = m_CompositeBlock.InputPorts.GenerateNameFromSourcePort(sourceLink.FromPort)
        Dim exportedInput As New ExportedInputPort(m_CompositeBlock, name, PortType.Numeric)

        ' For a target at (400, 100), visible input index 1 and port width 30, the port lands at
        ' (400 - 72 - 30, 100 + 24 + 12) = (298, 136).
        Dim index As Integer = sourceLink.ToPort.Block.InputPorts.GetVisiblePorts.IndexOf(sourceLink.ToPort)
        Dim x As Integer = sourceLink.ToPort.Block.Bounds.Left - CompositeBlockEncapsulator.ExportedPortsOffset - exportedInput.Width
        Dim y As Integer = sourceLink.ToPort.Block.Bounds.Top + CompositeBlockEncapsulator.BlockHeaderSize + CompositeBlockEncapsulator.GraphicalCellSize * index

        exportedInput.Location = New Point(x, y)
        exportedInput.SetBlock(m_CompositeBlock)
        m_CompositeBlock.InputPorts.Add(exportedInput)

        ' Two links replace the deleted one: exported port to inside target, and outside source to
        ' exported port.
        m_CompositeCommand.Commands.Add(New Commands.CreateLink(New Link(exportedInput, sourceLink.ToPort)))
        m_CompositeCommand.Commands.Add(New Commands.CreateLink(New Link(sourceLink.FromPort, exportedInput)))
        m_ExportedPortsSource.Add(sourceLink.FromPort, exportedInput)
    End Sub

    ''' <summary>
    ''' Creates an exported output port that is placed on the right side of the composite block and binds it to the to port of the given link.
    ''' </summary>
    ''' <param name="sourceLink">A given source link that needs to transfer through the encapsulator</param>
    Private Sub CreateExportedOutput(ByVal sourceLink As Link)
        If m_ExportedPortsSource.ContainsKey(sourceLink.FromPort) Then
            m_CompositeCommand.Commands.Add(New Commands.CreateLink(New Link(m_ExportedPortsSource(sourceLink.FromPort), sourceLink.ToPort)))
            Exit Sub
        End If

        Dim name As String = m_CompositeBlock.OutputPorts.GenerateNameFromSourcePort(sourceLink.FromPort)
        Dim exportedOutput As New ExportedOutputPort(m_CompositeBlock, name, PortType.Numeric)

        ' Placed 72 pixels right of the source block, on the row of the source port among that
        ' block's visible outputs.
        Dim index As Integer = sourceLink.FromPort.Block.OutputPorts.GetVisiblePorts.IndexOf(sourceLink.FromPort)
        Dim x As Integer = sourceLink.FromPort.Block.Bounds.Right + CompositeBlockEncapsulator.ExportedPortsOffset
        Dim y As Integer = sourceLink.FromPort.Block.Bounds.Top + CompositeBlockEncapsulator.BlockHeaderSize + CompositeBlockEncapsulator.GraphicalCellSize * index

        exportedOutput.Location = New Point(x, y)
        exportedOutput.SetBlock(m_CompositeBlock)
        m_CompositeBlock.OutputPorts.Add(exportedOutput)

        m_CompositeCommand.Commands.Add(New Commands.CreateLink(New Link(sourceLink.FromPort, exportedOutput)))
        m_CompositeCommand.Commands.Add(New Commands.CreateLink(New Link(exportedOutput, sourceLink.ToPort)))
        m_ExportedPortsSource.Add(sourceLink.FromPort, exportedOutput)
    End Sub

    Public Function Encapsulate() As CompositeBlock
        ' Persist flags are captured before Execute and restored after it, so any change the
        ' queued commands make to them is reverted.
        For Each obj As IGraphicalObject In m_SourceSelection
            Backup(obj)
        Next

        m_CompositeCommand.Execute()
        Restore()

        Return m_CompositeBlock
    End Function

    Private Sub Backup(ByVal graphicalObject As IGraphicalObject)
        If TypeOf graphicalObject Is IPersistentValue Then
            m_Backup.Add(New PersistBackup(DirectCast(graphicalObject, IPersistentValue)))
        ElseIf TypeOf graphicalObject Is CompositeBlock AndAlso DirectCast(graphicalObject, CompositeBlock).UserCustomizable Then
            Dim compositeBlock As CompositeBlock = DirectCast(graphicalObject, CompositeBlock)
            For Each shape As Shape In compositeBlock.Shapes
                Backup(shape)
            Next
        End If
    End Sub

    Private Sub Restore()
        For Each item As PersistBackup In m_Backup
            item.Restore()
        Next
    End Sub
End Class
End Namespace
