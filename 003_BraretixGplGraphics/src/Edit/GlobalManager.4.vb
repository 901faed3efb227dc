' Turns a model drawing document into graphical shapes and links, keeps the graphical link list
' and link selection in step with the model, and hands drawing requests to the image manager. Load
' clears everything and builds shapes through GetShape and AddShape. For a combined block it also
' adds one single-port shape per exported port, then walks m_Shapes so LoadLink and AddLink attach
' the links, with m_Updating set so nothing gets selected. Refresh and UpdateBaseImage shift a
' logic rectangle by the printing region's origin, scale it by Percent and widen it with
' GetAdjustedRectangleF. Link creation and reconnection are reported through the LinkCreating and
' LinkReconnected events.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Braretix.Gpl.Graphics.Edit.Drawing
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Events
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Images
Imports Braretix.Gpl.Graphics.Edit.Links
Imports Braretix.Gpl.Graphics.Edit.Mouse
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Win
Imports Shape = Braretix.Gpl.Graphics.Shapes.Shape
Imports Block = Braretix.Gpl.Graphics.Shapes.Blocks.Block
Imports InputPort = Braretix.Gpl.Graphics.Shapes.Ports.InputPort
Imports Link = Braretix.Gpl.Graphics.Shapes.Ports.Link
Imports OutputPort = Braretix.Gpl.Graphics.Shapes.Ports.OutputPort
Imports Port = Braretix.Gpl.Graphics.Shapes.Ports.Port
Imports LinkCreatingEventArgs = Braretix.Gpl.Graphics.Edit.Events.LinkCreatingEventArgs
Imports MouseEventArgs = System.Windows.Forms.MouseEventArgs

Namespace Edit
Partial Public Class GlobalManager
    Implements IDisposable

#Region "Private members"


#End Region
#Region "Internal Members"

#Region "Modifying The Chart"

    ''' <summary>
    ''' Raises the reconnection event for the links in RelinkItems, then selects every link now on
    ''' outputPort whose input port was an end of one of those links. The selection therefore
    ''' follows the moved links after the event handlers have run.
    ''' </summary>
    Private Sub RelinkOutputPortSelectedLinks(outputPort As OutputPort)
        DeselectAll()
        Dim relinkedInputPorts As New List(Of InputPort)

        ' The input ports are captured before the event is raised, so this list does not depend on
        ' what the handlers do to the links.
        For Each link As Link In RelinkItems
            relinkedInputPorts.Add(link.InputPort)
        Next
        ' The old port is the one held by m_MouseEventHolder, and the new one is the port passed
        ' in.
        ReconnectedLink(m_MouseEventHolder.Port, outputPort)

        For Each link As Link In outputPort.Links
            If (relinkedInputPorts.Contains(link.InputPort)) Then
                SelectedLinks.Add(link)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Requires port to have at least one link, because Links(0) gives the output port. Every link
    ''' leaving that output port is deleted, not only the one ending at port. The input ports those
    ''' links ended at are returned.
    ''' </summary>
    Private Function DeleteLinks(port As InputPort) As List(Of InputPort)
        Dim ports As New List(Of InputPort)
        Dim outputPort As OutputPort = port.Links(0).OutputPort
        SelectedLinks.Manual = True
        SelectedLinks.Clear()
        SelectedLinks.Manual = False
        ' Walks backwards, so the indices stay valid if deleting a link removes it from
        ' outputPort.Links.
        For i = outputPort.Links.Count - 1 To 0 Step -1
            Dim link = outputPort.Links(i)
            ports.Add(link.InputPort)
            link.LogicLink.Delete()

        Next
        ' Returns only once SelectedLinks has been emptied while DoEvents processes pending
        ' Windows messages.
        Do While SelectedLinks.Count > 0
            Application.DoEvents()
        Loop

        Return ports
    End Function

    ''' <summary>
    ''' m_Links is checked against the model link, so calling this twice for the same link adds one
    ''' graphical link. If either end port has no graphical port, nothing is added and no error is
    ''' raised.
    ''' </summary>
    Private Sub AddLink(link As Model.Shapes.Blocks.Link, Optional isSelecting As Boolean = True)
        If m_Links.Contains(link) Then Return
        Dim inputport = GetInputPort(link.ToPort)
        Dim outputPort = GetOutputPort(link.FromPort)

        If inputport IsNot Nothing AndAlso outputPort IsNot Nothing Then
            Dim li = New Shapes.Ports.Link(link, Me, inputport, outputPort, MinDistance)
            m_Links.Add(li)
            If Logger.IsTraceEnabled Then Logger.Trace($"   Link added from {inputport.Location.ToString} to {outputPort.Location.ToString}.")
            ' During Load m_Updating is True, and LoadLink passes False anyway, so loading never
            ' changes the selection. Otherwise the new link becomes the only selected link.
            If (isSelecting AndAlso Not m_Updating) Then
                DeselectAll()
                m_SelectedLinks.Add(li)
            End If
        End If
    End Sub

    Private Sub CreatingLink(inputPort As InputPort, outputPort As OutputPort)
        RaiseEvent LinkCreating(Me, New LinksCreatingEventArgs(inputPort.LogicPort, outputPort.LogicPort))

    End Sub

    ''' <summary>
    ''' A Nothing or empty list raises no event.
    ''' </summary>
    Private Sub CreatingLinks(value As List(Of LinkCreatingEventArgs))
        If value IsNot Nothing AndAlso value.Count <> 0 Then
            RaiseEvent LinkCreating(Me, New LinksCreatingEventArgs(value))
        End If

    End Sub

    Private Sub ReconnectedLink(oldPort As Port, newPort As Port)
        RaiseEvent LinkReconnected(Me, New LinkReconnectedEventArgs(oldPort, newPort, RelinkItems))

    End Sub

