' Sets up a graph editor's manager and keeps its drawing, link routing and selection in step. The
' constructor attaches the editor control, corner box and scrollbars, builds the shape, link, port
' and region collections and the helper managers, hooks key events, and applies customizable
' defaults. Redraws go through RedrawGraphEditorImage, which only invalidates the control, while
' BeginUpdate/EndUpdate bracket batches of changes. MakeLinks uses two dirty flags to rebuild
' regions and link paths lazily before painting. The mouse-driven AddLink turns a drag between
' ports or onto a block into a new, reconnected or relinked link.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Braretix.Gpl.Graphics.Edit.Interfaces
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Shapes.Comments
Imports Braretix.Gpl.Graphics.Shapes.Connectors
Imports Braretix.Gpl.Graphics.Shapes.Data
Imports Braretix.Gpl.Graphics.Shapes.Flowchart
Imports Braretix.Gpl.Graphics.Shapes.Mathematic
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Edit.Links
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Images
Imports Braretix.Gpl.Graphics.Edit.Mouse
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Collections.Generic
Imports Braretix.Gpl.Model.Creators
Imports Braretix.Gpl.Graphics.Utils
Imports Shape = Braretix.Gpl.Graphics.Shapes.Shape

Namespace Edit

Partial Public Class GlobalManager
    Implements IDisposable