#End Region

#Region "Getting Touched Objects"

    ''' <summary>
    ''' Preparing to select shapes are needed
    ''' </summary>
    ''' <param name="e"></param>
    Private Sub PrepareLink(e As MouseEventArgs)
        m_ImageManager.PrepareSelectingItems(e, MousePoints)
    End Sub

    ''' <summary>
    ''' The mouse position is first corrected for scrolling, then converted out of zoom, so hit
    ''' testing runs in logic coordinates.
    ''' </summary>
    Private Function GetTouchedLink(e As MouseEventArgs, items As List(Of Shapes.Ports.Link)) As Shapes.Ports.Link
        Dim point = m_PointManager.GetPoint(m_PointManager.GetScrollPoint(e), PointConvertMode.FromZoom)
        Return GetTouchedLink(point, items)

    End Function

    ''' <summary>
    ''' Scans m_Links from last to first and appends every touched link to items. It returns the
    ''' first hit in that order, or Nothing if no link is touched. Each touched link is also brought
    ''' to the front of m_Links. The items list is only filled here, never read.
    ''' </summary>
    Private Function GetTouchedLink(e As Point, items As List(Of Shapes.Ports.Link)) As Shapes.Ports.Link
        Dim link, tlink As Shapes.Ports.Link
        link = Nothing
        For i = m_Links.Count - 1 To 0 Step -1
            tlink = m_Links(i)
            If tlink.IsTouched(e) <> MouseInShape.OutSide Then
                If link Is Nothing Then link = tlink
                m_Links.BringToFront(tlink)
                items.Add(tlink)
            End If
        Next
        Return link
    End Function

    ''' <summary>
    ''' The mouse rectangle is converted to logic coordinates first. Any link whose path intersects
    ''' that region is collected, not just links lying wholly inside it.
    ''' </summary>
    Private Function GetSelectedLinks(rectRegion As Rectangle) As LinkDictionary
        Dim region = m_PointManager.GetLogicRectangleFromMouseEvent(rectRegion)

        Dim result = New LinkDictionary(Nothing, False)
        For Each link As Link In m_Links
            If link.IntersectWith(region) Then result.Add(link)
        Next
        Return result
    End Function

#End Region
    ''' <summary>
    ''' Remove link by event of editor
    ''' </summary>
    ''' <param name="link"></param>
    Friend Sub RemoveLink(link As Model.Shapes.Blocks.Link)
        ' Both collections are looked up by the model link, and each removal is skipped when the
        ' link is absent.
        If m_SelectedLinks.Contains(link) Then m_SelectedLinks.Remove(link)
        If m_Links.Contains(link) Then m_Links.Remove(link)
    End Sub

    Private Sub ResetLinkSelectionWithKeyCondition()
        m_SelectedLinks.ClearItems()

    End Sub
#End Region


#Region "Public methods "

    ''' <summary>
    ''' True only after a page is loaded, while this manager is not disposed, and while the editor
    ''' control exists, is not disposed and has a non-zero width and height.
    ''' </summary>
    Public Function IsReadyToDraw() As Boolean
        Return m_PageLoaded AndAlso m_GraphEditor IsNot Nothing AndAlso
            Not Disposed AndAlso m_GraphEditor.Width > 0 AndAlso
                  m_GraphEditor.Height > 0 AndAlso Not m_GraphEditor.IsDisposed
    End Function

    ''' <summary>
    ''' region is in logic coordinates. It is moved relative to the printing region and scaled by
    ''' Percent. For example, region.X 120, printing X 100 and Percent 2 give X 40, and a width of
    ''' 30 becomes 60.
    ''' </summary>
    Public Sub Refresh(region As RectangleF, g As System.Drawing.Graphics)
        If m_GraphEditor.InvokeRequired Then
            ' Invoke blocks the calling thread until the UI thread has drawn, so g is still valid
            ' while it is used.
            m_GraphEditor.Invoke(New RefreshCallback(AddressOf Refresh), region, g)
            Return
        End If

        Dim loc = GetLogicPrintingRegion()

        loc = New RectangleF((region.X - loc.X) * Percent,
                             (region.Y - loc.Y) * Percent,
                             region.Size.Width * Percent,
                             region.Size.Height * Percent)
        ' The Region is disposed once drawing returns, so ImageManager.DrawImage must not keep it.
        Using reg = New Region(GetAdjustedRectangleF(loc))
            ImageManager.DrawImage(Me, reg, g)
        End Using

    End Sub

    ''' <summary>
    ''' Same conversion as Refresh, but applied to the whole visible logic window so the image
    ''' manager rebuilds its base image for that area.
    ''' </summary>
    Private Sub UpdateBaseImage()
        Dim logic = PointManager.GetLogicWindowRectangle
        Dim logicPrinting = GetLogicPrintingRegion()

        logicPrinting = New RectangleF((logic.X - logicPrinting.X) * Percent,
                                      (logic.Y - logicPrinting.Y) * Percent,
                                      logic.Size.Width * Percent,
                                      logic.Size.Height * Percent)
        Using reg = New Region(GetAdjustedRectangleF(logicPrinting))
            ImageManager.UpdateBaseImage(Me, reg)

        End Using
    End Sub

    ''' <summary>
    ''' Adds a margin of 1.5 times Percent on each side whose origin is positive, and enlarges the
    ''' size by Percent plus that margin. For example, (10, 0, 50, 20) with Percent 2 becomes (7, 0,
    ''' 55, 22). IIf evaluates both branches and returns Object, which is why CSng is needed.
    ''' </summary>
    Private Function GetAdjustedRectangleF(value As RectangleF) As RectangleF
        Dim point = New PointF(CSng(IIf(value.X > 0, 1.5 * Percent, 0)),
                               CSng(IIf(value.Y > 0, 1.5 * Percent, 0)))
        Return New RectangleF(value.X - point.X, value.Y - point.Y,
                              value.Width + Percent + point.X, value.Height + Percent + point.Y)
    End Function

    ''' <summary>
    ''' Draws the given region as is, with no thread marshalling and no coordinate conversion.
    ''' </summary>
    Public Sub Refresh(region As Region, g As System.Drawing.Graphics)
        ImageManager.DrawImage(Me, region, g)
    End Sub

    ''' <summary>
    ''' May be called from any thread; it re-enters itself on the editor's UI thread. Ports without
    ''' a graphical counterpart are ignored. Unchanged values cause no redraw. New values are stored
    ''' even before the page loads, so ForcingShowValue can draw them later.
    ''' </summary>
    Public Sub ShowValue(outputPort As IOutputPort, numericValue As Single, formattedValue As String)
        If m_GraphEditor.InvokeRequired Then
            m_GraphEditor.Invoke(New ShowValueCallback(AddressOf ShowValue), outputPort, numericValue, formattedValue)
            Return
        End If

        If m_OutputPorts.ContainsKey(outputPort) Then
            Dim port = m_OutputPorts(outputPort)
            If port.IsValueChanged(numericValue, formattedValue) Then
                port.ValueFormat = formattedValue
                port.NumericValue = numericValue
                If PageLoaded Then m_ImageManager.DrawLinkValue(port, Me)

            End If


        End If
    End Sub

    ''' <summary>
    ''' Redraws every output port value whether or not it changed, and does nothing until a page is
    ''' loaded.
    ''' </summary>
    Private Sub ForcingShowValue()
        If Not PageLoaded Then Return
        If Logger.IsDebugEnabled Then Logger.Debug("Forces to show all the output port values with editor {0}.", Index)
        For Each port As OutputPort In m_OutputPorts.Values
            m_ImageManager.DrawLinkValue(port, Me)
        Next
    End Sub

    ''' <summary>
    ''' Passing Nothing just clears every object. TickCount is in milliseconds, so the differences
    ''' are divided by 1000 for the logged seconds.
    ''' </summary>
    Public Sub Load(value As Model.IDrawingDocument)
        Dim time As Long = System.Environment.TickCount
        Dim time2 As Long = 0
        Dim totalTime As Long
        totalTime = time

        ' Keeps AddLink from changing the selection while links are being loaded.
        m_Updating = True
        ClearAllObjects()
        ' Gathers the shapes built from the document so each shape can find its neighbours
        ' afterwards. The exported-port shapes added by LoadCombinedBlock are not in this
        ' collection.
        Dim graphicalObjectCollection As Shapes.ShapeSortedCollection = New ShapeSortedCollection
        If value IsNot Nothing Then
            m_Document = value
            Size(Sizes.Page) = m_Document.PageSize
            For Each shape As Model.Shapes.Shape In value.Shapes
                graphicalObjectCollection.Add(AddShape(shape))
            Next
            If Logger.IsDebugEnabled Then
                time2 = System.Environment.TickCount
                Logger.Debug("Loaded shapes {0} with time {1} seconds ", value.Shapes.Count, (time2 - time) / 1000)
                time = time2
            End If

            If TypeOf value Is Model.Shapes.Blocks.Block Then
                LoadCombinedBlock(value)
                m_CombinedBlock = value
                If Logger.IsDebugEnabled Then
                    time2 = System.Environment.TickCount
                    Logger.Debug("Loaded CombinedBlock {0} with time {1} seconds ", m_CombinedBlock.Name, (time2 - time) / 1000)
                    time = time2
                End If
            End If


            ' Links are loaded only from the output-port side, so each model link is reached from
            ' its source. AddLink's Contains check also drops any repeat.
            For Each item In m_Shapes
                Select Case item.TypeIndex
                    Case ShapeTypes.Block, ShapeTypes.SingleInput, ShapeTypes.SingleOutput, ShapeTypes.CompressedBlock, ShapeTypes.OutGoingTag, ShapeTypes.IncomingTag
                        Dim block = CType(item.LogicObject, Model.Shapes.Blocks.Block)
                        LoadLink(block)
                    Case ShapeTypes.SingleInputPort, ShapeTypes.SingleOutputPort
                        ' Only single-port shapes whose logic port is an ExportedInputPort go to
                        ' LoadLink, and LoadLink acts on a port only if it is also an IOutputPort.
                        If TypeOf CType(item, SinglePort).GetPort().LogicPort Is ExportedInputPort Then
                            LoadLink(CType(item, SinglePort).GetPort().LogicPort)
                        End If
                End Select
                item.InitializeNeighborship(graphicalObjectCollection)
            Next

            If Logger.IsDebugEnabled Then
                time2 = System.Environment.TickCount
                Logger.Debug("Loaded links {0} with time {1} seconds ", Links.Count, (time2 - time) / 1000)
                time = time2
            End If
        End If
        m_Updating = False
        m_Switch = True
        If Logger.IsDebugEnabled Then
            time2 = System.Environment.TickCount
            Logger.Debug("Loaded the page with total time {0} seconds ", (time - totalTime) / 1000)
            time = time2
        End If

    End Sub
#End Region
    ''' <summary>
    ''' Every shape's Checked flag is cleared before any shape fills in its bounds, so the pass
    ''' starts from the same state each call. FillBoundsIncludedNeighbors appends to the shared
    ''' result list.
    ''' </summary>
    Public Function GetMinimumRectangleCollection() As List(Of Rectangle)
        Dim result As New List(Of Rectangle)
        For Each shape As Shape In m_Shapes
            shape.Checked = False
        Next
        For Each gra In m_Shapes
            gra.FillBoundsIncludedNeighbors(result)
        Next
        Return result

    End Function

#Region "Loading the page "

#Region "Loading Links "

    Private Sub LoadLink(block As Model.Shapes.Blocks.Block)
        For Each toPort As IOutputPort In block.OutputPorts
            LoadLink(toPort)

        Next
    End Sub

    ''' <summary>
    ''' Ports that are not IOutputPort are ignored. Each outgoing link is added without selecting
    ''' it.
    ''' </summary>
    Private Sub LoadLink(port As IPort)
        Dim outputPort As IOutputPort
        If TypeOf port Is IOutputPort Then
            outputPort = CType(port, IOutputPort)
            For Each link As Model.Shapes.Blocks.Link In outputPort.GetOutgoingLinks()
                AddLink(link, False)
            Next
        End If

    End Sub

#End Region
#Region "Loading Blocks"

    ''' <summary>
    ''' The naming crosses over: SingleInputPort builds a SinglePortInput from an
    ''' ExportedOutputPort, and any other type builds a SinglePortOutput from an ExportedInputPort.
    ''' port must be an ExportedPort, or the cast to read its location throws.
    ''' </summary>
    Private Function AddSinglePortBlock(port As IPort, portSize As Size, typeIndex As ShapeTypes) As Shapes.Blocks.Block
        Dim p = CType(port, ExportedPort).Location
        Dim rec = New Rectangle(p, portSize)
        Dim result As SinglePort
        If typeIndex = ShapeTypes.SingleInputPort Then
            result = New SinglePortInput(CType(port, ExportedOutputPort), Me, m_BlockRounder)

        Else
            result = New SinglePortOutput(CType(port, ExportedInputPort), Me, m_BlockRounder)

        End If

        AddShape(result)
        Return result
    End Function

    ''' <summary>
    ''' Adds one single-port shape for each exported input port and each exported output port of the
    ''' combined block, all sized from Sizes.SinglePortBlock.
    ''' </summary>
    Private Sub LoadCombinedBlock(value As Model.Shapes.Blocks.Block)
        Dim blockSize = PointManager.Size(Sizes.SinglePortBlock)
        For Each item As IInputPort In value.InputPorts
            If TypeOf item Is ExportedInputPort Then
                AddSinglePortBlock(item, blockSize, ShapeTypes.SingleOutputPort)
            End If
        Next
        For Each item As IOutputPort In value.OutputPorts
            If TypeOf item Is ExportedOutputPort Then
                AddSinglePortBlock(item, blockSize, ShapeTypes.SingleInputPort)
            End If
        Next

    End Sub

    ''' <summary>
    ''' An exported port already in condition is removed from it and gets no new shape. When both
    ''' loops finish, condition holds only entries whose ports were not found on value. Shapes
    ''' created here are appended to shapeList.
    ''' </summary>
    Private Sub LoadCombinedBlock(value As Model.Shapes.Blocks.Block, condition As Dictionary(Of ExportedPort, Shapes.Blocks.Block), shapeList As List(Of Shapes.Blocks.Block))
        Dim blockSize = m_PointManager.Size(Sizes.SinglePortBlock)
        Dim block As Shapes.Blocks.Block
        For Each item As IInputPort In value.InputPorts
            If TypeOf item Is ExportedInputPort Then
                If condition.ContainsKey(item) Then
                    condition.Remove(item)
                Else
                    block = AddSinglePortBlock(item, blockSize, ShapeTypes.SingleOutputPort)
                    If block IsNot Nothing Then
                        shapeList.Add(block)
                        block = Nothing
                    End If
                End If

            End If
        Next
        For Each item As IOutputPort In value.OutputPorts
            If TypeOf item Is ExportedOutputPort Then
                If condition.ContainsKey(item) Then
                    condition.Remove(item)
                Else
                    block = AddSinglePortBlock(item, blockSize, ShapeTypes.SingleInputPort)
                    If block IsNot Nothing Then
                        shapeList.Add(block)
                        block = Nothing
                    End If
                End If

            End If

        Next

    End Sub