#Region ".Ctors"

    Public Sub New(ByVal value As Font, ByVal graphEditor As Editor, ByVal pictureBox2 As PictureBox, ByVal hScrollbar1 As HScrollBar, ByVal vScrollbar1 As VScrollBar)
        ' The DPI is read from the editor's graphics only while it is still empty, so later
        ' instances reuse the first measured value.
        If (SystemPDI.IsEmpty) Then
            Using g As System.Drawing.Graphics = graphEditor.CreateGraphics
                SystemPDI = New PointF(g.DpiX, g.DpiY)
            End Using
        End If

        m_Font = value
        m_GraphEditor = graphEditor
        m_Corner = pictureBox2
        m_HScrollbar = hScrollbar1
        m_VScrollbar = vScrollbar1

        ' Every collection and manager is created before the key handlers and customized settings
        ' below, because those may touch the editor and its contents.
        m_Shapes = New Shapes.ShapeCollection(Me, "Shapes")
        m_Links = New LinkDictionary(Me, True)
        m_SelectedShapes = New ShapeSelectCollection("SelectedShapes")
        m_SelectedLinks = New Links.LinkSelectDictionary(Me)
        m_InputPorts = New InputPortDictionary()
        m_OutputPorts = New OutputPortDictionary()
        m_Regions = New RegionCollection(False)
        m_Fields = New Links.Fields()
        m_ShapeChangedBound = New List(Of Shape)
        m_MouseTouchedLinks = New List(Of Link)
        m_RelinkItems = New List(Of Link)
        m_UpdatingOrderShapes = New List(Of Shape)
        m_ColorManager = New Colors.ColorManager(Me)
        m_FormatManager = New Formats.FormatManager(Me)
        m_RegionManager = New Links.Regions.RegionManager(Me)
        m_PointManager = New Formats.PointManager(Me)
        m_MousePoints = New Formats.MousePoints(m_PointManager)
        m_ImageManager = New Images.ImageManager(Me)
        m_LinkManager = New LinkManager(Me, m_RegionManager)
        m_AutoLinkManager = New Links.AutoLinkManager(Me)
        ' Each manager takes the next number from the running count as its Index, so the first
        ' manager gets 1 and the second gets 2; log messages use this number to tell editors
        ' apart.
        m_Count += 1
        m_Index = m_Count

        InitPictureBoxKeyDown()

        ' Developer mode is on only when a marker file exists on the local drive; nothing else in
        ' the constructor depends on it.
        m_DeveloppingComponent = System.IO.File.Exists("C:\DeveloppingGFXGraphicsComponent.txt")

        ' The shared Instance is replaced only when it is unset or disposed, so the first live
        ' manager keeps the role until it is disposed.
        If Instance Is Nothing OrElse Instance.Disposed Then
            Instance = Me
        End If

        ' When nothing is customized, blocks get a corner rounding of 9 and shadows are painted.
        m_BlockRounder = CInt(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(GlobalManager), "DefaultBlockRounder", 9))
        m_PaintShadow = CBool(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(GlobalManager), "PaintShadow", True))

        If m_GraphEditor IsNot Nothing Then
            ' The control's current back color is the fallback, so without a customized value the
            ' color stays unchanged.
            m_GraphEditor.BackColor = DirectCast(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(GlobalManager), "BackColor", m_GraphEditor.BackColor), Color)
        End If
        m_BackGroundBorderColor = DirectCast(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(GlobalManager), "BackGroundBorderColor", m_BackGroundBorderColor), Color)

        ' BackColorStyle and PaintPort have no fallback value, so they are assigned only when a
        ' customized value exists; otherwise the fields keep their initial values.
        If (Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(GetType(GlobalManager), "BackColorStyle")) Then
            Me.BackColorStyle = CInt(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(GlobalManager), "BackColorStyle"))
        End If
        If (Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(GetType(GlobalManager), "PaintPort")) Then
            m_PaintPort = CBool(Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(GetType(GlobalManager), "PaintPort"))
        End If

    End Sub

    ''' <summary>
    ''' The handlers are kept in fields so that RemovePicKeyDownHandler can detach the exact
    ''' delegate instances that were attached here.
    ''' </summary>
    Private Sub InitPictureBoxKeyDown()
        If (m_GraphEditor IsNot Nothing) Then
            m_KeyDownHandler = New KeyEventHandler(AddressOf Pic_KeyDown)
            m_KeyUpHandler = New KeyEventHandler(AddressOf Pic_KeyUp)
            AddHandler m_GraphEditor.KeyDown, m_KeyDownHandler
            AddHandler m_GraphEditor.KeyUp, m_KeyUpHandler
        End If
    End Sub

    Private Sub RemovePicKeyDownHandler()
        If (m_GraphEditor IsNot Nothing) Then
            RemoveHandler m_GraphEditor.KeyDown, m_KeyDownHandler
            RemoveHandler m_GraphEditor.KeyUp, m_KeyUpHandler
            m_KeyDownHandler = Nothing
            m_KeyUpHandler = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The clone is read-only, has no scrollbars, and receives this manager's links, shapes and
    ''' selections through its property setters. Because it runs the constructor, it also increments
    ''' the manager count and attaches its own key handlers to the same editor.
    ''' </summary>
    Public Function Clone() As GlobalManager
        Return New GlobalManager(Me.Font, m_GraphEditor, m_Corner, Nothing, Nothing) With {.IsReadOnly = True,
            .Links = Me.Links,
            .Shapes = Me.Shapes,
            .SelectedShapes = Me.SelectedShapes,
            .SelectedLinks = Me.SelectedLinks}
    End Function
#End Region
#Region "Methods"
    ''' <summary>
    ''' Each listed port is looked up first among output ports and then among input ports, and ports
    ''' found in neither are skipped. A Nothing list clears the value and format of every known
    ''' port. The editor is redrawn in all cases, even when the list is empty.
    ''' </summary>
    Public Sub ClearValues(ByVal list As List(Of Braretix.Gpl.Model.Shapes.Blocks.IOutputPort))
        Logger.Debug("Editor {0} clears output port values", Me.Index)
        If list IsNot Nothing Then
            For Each port As Braretix.Gpl.Model.Shapes.Blocks.IPort In list
                If m_OutputPorts.ContainsKey(DirectCast(port, Braretix.Gpl.Model.Shapes.Blocks.IOutputPort)) Then
                    Dim outputPort = m_OutputPorts(DirectCast(port, Braretix.Gpl.Model.Shapes.Blocks.IOutputPort))
                    If (outputPort IsNot Nothing) Then
                        outputPort.Value = String.Empty
                        outputPort.ValueFormat = String.Empty
                    End If
                ElseIf m_InputPorts.ContainsKey(DirectCast(port, Braretix.Gpl.Model.Shapes.Blocks.IInputPort)) Then
                    Dim inputPort = m_InputPorts(DirectCast(port, Braretix.Gpl.Model.Shapes.Blocks.IInputPort))
                    If (inputPort IsNot Nothing) Then
                        inputPort.Value = String.Empty
                        inputPort.ValueFormat = String.Empty
                    End If
                End If
            Next
        Else
            For Each outputPort In m_OutputPorts.Values
                outputPort.Value = String.Empty
                outputPort.ValueFormat = String.Empty
            Next
            For Each inputPort In m_InputPorts.Values
                inputPort.Value = String.Empty
                inputPort.ValueFormat = String.Empty
            Next
        End If
        RedrawGraphEditorImage()
    End Sub


    ''' <summary>
    ''' Same as passing Nothing, which clears every input and output port.
    ''' </summary>
    Public Sub ClearValues()
        ClearValues(Nothing)
    End Sub

    ''' <summary>
    ''' Clearing the flag comes before the full redraw, so one repaint covers all changes made since
    ''' BeginUpdate.
    ''' </summary>
    Public Sub EndUpdate()
        m_Updating = False
        RedrawGraphEditorImage()
    End Sub

    ''' <summary>
    ''' Only sets the flag and does not redraw; pair each call with EndUpdate, which performs the
    ''' repaint.
    ''' </summary>
    Public Sub BeginUpdate()
        m_Updating = True
    End Sub

    ''' <summary>
    ''' Invalidates the whole client area, from the origin to the control's size.
    ''' </summary>
    Public Sub RedrawGraphEditorImage()
        If (m_GraphEditor IsNot Nothing) Then
            RedrawGraphEditorImage(New Rectangle(Point.Empty, m_GraphEditor.Size))
        End If
    End Sub

    ''' <summary>
    ''' The region is rounded to whole pixels before invalidation; for example, (2.6, 3.2, 100.4,
    ''' 50.7) becomes (3, 3, 100, 51). Invalidate only schedules a repaint. The counter exists only
    ''' to report how many repaints were requested in the debug log.
    ''' </summary>
    Public Sub RedrawGraphEditorImage(ByVal invalidRegion As RectangleF)
        If (m_GraphEditor IsNot Nothing) Then
            m_InvalideCount += 1
            If Logger.IsDebugEnabled Then Logger.Debug("Invalidate call to refresh with region {0} for editor {1} and the call count {2}", invalidRegion.ToString(), Index, m_InvalideCount)
            Me.GraphicEditor.Invalidate(Rectangle.Round(invalidRegion))

        End If
    End Sub
    ''' <summary>
    ''' Runs from painting with the current Graphics. A region update recomputes the working
    ''' rectangle and field grid, then either re-routes every link by itself (basic mode) or
    ''' rebuilds routing regions and port regions and forces a link update. A link update then
    ''' routes all links around the shapes whose bounds changed. Each flag is cleared once its work
    ''' is done, so repeated paints with nothing dirty do no routing work.
    ''' </summary>
    Public Sub MakeLinks(ByVal g As System.Drawing.Graphics)

        Dim startTime As Long = Environment.TickCount

        If m_IsRegionNeedUpdate Then
            UpdateOptimalRegionRectangle(Me.WorkingRectangle, Shapes)
            Fields.InitializeFields(Me.WorkingRectangle, Me.size(Braretix.Gpl.Graphics.Edit.Enums.Sizes.LinkPath))
            m_LinkManager.IndexPathNeedUpdate = True
            If Logger.IsDebugEnabled Then
                Dim endTime As Long = Environment.TickCount
                ' Tick counts are in milliseconds, so a difference of 1530 is logged as 1.53
                ' seconds.
                Logger.Debug("MakeLinks: Upadted region used time {0} seconds.", CType(endTime - startTime, Double) / CType(1000, Double))
                startTime = endTime
            End If
        End If

        ' In basic mode, old regions are disposed and each link computes its own path against the
        ' shapes; both flags are cleared together because no shared region data is kept.
        If m_IsBasicLinkMode <> 0 Then
            If m_IsRegionNeedUpdate OrElse m_IsLinkNeedUpdate Then
                DisposeRegions()
                For Each link In m_Links
                    link.CreatePath(m_Shapes)
                Next
                m_IsRegionNeedUpdate = False
                m_IsLinkNeedUpdate = False
            End If
        Else
            If m_IsRegionNeedUpdate Then
                DisposeRegions()
                If Logger.IsDebugEnabled Then
                    Dim endTime As Long = Environment.TickCount
                    Logger.Debug("MakeLinks: DisposeRegions used time {0} seconds.", CType(endTime - startTime, Double) / CType(1000, Double))
                    startTime = endTime
                End If

                ' The previous regions were disposed just above, so the collection must be
                ' replaced before port regions are assigned to the shapes.
                m_Regions = m_RegionManager.GetRegionCollection
                If Logger.IsDebugEnabled Then
                    Dim endTime As Long = Environment.TickCount
                    Logger.Debug("MakeLinks: GetRegionCollection used time {0} seconds.", CType(endTime - startTime, Double) / CType(1000, Double))
                    startTime = endTime

                End If

                m_RegionManager.SetPortRegionCollections(m_Shapes, m_Regions)
                m_IsRegionNeedUpdate = False
                ' New regions make every existing path stale, so a link update is forced in this
                ' same call.
                m_IsLinkNeedUpdate = True
                If Logger.IsDebugEnabled Then
                    Dim endTime As Long = Environment.TickCount
                    Logger.Debug("MakeLinks: Upadted port region used time {0} seconds.", CType(endTime - startTime, Double) / CType(1000, Double))
                    startTime = endTime

                End If
            End If
            If m_IsLinkNeedUpdate Then
                InitializePortValue()
                ' The union of changed shape bounds is built before routing and disposed by Using
                ' once MakeLinks on the link manager returns.
                Using shapeRegion As Region = GetShapeRegion(ShapeChangedBound)
                    m_Fields.UpdateShapesOnFields(Me, Me.m_Shapes)
                    If Logger.IsDebugEnabled Then
                        Dim endTime As Long = Environment.TickCount
                        Logger.Debug("MakeLinks: Upadted shapes on fields used time {0} seconds.", CType(endTime - startTime, Double) / CType(1000, Double))
                        startTime = endTime
                    End If
                    m_LinkManager.MakeLinks(g, m_Regions, m_Links, shapeRegion)
                    m_IsLinkNeedUpdate = False
                End Using
                ' The timer is reset so that the next log entry measures only the clearing of the
                ' changed-shape list.
                startTime = Environment.TickCount
                ' Cleared only after routing, so shapes that change during the next edit start a
                ' fresh dirty area.
                ShapeChangedBound.Clear()
                If Logger.IsDebugEnabled Then
                    Dim endTime As Long = Environment.TickCount
                    Logger.Debug("MakeLinks: Shape Changed Bound clear used time {0} seconds.", CType(endTime - startTime, Double) / CType(1000, Double))
                    startTime = endTime

                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Starts with a region declaration and appends each link's PrintCreateRegion text, followed by
    ''' a line break. With no links, only the declaration is returned.
    ''' </summary>
    Public Function GetCodeToCreateLinkRegion() As String
        Dim code As String = "Dim region as new Region(""Rectangle.Empty"")"
        For Each link In Me.Links
            code = code & String.Format("{0}{1}", link.PrintCreateRegion, Environment.NewLine)
        Next

        Return code
    End Function

    ''' <summary>
    ''' The tests run in order: Equal is checked first, because equal intervals would also pass both
    ''' inclusion tests. Touching ends count as no intersection. Examples: (2,5) against (5,9) gives
    ''' NoIntersection, (3,4) against (2,5) gives FirstIncludedInSecond, (1,6) against (2,5) gives
    ''' SecondIncludedInFirst, and (1,4) against (2,5) gives Else.
    ''' </summary>
    Private Function GetIntervalWithInIntervalStatus(ByVal valueMin As Integer, ByVal valueMax As Integer, ByVal rangeMin As Integer, ByVal rangeMax As Integer) As IntervalStatus
        If valueMin = rangeMin AndAlso valueMax = rangeMax Then
            Return IntervalStatus.Equal
        ElseIf valueMin >= rangeMax OrElse rangeMin >= valueMax Then
            Return IntervalStatus.NoIntersection
        ElseIf valueMax <= rangeMax AndAlso valueMin >= rangeMin Then
            Return IntervalStatus.FirstIncludedInSecond
        ElseIf valueMax >= rangeMax AndAlso valueMin <= rangeMin Then
            Return IntervalStatus.SecondIncludedInFirst
        Else
            Return IntervalStatus.Else
        End If
    End Function

    Private Function GetShapeRegion(ByVal shapes As List(Of Braretix.Gpl.Graphics.Shapes.Shape)) As Region
        ' A new Region covers everything, so it is emptied before the bounds are added; an empty
        ' list returns an empty region. The caller owns the result and must dispose it.
        Dim shapeRegion As New Region
        shapeRegion.MakeEmpty()
        For Each shape As Shape In shapes
            shapeRegion.Union(shape.GetBounds)
        Next

        Return shapeRegion
    End Function

    ''' <summary>
    ''' Passing Nothing while shapes are selected makes the first selected shape the master. The old
    ''' master's flag is cleared, the new one's flag is set, and the event is raised only when the
    ''' master actually changes. For example, deselecting master A while B is still first in the
    ''' selection moves the master flag to B.
    ''' </summary>
    Private Sub ChangeSelectedMasterShape(ByVal value As Shape)
        Dim newMasterShape As Shape = value
        Dim oldMasterShape As Shape = m_SelectedShape
        m_SelectedShape = value
        If m_SelectedShape Is Nothing AndAlso m_SelectedShapes.Count > 0 Then
            m_SelectedShape = m_SelectedShapes.Item(0)
            newMasterShape = m_SelectedShape
        End If
        If Not newMasterShape Is oldMasterShape Then
            If Not oldMasterShape Is Nothing Then
                oldMasterShape.SelectedMaster = False
            End If
            If Not newMasterShape Is Nothing Then
                newMasterShape.SelectedMaster = True
            End If
            RaiseEvent SelectedMasterChanged(Me, New Events.SelectMasterChangedEventArgs(newMasterShape, oldMasterShape))
        End If
    End Sub

    Private Sub InitializePortValue()
    End Sub
    ''' <summary>
    ''' Only links marked as physical connections are added, both outgoing and incoming. The logged
    ''' counts include every link of the block, not just those added.
    ''' </summary>
    Private Sub ReloadBlockLinks(ByVal block As Model.Shapes.Blocks.Block)
        Dim startTime As Long = Environment.TickCount
        For Each link As Model.Shapes.Blocks.Link In block.OutgoingLinks
            If link.IsPhysicalConnection Then
                AddLink(link, False)
            End If
        Next
        For Each link As Model.Shapes.Blocks.Link In block.IncomingLinks
            If link.IsPhysicalConnection Then
                AddLink(link, False)
            End If
        Next
        If Logger.IsDebugEnabled Then
            Dim endTime As Long = Environment.TickCount
            Logger.Debug(" ReloadBlockLinks Added link OutgoingLinks {0} and IncomingLinks {1} to block {2} used time {3} seconds", block.OutgoingLinks.Count, block.IncomingLinks.Count, block.Name, CDbl(endTime - startTime) / 1000)

        End If
    End Sub
    ''' <summary>
    ''' Nothing and disposed shapes, ports or links are invalid, while other object types count as
    ''' valid. Any exception raised during the check also yields False.
    ''' </summary>
    Private Function IsObjectValid(ByVal obj As Object) As Boolean
        Try
            If obj Is Nothing Then
                Return False
            End If
            Select Case True
                Case TypeOf obj Is Shape
                    Return Not (CType(obj, Shape).Disposed)
                Case TypeOf obj Is Port
                    Return Not (CType(obj, Port).Disposed)
                Case TypeOf obj Is Link
                    Return Not (CType(obj, Link).Disposed)
                Case Else
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Called with the mouse position and drag distance when a link drag ends. The hovered object
    ''' becomes the target: a block is resolved to its nearest port. The target port and the held
    ''' port then decide whether a link is created, reconnected or relinked.
    ''' </summary>
    Private Sub AddLink(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal movedDistance As Integer)
        Dim mouseRegion As MouseRegionEventArgs = GetRegionType(e, False)
        Dim obj As Object = mouseRegion.Object
        ' The Region bit only marks that the mouse is over a shape area, so it is stripped before
        ' the index is matched against exact port values.
        If (mouseRegion.Index And MouseInShape.Region) > 0 Then
            mouseRegion.Index = mouseRegion.Index And Not MouseInShape.Region
            If IsObjectValid(obj) Then
                Dim tempIndex = mouseRegion.Object.TypeIndex
                ' Dropping on a port of the same kind as the held one is treated as dropping on
                ' that port's block, so the nearest suitable port is looked up below.
                If (tempIndex = ShapeTypes.InputPort OrElse tempIndex = ShapeTypes.OutputPort) AndAlso mouseRegion.Object.TypeIndex = m_MouseEventHolder.Object.TypeIndex Then
                    obj = CType(obj, Port).Parent
                End If
                tempIndex = obj.TypeIndex

                If Not (tempIndex = ShapeTypes.InputPort OrElse tempIndex = ShapeTypes.OutputPort) AndAlso (IsObjectValid(MouseRegionEventArgs.Object)) Then
                    Dim ownerShape As Shape = CType(MouseRegionEventArgs.Object, Port).Parent
                    If ownerShape.Index = obj.Index Then
                        ' A short drag that ends on the block owning the start port is cancelled.
                        ' For example, with a block width of 80 the threshold is 40, so a move of
                        ' 30 clears the target and a move of 50 keeps it.
                        If ownerShape.Size.Width \ 2 >= movedDistance Then
                            mouseRegion.Index = mouseRegion.Index And CType(0, MouseInShape)
                            obj = Nothing
                        End If
                    End If
                End If
            End If
            If IsObjectValid(obj) AndAlso (TypeOf obj Is Shapes.Blocks.Block) Then
                Dim newPoint As Point = PointManager.WindowToPage(e)
                ' The held object's type is passed to pick a port on the block, and the mouse
                ' index is rewritten to InputPort or OutputPort to match the port found, so the
                ' Select below treats it like a direct drop.
                Dim port2 As Shapes.Shape = DirectCast(obj, Shapes.Blocks.Block).GetNearestPort(CType(m_MouseEventHolder.Object.TypeIndex, Edit.Enums.ShapeTypes), newPoint)
                If port2 IsNot Nothing Then
                    obj = port2
                    mouseRegion.Index = CType(IIf(port2.TypeIndex = ShapeTypes.InputPort, MouseInShape.InputPort, MouseInShape.OutputPort), MouseInShape)
                End If
            End If
        End If
        If IsObjectValid(MouseRegionEventArgs.Object) Then
            Select Case mouseRegion.Index
                Case MouseInShape.InputPort
                    If TypeOf obj Is InputPort Then
                        ' Repaints are held and selection changes are made manual while links are
                        ' created and selected. EndUpdate then does one redraw before manual mode
                        ' is switched off.
                        Me.BeginUpdate()
                        Me.SelectedLinks.Manual = True
                        ' The CreatingRegionLeftInput bit is masked off so that the held index
                        ' compares equal to a plain port or link-end value.
                        Dim areaPort As MouseInShape = m_MouseEventHolder.Index And Not MouseInShape.CreatingRegionLeftInput
                        Select Case areaPort
                            Case MouseInShape.OutputPort
                                If TypeOf m_MouseEventHolder.Object Is OutputPort Then
                                    DeselectAll()
                                    CreatingLink(CType(obj, InputPort), CType(m_MouseEventHolder.Object, OutputPort))
                                End If
                            Case MouseInShape.LinkMovingSideInput
                                ' A link end dragged onto an input port is reconnected only if
                                ' that input port has no links yet.
                                If TypeOf m_MouseEventHolder.Object Is OutputPort AndAlso CType(obj, InputPort).Links.Count = 0 Then
                                    DeselectAll()
                                    ReconnectedLink(m_MouseEventHolder.Port, CType(obj, Port))
                                End If
                        End Select
                        ' Every link on the target input port ends up selected, whether it is new,
                        ' reconnected or already there.
                        For Each link As Link In CType(obj, InputPort).Links
                            Me.SelectedLinks.Add(link)
                        Next
                        Me.EndUpdate()
                        Me.SelectedLinks.Manual = False
                    End If
                    Exit Sub
                Case MouseInShape.OutputPort

                    If TypeOf obj Is OutputPort Then
                        Me.BeginUpdate()
                        Me.SelectedLinks.Manual = True
                        Dim areaPort As MouseInShape = m_MouseEventHolder.Index And Not MouseInShape.CreatingRegionLeftInput
                        Select Case areaPort
                            Case MouseInShape.InputPort
                                If TypeOf m_MouseEventHolder.Object Is InputPort Then
                                    DeselectAll()
                                    CreatingLink(CType(m_MouseEventHolder.Object, InputPort), CType(obj, OutputPort))
                                End If
                                For Each link As Link In CType(m_MouseEventHolder.Object, InputPort).Links
                                    Me.SelectedLinks.Add(link)
                                Next
                            Case MouseInShape.LinkMovingSideOutput
                                ' Dropping on the held link's own output port changes nothing; any
                                ' other output port takes over the selected links.
                                If TypeOf m_MouseEventHolder.Object Is InputPort AndAlso Not CType(obj, OutputPort).Equals(m_MouseEventHolder.Port) Then
                                    RelinkOutputPortSelectedLinks(CType(obj, OutputPort))
                                End If
                        End Select
                        Me.EndUpdate()
                        Me.SelectedLinks.Manual = False
                    End If
                    Exit Sub
            End Select
            ' Reached only when the drop was on neither kind of port, since both port cases exit
            ' early; the redraw then happens only while a link is still being drawn.
            If ImageManager.Linking Then
                RedrawGraphEditorImage()
            End If
        End If
    End Sub
#End Region
End Class
End Namespace