#End Region

#Region "Loading Shapes"
    ''' <summary>
    ''' Returns Nothing for model objects GetShape cannot map. Only a successful add marks the
    ''' region as needing an update.
    ''' </summary>
    Private Function AddShape(shape As Model.Shapes.Shape) As Shapes.Shape
        Dim result As Shapes.Shape = GetShape(shape)
        If result IsNot Nothing Then
            AddShape(result)
            m_IsRegionNeedUpdate = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Model objects with no graphical mapping are left out, so the result can be shorter than
    ''' items.
    ''' </summary>
    Public Function GetShapes(items As List(Of Model.Shapes.IGraphicalObject)) As List(Of Shapes.Shape)
        Dim result As List(Of Shapes.Shape) = New List(Of Shapes.Shape)
        For Each item In items
            Dim shape As Shapes.Shape = GetShape(item)
            If shape IsNot Nothing Then
                result.Add(shape)
            End If

        Next
        Return result
    End Function


    ''' <summary>
    ''' Select Case True takes the first matching case. Tags and single input/output shapes are
    ''' therefore tested before the general Block case, and Block before Shape. Those special shapes
    ''' and the exported-port shapes cap the rounding at 2. Any Shape that matched none of the block
    ''' cases is cast to TextShape. Unmatched values return Nothing.
    ''' </summary>
    Public Function GetShape(value As Model.Shapes.IGraphicalObject) As Shapes.Shape
        'Can loadding more than one time to image manager

        Dim result As Shapes.Shape = Nothing
        Select Case True
            Case TypeOf value Is Model.Shapes.Blocks.IncomingTag
                result = New Shapes.Blocks.IncomingTag(CType(value, Model.Shapes.Blocks.IncomingTag), Me, Math.Min(2, m_BlockRounder))
            Case TypeOf value Is Model.Shapes.Blocks.OutgoingTag
                result = New Shapes.Blocks.OutGoingTag(CType(value, Model.Shapes.Blocks.OutgoingTag), Me, Math.Min(2, m_BlockRounder))
            Case TypeOf value Is Model.Shapes.Blocks.ISingleOutput
                result = New SingleOutput(CType(value, Model.Shapes.Blocks.Block), Me, Math.Min(2, m_BlockRounder))
            Case TypeOf value Is Model.Shapes.Blocks.ISingleInput
                result = New SingleInput(CType(value, Model.Shapes.Blocks.Block), Me, Math.Min(2, m_BlockRounder))
            Case TypeOf value Is Model.Shapes.Blocks.Block
                result = New Shapes.Blocks.Block(CType(value, Model.Shapes.Blocks.Block), Me, m_BlockRounder)
                ' A block whose model is collapsed is replaced by its collapsed form.
                If TypeOf value Is ICollapsibleBlock AndAlso CType(value, ICollapsibleBlock).Collapsed Then
                    result = CType(result, Shapes.Blocks.Block).GetCollapsedBlock

                End If
            Case TypeOf value Is Model.Shapes.Shape
                result = New Shapes.TextShape(CType(value, Model.Shapes.TextShape), Me, m_BlockRounder)
            Case TypeOf value Is Model.Shapes.Blocks.ExportedInputPort
                result = New SinglePortOutput(CType(value, Model.Shapes.Blocks.ExportedInputPort), Me, Math.Min(2, m_BlockRounder))
            Case TypeOf value Is Model.Shapes.Blocks.ExportedOutputPort
                result = New SinglePortInput(CType(value, Model.Shapes.Blocks.ExportedOutputPort), Me, Math.Min(2, m_BlockRounder))
            Case Else

        End Select
        Return result
    End Function

#End Region
#End Region
    ''' <summary>
    ''' Use to drawing the image of graphical items ,when user want to save or copy them, no background
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Function GetCursorSourceImage(value As List(Of Model.Shapes.IGraphicalObject)) As Bitmap
        ' AddingShapeToGetImageOnly stays True while the temporary shapes exist, and Finally
        ' resets it even when an error occurs. Any exception is swallowed, so the caller can get
        ' Nothing.
        Dim sourceImg As Bitmap = Nothing
        Try
            AddingShapeToGetImageOnly = True
            Dim shapeItems = GetShapes(value)
            Dim bound = Rectangle.Empty
            ' The image bound is the union of all shape bounds, starting from the first shape.
            For Each shape As Shape In shapeItems
                If bound.IsEmpty Then
                    bound = shape.GetBounds()
                Else
                    bound = Rectangle.Union(bound, shape.GetBounds())
                End If

            Next
            ' The height is raised to at least 36.
            If bound.Height < 36 Then
                bound.Height = 36
            End If

            Using img = ImageManager.GetTransparentShapeImage(shapeItems, Percent, 0.7F, bound)

                ' The transparent shape image is copied into a new bitmap of the same size, and
                ' the arrow cursor is drawn over its top-left corner.
                sourceImg = New Bitmap(img.Width, img.Height)
                Using g = System.Drawing.Graphics.FromImage(sourceImg)

                    g.DrawImage(img, Point.Empty)
                    Cursors.Arrow.Draw(g, New Rectangle(Point.Empty, Cursors.Arrow.Size))

                End Using

            End Using
            ' The shapes built here exist only to render the image and are disposed once it is
            ' drawn.
            For Each shape As Shape In shapeItems
                shape.Dispose()

            Next
            shapeItems.Clear()
        Catch ex As Exception

        Finally
            AddingShapeToGetImageOnly = False
        End Try
        Return sourceImg
    End Function


End Class
End Namespace
