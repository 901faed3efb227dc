' Draws a block shape on the editing surface and keeps its graphical input and output ports in
' step with a logic block from the model. The model-based constructor sizes the header and bottom
' from the global port cell height, builds one graphical port per visible model port, and sets the
' model block's Tag back to the shape; afterwards the model's PortsChanged and PropertyChanged
' events drive port rebuilding, snapping, moving and collapse toggling. Port positions are derived
' from the shape's location, header height and width, so every move or resize ends in
' UpdatePortLocation. Each graphical port is registered both in this shape's own lists and in the
' global manager's dictionaries keyed by model port, and removal and disposal go through both. A
' block may hold a counterpart in ReferencedBlock, such as a CollapsedBlock, which receives the
' same port updates and whose bounds follow this one.
Namespace Shapes.Blocks

    ''' <summary>
    ''' Block graphic representation
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Block
        Inherits Shape

        Private m_TypeIndex As Edit.Enums.ShapeTypes = Edit.Enums.ShapeTypes.Block ' default index for shape

        ''' <summary>
        ''' Order matters: the port at index i sits i port-cell heights below the header in
        ''' AddPorts, UpdatePorts and UpdatePortLocation, and PaintPortList draws names in the same
        ''' order, so row i of inputs lines up with row i of outputs.
        ''' </summary>
        Private m_InputPorts As New List(Of Ports.Port) ' list of inputports
        Private m_OutputPorts As New List(Of Ports.Port) ' list of outputports
        ''' <summary>
        ''' Declared WithEvents so the PortsChanged and PropertyChanged handlers below are attached;
        ''' assigning Nothing in Dispose detaches them from the old model object.
        ''' </summary>
        Private WithEvents m_LogicBlock As Model.Shapes.Blocks.Block
        ''' <summary>
        ''' Holds each link at most once because AddLink and RemoveLink check Contains first; its
        ''' count is reported as LinkDegree.
        ''' </summary>
        Private m_Links As New List(Of Ports.Link) ' logic links
        ''' <summary>
        ''' Counterpart shape: UpdatePorts forwards to it, UpdateBounds copies its width and offset
        ''' location, and Dispose disposes it too.
        ''' </summary>
        Private m_ReferencedBlock As Block = Nothing
        ''' <summary>
        ''' Offset read by the counterpart's UpdateBounds, which places itself at this block's
        ''' location plus this delta.
        ''' </summary>
        Private m_DeltaLocation As Point
        ''' <summary>
        ''' Set by the constructor only when the model block implements ICollapsibleBlock.
        ''' </summary>
        Private m_Collapsible As Boolean = False
        ''' <summary>
        ''' While True, UpdateBounds does nothing; the PortsChanged handler raises it on the
        ''' counterpart for the duration of this block's own UpdatePorts and lowers it afterwards.
        ''' </summary>
        Private m_Manual As Boolean ' is the referencing block responsibility ?

#Region " Properties "

#Region " Interface "

        ''' <summary>
        ''' Is the referencing block responsibility
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property Manual() As Boolean
            Get
                Return Me.m_Manual
            End Get
            Set(ByVal value As Boolean)
                Me.m_Manual = value
            End Set
        End Property

        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property Collapsible() As Boolean
            Get
                Return Me.m_Collapsible
            End Get
            Protected Set(ByVal value As Boolean)
                Me.m_Collapsible = value
            End Set
        End Property

        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property DeltaLocation() As Point
            Get
                Return Me.m_DeltaLocation
            End Get
            Protected Set(ByVal value As Point)
                Me.m_DeltaLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Referenced block
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property ReferencedBlock() As Block
            Get
                Return Me.m_ReferencedBlock
            End Get
            Friend Set(ByVal value As Block)
                Me.m_ReferencedBlock = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Links of the block
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Links() As List(Of Ports.Link)
            Get
                ' Returns the live list, not a copy, so adding to it directly bypasses the
                ' duplicate check and the LinkDegree notification in AddLink.
                Return Me.m_Links
            End Get
        End Property

        ''' <summary>
        ''' list of inputports
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property InputPorts() As List(Of Ports.Port)
            Get
                ' UpdateInputPorts clears this list and then replaces it with a new one, so a
                ' reference a caller kept from before a ports update ends up empty.
                Return Me.m_InputPorts
            End Get
        End Property

        ''' <summary>
        ''' list of outputports
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property OutputPorts() As List(Of Ports.Port)
            Get
                ' Same as InputPorts: UpdateOutputPorts clears and replaces the list, so held
                ' references go empty after a ports update.
                Return Me.m_OutputPorts
            End Get
        End Property

        ''' <summary>
        ''' Logic Block
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <ComponentModel.Browsable(False)> _
        <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property LogicBlock() As Model.Shapes.Blocks.Block
            Get
                ' Casts the base LogicObject rather than reading m_LogicBlock; DirectCast throws
                ' InvalidCastException if the logic object is some other model shape.
                Return DirectCast(Me.LogicObject, Model.Shapes.Blocks.Block)
            End Get
        End Property

#End Region

#Region " Interface "

        ''' <summary>
        ''' Return the number of links of the block
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Friend ReadOnly Property LinkDegree() As Integer
            Get
                Return Me.m_Links.Count
            End Get
        End Property

        ''' <summary>
        ''' Overrides the base width limit with the fixed value 996.
        ''' </summary>
        Protected Overrides ReadOnly Property MaximumWidth() As Integer
            Get
                Return 996
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Create ports for the block shape
        ''' </summary>
        ''' <param name="block"></param>
        ''' <param name="manager"></param>
        ''' <remarks></remarks>
        Private Sub AddPorts(ByVal block As Model.Shapes.Blocks.Block, _
                             ByVal manager As Edit.GlobalManager)

            '' default value
            Dim clientLocation As Point = GetClientLocation(Me.Location, Me.HeaderHeight, 0.0!)
            ' Size is a structure, so blockSize is a local copy; the snapped width and recomputed
            ' height only take effect when written back through Me.Size.
            Dim blockSize = Me.Size
            ' Vertical step between consecutive port rows.
            Dim cellH As Integer = manager.Size(Edit.Enums.Sizes.Port).Height
            ' Starts at the top-left of the client area just below the header, one port cell in
            ' size; the loops below move it down row by row.
            Dim rect As New Rectangle(clientLocation, Me.GlobalManager.Size(Edit.Enums.Sizes.Port))

            '' get the corrected width
            blockSize.Width = manager.PointManager.GetSnapValue(blockSize.Width)

            ' calcul the inputport list of the bloc
            For Each port As Model.Shapes.Blocks.IInputPort In block.InputPorts.GetVisiblePorts
                ' Each port is built from the current rect; with location (100,50), header 32 and
                ' cell height 16, the first input sits at y 82 and the second at y 98.
                Dim gPort As New Ports.InputPort(port, rect, Me, manager)
                ' If the manager already holds a graphical port for this model port, registration
                ' returns early and gPort is not added to the local list, yet the row below is
                ' still advanced.
                Me.AddToInputPortLists(port, gPort, manager)
                rect.Y += cellH
            Next

            ' calcul the outputport list of the bloc
            rect.X += (blockSize.Width - CInt(Me.GlobalManager.Size(Edit.Enums.Sizes.Port).Width))
            ' Output column: X moves right by the snapped width minus one port width so outputs
            ' hug the right edge, and Y resets to the client top so outputs share rows with
            ' inputs; width 160 and port width 16 give x = 100 + 144 = 244.
            rect.Y = clientLocation.Y

            For Each port As Model.Shapes.Blocks.IOutputPort In block.OutputPorts.GetVisiblePorts
                Dim gPort As New Ports.OutputPort(port, rect, Me, manager)
                Me.AddToOutputPortLists(port, gPort, manager)
                rect.Y += cellH
            Next


            ' Only the plain Block type has its height recomputed here; derived shapes passing
            ' another type index keep the size they were given.
            If Me.TypeIndex = Edit.Enums.ShapeTypes.Block Then

                ' Number of rows is the larger port count; 3 inputs and 5 outputs give 5. IIf
                ' evaluates both arms, which is harmless with plain counts.
                Dim portCount As Integer = CInt(IIf(Me.m_InputPorts.Count > Me.m_OutputPorts.Count, Me.m_InputPorts.Count, Me.m_OutputPorts.Count))

                '' get the corrected height
                blockSize.Height = Me.HeaderHeight + Me.BottomHeight + portCount * cellH
                ' Example: header 32, bottom 16, cell 16 and 5 rows give a height of 32 + 16 + 80
                ' = 128, written back together with the snapped width.
                Me.Size = blockSize

            End If

        End Sub


        ''' <summary>
        ''' Builds a shape without a model block, so no ports are created and no model events are
        ''' handled because m_LogicBlock stays Nothing.
        ''' </summary>
        Public Sub New(ByVal rect As Rectangle, ByVal manager As Edit.GlobalManager, _
                       ByVal rounder As Integer, ByVal typeIndex As Edit.Enums.ShapeTypes)
            MyBase.New(rect, manager, rounder, typeIndex)
        End Sub

        ''' <summary>
        ''' Fixes the type to Block, which makes AddPorts recompute the height from the port rows.
        ''' </summary>
        Public Sub New(ByVal block As Model.Shapes.Blocks.Block, _
                       ByVal manager As Edit.GlobalManager, _
                       ByVal rounder As Integer)
            Me.New(block, manager, rounder, Edit.Enums.ShapeTypes.Block)
        End Sub

        ''' <summary>
        ''' Main constructor: derived shapes pass their own type index, which skips the height
        ''' recalculation and the plain-block painting.
        ''' </summary>
        Protected Sub New(ByVal block As Model.Shapes.Blocks.Block, _
                          ByVal manager As Edit.GlobalManager, _
                          ByVal rounder As Integer, _
                          ByVal typeIndex As Edit.Enums.ShapeTypes)

            ' The base shape receives the model block's color.
            MyBase.New(block, manager, rounder, typeIndex, block.Color)

            '' collapsible ?
            Me.Collapsible = TypeOf block Is Model.Shapes.Blocks.ICollapsibleBlock

            ' The header is two port rows tall, holding the name and programmatic name drawn by
            ' PaintNames, and the bottom one row, holding ExtraInformation; both must be set
            ' before AddPorts because port Y depends on HeaderHeight.
            Me.HeaderHeight = 2 * manager.Size(Edit.Enums.Sizes.Port).Height
            Me.BottomHeight = manager.Size(Edit.Enums.Sizes.Port).Height

            '' link the logic object
            Me.m_LogicBlock = block

            If Me.LocationNeedUpdate Then
            End If
            '' update shape layout
            Me.LocationUpdate()

            '' redefine the block list for update times
            '' add ports to the block shape
            Me.AddPorts(block, manager)

            '' add a link between logic objects and shape in order to update shape as a
            '' result of a ModelDidChangeEvent - two way interface -
            block.Tag = Me

        End Sub

        ''' <summary>
        ''' Remove all port properties
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub RemovePorts()

            '' Avoid memory leaking
            If Not Me.GlobalManager Is Nothing Then

                ' remove all ports

                For Each iPort As Ports.InputPort In Me.m_InputPorts
                    ' Unregisters by graphical port before disposing it; if GlobalManager is
                    ' Nothing the whole removal is skipped and the lists keep their ports.
                    Me.GlobalManager.RemoveInputPort(iPort)
                    iPort.Dispose()
                Next

                For Each oPort As Ports.OutputPort In Me.m_OutputPorts
                    Me.GlobalManager.RemoveOutputPort(oPort)
                    oPort.Dispose()
                Next

                ' Clearing happens after the loops because changing a List during For Each would
                ' throw InvalidOperationException.
                Me.m_InputPorts.Clear()
                Me.m_OutputPorts.Clear()

            End If

        End Sub

        ''' <summary>
        ''' Return the region of the port
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetInputPortRegion(ByVal value As Ports.InputPort) As Edit.Links.Regions.RegionRectangle

            Dim result As Edit.Links.Regions.RegionRectangle = Nothing

            ' Only ports owned by this block are looked up; any other port yields Nothing.
            If Me.m_InputPorts.Contains(value) Then
                Dim portPoint As Point = value.Location
                portPoint.X -= Me.GlobalManager.Size(Edit.Enums.Sizes.Intersection).Width
                ' The probe point lies left of the port by the intersection width and halfway down
                ' it; port at (100,82), size 16x16 and intersection width 4 give (96,90). The
                ' first region in InputRegionCollection containing it wins.
                portPoint.Y += value.Size.Height \ 2

                For Each region As Edit.Links.Regions.RegionRectangle In Me.InputRegionCollection
                    If region.IsVisible(portPoint) Then
                        result = region
                        Exit For
                    End If
                Next

            End If

            Return result

        End Function

        ''' <summary>
        ''' Output counterpart of GetInputPortRegion: returns Nothing for a port this block does not
        ''' own, otherwise the first output region containing the probe point.
        ''' </summary>
        Friend Function GetOutputPortRegion(ByVal value As Ports.OutputPort) As Edit.Links.Regions.RegionRectangle

            Dim result As Edit.Links.Regions.RegionRectangle = Nothing

            If Me.m_OutputPorts.Contains(value) Then
                Dim portPoint As Point = Point.Round(value.PortLocation)
                ' Probe lies right of the rounded port location by half of Link.MinDistance;
                ' PortLocation (243.6, 89.4) and MinDistance 10 give (249, 89).
                portPoint.X += (Ports.Link.MinDistance \ 2)

                For Each region As Edit.Links.Regions.RegionRectangle In Me.OutputRegionCollection
                    If region.IsVisible(portPoint) Then
                        result = region
                        Exit For
                    End If
                Next

            End If

            Return result

        End Function

        ''' <summary>
        ''' Add a link to the block
        ''' </summary>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Friend Sub AddLink(ByVal value As Ports.Link)

            ' A duplicate is ignored and raises no notification; otherwise LinkDegree is reported
            ' as old count and new count, for example 2 then 3.
            If Not Me.m_Links.Contains(value) Then
                Me.m_Links.Add(value)
                OnPropertyChanged(Me, New Model.PropertyChangedEventArgs(Me, "LinkDegree", Me.m_Links.Count - 1, Me.m_Links.Count))
            End If

        End Sub

        ''' <summary>
        ''' Remove a link into the block
        ''' </summary>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Friend Sub RemoveLink(ByVal value As Ports.Link)

            ' Unknown links are ignored silently; on removal the event reports, for example, 3
            ' then 2.
            If Me.m_Links.Contains(value) Then
                Me.m_Links.Remove(value)
                OnPropertyChanged(Me, New Model.PropertyChangedEventArgs(Me, "LinkDegree", Me.m_Links.Count + 1, Me.m_Links.Count))
            End If

        End Sub

        ''' <summary>
        ''' Implements IDisposable
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Dispose()

            ' The base is disposed first, then ports are unregistered and disposed, then region
            ' collections are released.
            MyBase.Dispose()

            '' remove physical model
            Me.RemovePorts()
            Me.DisposeRegionCollections()

            '' remove the link
            If Not Me.m_LogicBlock Is Nothing Then
                ' Clearing Tag drops the model block's pointer back to this shape, and clearing
                ' the WithEvents field detaches both model event handlers.
                Me.m_LogicBlock.Tag = Nothing
                Me.m_LogicBlock = Nothing
            End If
            Me.m_Links.Clear()

            If Not Me.ReferencedBlock Is Nothing Then
                ' The counterpart is disposed as well unless it already reports itself disposed.
                If Not Me.ReferencedBlock.Disposed Then Me.ReferencedBlock.Dispose()
            End If

        End Sub

        ''' <summary>
        ''' Remove all ports.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveAllPorts()

            '' remove logicals objects into the block
            For Each port As Model.Shapes.Blocks.IInputPort In Me.LogicBlock.InputPorts.GetVisiblePorts
                ' Walks the model block's visible ports, not the local list, and disposes whatever
                ' graphical port the manager holds for each; a local port whose model port is no
                ' longer visible is only dropped from the list below. Requires LogicBlock to be
                ' set.
                Me.RemoveFromInputPortLists(port, Me.GlobalManager)
            Next

            Me.m_InputPorts.Clear()

            For Each port As Model.Shapes.Blocks.IOutputPort In Me.LogicBlock.OutputPorts.GetVisiblePorts
                Me.RemoveFromOutputPortLists(port, Me.GlobalManager)
            Next

            Me.m_OutputPorts.Clear()

        End Sub

        ''' <summary>
        ''' Number of port rows, the larger of the two counts; PaintBlock uses it for the client
        ''' background height.
        ''' </summary>
        Private Function GetMaxPortNumber() As Integer
            Return CInt(IIf(Me.m_InputPorts.Count > Me.m_OutputPorts.Count, Me.m_InputPorts.Count, Me.m_OutputPorts.Count))
        End Function

        ''' <summary>
        ''' Draw only names part
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="location"></param>
        ''' <param name="cellWidth"></param>
        ''' <param name="cellHeight"></param>
        ''' <param name="border"></param>
        ''' <remarks></remarks>
        Private Sub PaintNames(ByVal g As System.Drawing.Graphics, ByVal location As Point, _
                               ByVal cellWidth As Integer, ByVal cellHeight As Integer, _
                               ByVal border As Integer)

            '' draw blocks names
            If Me.HeaderHeight > 1 Then

                ' The name text starts right of an image column that is the image width plus twice
                ' the margin; image width 16 and GetImageMargin 3 give a margin of 2 and W = 20,
                ' so cellWidth 158 leaves 138 for text.
                Dim imWidth As Integer = Me.GlobalManager.Size(Edit.Enums.Sizes.Image).Width

                Dim imageMargin As Integer = Me.GetImageMargin - 1

                Dim W As Integer = imWidth + 2 * imageMargin

                Dim cellW As Integer = cellWidth - W

                Dim rect As New Rectangle(location.X + W, location.Y + imageMargin, cellW, cellHeight)

                '' Drawing header text using default mode
                Using headerBrush As New SolidBrush(If(Braretix.[Shared].Runtime.CustomizablePropertyManager.Exists(GetType(Block), "HeadTextColor"), System.Drawing.Color.FromArgb(255 - Me.BackColor.R, 255 - Me.BackColor.G, 255 - Me.BackColor.B), Me(Edit.Enums.Colors.ShapeFore)))

                    ' When the customizable HeadTextColor property exists the brush inverts each
                    ' back color channel, for example (200,220,255) becomes (55,35,0); otherwise
                    ' the shape fore color is used. The name is drawn bold, then the programmatic
                    ' name one row lower less 3 borders, 13 pixels with cell 16 and border 1.
                    g.DrawString(Me.GetLogicShape.Name, Me.GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Bold), headerBrush, rect, Me.GlobalManager.FormatManager(Edit.Enums.Formats.Header))

                    rect.Y += cellHeight - 3 * border
                    g.DrawString(Me.GetLogicShape.ProgrammaticName, Me.GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal), headerBrush, rect, Me.GlobalManager.FormatManager(Edit.Enums.Formats.Header))

                End Using



            End If

        End Sub

        ''' <summary>
        ''' Base logic object typed as a model shape, giving Name and ProgrammaticName for painting
        ''' and sizing.
        ''' </summary>
        Private Function GetLogicShape() As Model.Shapes.Shape
            Return Me.LogicObject
        End Function

        ''' <summary>
        ''' Main block body paint routine
        ''' </summary>
        ''' <param name="g">Graphical surface</param>
        ''' <param name="IsPaintSelectedContour"></param>
        ''' <remarks></remarks>
        Public Overrides Sub Paint(ByVal g As System.Drawing.Graphics, _
                                   ByVal IsPaintSelectedContour As Boolean, _
                                   ByVal paintShadow As Boolean, _
                                   ByVal paintZoom As Boolean)

            ' In zoom mode the base painting is skipped entirely and only the outline and header
            ' strip from PaintZoom are drawn.
            If Not paintZoom Then
                MyBase.Paint(g, IsPaintSelectedContour, paintShadow, paintZoom)
                Return
            End If

            Me.PaintZoom(g)

        End Sub

        Protected Overrides Sub PaintOnBody(ByVal g As System.Drawing.Graphics, _
                                            ByVal paintZoom As Boolean)

            ' The base body is painted first so the header text, port names and lines from
            ' PaintBlock land on top of it.
            MyBase.PaintOnBody(g, paintZoom)

            Me.PaintBlock(g)

        End Sub

        Private Sub PaintZoom(ByVal g As System.Drawing.Graphics)

            Dim rect = Me.GetBounds
            ' A white back color is replaced by LightGray for the zoom outline and header fill;
            ' any other color is used as is.
            Dim zoomColor As Color = If(Me.BackColor.Equals(System.Drawing.Color.White), System.Drawing.Color.LightGray, Me.BackColor)

            g.DrawRectangle(Me.Pen(zoomColor), rect)

            ' Only the plain Block type gets its header strip filled, HeaderHeight tall from the
            ' top of the bounds.
            If Me.TypeIndex = Edit.Enums.ShapeTypes.Block Then
                rect.Height = Me.HeaderHeight
                g.FillRectangle(Me.Brush(zoomColor), rect)
            End If

        End Sub

        Public Overrides Sub ResizeShape(ByVal deltaRight As Single, _
                                         ByVal deltaLeft As Single, _
                                         ByVal deltaSouth As Single, _
                                         ByVal deltaNorth As Single)

            ' Ports are repositioned after every resize because the output column's X depends on
            ' the width.
            MyBase.ResizeShape(deltaRight, deltaLeft, deltaSouth, deltaNorth)
            Me.UpdatePortLocation()

        End Sub

        ''' <summary>
        ''' Method for self resizing shape
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SelfResize(ByVal g As System.Drawing.Graphics)

            ' default width
            Dim w As Integer = 0
            ' The new width is the largest of: twice the widest port name plus 12, the wider of
            ' the bold name and the programmatic name plus 32, and MinimumWidth. Widest port name
            ' 40 gives 92, name widths 70 and 50 give 102, and with MinimumWidth 80 the result is
            ' 102.
            Dim textWidth As Integer
            Dim font = Me.GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal)

            ' search max size for the output ports
            For Each port As Ports.Port In Me.OutputPorts

                ' Output and input names are measured with the same normal font; CInt rounds each
                ' measured width to whole pixels.
                Dim textSize As SizeF = g.MeasureString(port.ProgrammaticName, font)
                textWidth = CInt(textSize.Width)
                w = Math.Max(w, textWidth)

            Next

            ' search max size for the input ports
            For Each port As Ports.Port In Me.InputPorts

                Dim textSize As SizeF = g.MeasureString(port.ProgrammaticName, font)
                textWidth = CInt(textSize.Width)
                w = Math.Max(w, textWidth)

            Next

            ' Room for the widest name in both half-width columns plus 12 spare pixels.
            textWidth = 2 * w + 12

            With Me.LogicObject

                ' get the width of the text block shape
                Dim nameSize As SizeF = g.MeasureString(.Name, Me.GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Bold))
                w = CInt(Math.Max(nameSize.Width, g.MeasureString(.ProgrammaticName, font).Width) + 32)
                textWidth = Math.Max(w, textWidth)

                textWidth = CInt(IIf(Me.MinimumWidth > textWidth, Me.MinimumWidth, textWidth))

            End With

            ' Only the width changes; the height stays as set by the port row count.
            Me.Size = New Size(textWidth, Me.Size.Height)
            Me.UpdatePortLocation()

        End Sub


        ''' <summary>
        ''' Paint the body of the shape with the ports
        ''' </summary>
        ''' <param name="g"></param>
        ''' <remarks></remarks>
        Private Sub PaintBlock(ByVal g As System.Drawing.Graphics)

            ' Derived types with another type index paint no header text, port names, lines or
            ' extra information here.
            If Me.TypeIndex = Edit.Enums.ShapeTypes.Block Then

                ' separator between rectangle and ellipse
                Dim separator As Integer = 1
                Dim rect As RectangleF = Me.GetBoundsF

                Dim cellH As Single = Me.GlobalManager.Size(Edit.Enums.Sizes.Port).Height
                Dim cellW As Single = (rect.Width - 2 * separator)

                ' A one-pixel separator inset each side, so cellW is the width minus 2, and the
                ' names start one pixel above the bounds.
                Dim cellLocation As New Point(CInt(rect.X + separator), CInt(rect.Y - 1))

                ' paint the first and the second rectangle
                Me.PaintNames(g, cellLocation, CInt(cellW), CInt(cellH), separator)

                ' paint the third rectangle
                cellLocation = Me.GetClientLocation(cellLocation, Me.HeaderHeight, separator)
                ' Height is cellH times the row count minus 1, 79 for cell 16 and 5 rows; the
                ' width of cellW + 2, starting one pixel left, covers the whole block width.
                Me.PaintClientBackground(g, New SizeF(cellW + 2, cellH * Me.GetMaxPortNumber - 1), _
                                         separator, New Point(cellLocation.X - 1, cellLocation.Y))

                ' Draw ports and values
                PaintPorts(g, separator, cellH, cellW, cellLocation)
                ' Lines start at the same shifted X as the background and span the full width;
                ' horizontal lines are placed from the port counts, not from the row count.
                PaintPortLines(g, Me.InputPorts.Count, Me.OutputPorts.Count, New Point(cellLocation.X - 1, cellLocation.Y), CInt(rect.Width), cellH)

                ' Extra information goes in the last port-cell-high strip at the bottom of the
                ' bounds, centred and cut with a path ellipsis when too long; m_LogicBlock must be
                ' set, which is no longer the case after Dispose.
                If Not String.IsNullOrEmpty(Me.m_LogicBlock.ExtraInformation) Then
                    rect = New Rectangle(cellLocation.X, CInt(rect.Bottom - cellH), CInt(rect.Width), CInt(cellH))

                    Using format As New StringFormat
                        format.Alignment = StringAlignment.Center
                        format.Trimming = StringTrimming.EllipsisPath
                        g.DrawString(Me.m_LogicBlock.ExtraInformation, Me.GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal), Me.Brush(Edit.Enums.Colors.ShapeFore), rect, format)
                    End Using
                End If

            End If

        End Sub

        ''' <summary>
        ''' Each column is half the cell width; inputs take the left half and outputs the right
        ''' half, each list drawn top down one row per port.
        ''' </summary>
        Private Sub PaintPorts(ByVal g As System.Drawing.Graphics, ByVal border As Integer, ByVal cellH As Single, ByVal cellW As Single, ByVal location As PointF)

            Dim rect As New RectangleF(location, New SizeF(cellW / 2, cellH))

            ' Nudges inward by a tenth of a pixel; the output column is narrowed by a further
            ' tenth, so its width is cellW / 2 - 0.2.
            rect.X += 0.1
            rect.Width -= 0.1
            ' media value
            Me.PaintPortList(g, Me.m_InputPorts.ToArray, Me.GlobalManager.FormatManager(Edit.Enums.Formats.InputPort), rect, cellH)

            rect.Width -= 0.1
            ' Integer division places the output column half the cell width to the right; cellW
            ' 158 moves it by 79.
            rect.X += cellW \ 2

            Me.PaintPortList(g, Me.m_OutputPorts.ToArray, Me.GlobalManager.FormatManager(Edit.Enums.Formats.OutputPort), rect, cellH)

        End Sub

        ''' <summary>
        ''' Paint the background of the third  rectangle
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="size"></param>
        ''' <param name="border"></param>
        ''' <remarks></remarks>
        Private Sub PaintClientBackground(ByVal g As System.Drawing.Graphics, ByVal size As SizeF, ByVal border As Integer, ByVal location As Point)
            '' save the memory - create the brush when it's necessary
            g.FillRectangle(Me.Brush(Edit.Enums.Colors.ShapeFieldBack), New RectangleF(location, size))
        End Sub

        ''' <summary>
        ''' paint ports lines and values without shapes
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="portList"></param>
        ''' <param name="format"></param>
        ''' <param name="rect"></param>
        ''' <param name="cellH"></param>
        ''' <remarks></remarks>
        Private Sub PaintPortList(ByVal g As System.Drawing.Graphics, ByVal portList As Ports.Port(), ByVal format As StringFormat, ByVal rect As RectangleF, ByVal cellH As Single)

            ' color "no-definition"
            Dim portPen = Me.Pen(Me.BackColor)
            ' Holds a narrowed text rectangle for ports that show the must-be-connected marker.
            Dim r As RectangleF

            For Each port As Ports.Port In portList
                ' Ports with MustBeConnected give up 5 pixels: input names lose them on the right,
                ' output names are shifted right by 5 and lose them on the left.
                If Not port.LogicPort Is Nothing AndAlso port.LogicPort.MustBeConnected Then

                    '' Avoid the must be connected symbol
                    r = rect
                    r.Width = rect.Width - 5
                    If port.TypeIndex = Edit.Enums.ShapeTypes.OutputPort Then
                        r.X = rect.X + 5
                    End If

                    g.DrawString(port.ProgrammaticName, Me.GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal), Me.Brush(Edit.Enums.Colors.ShapeFore), r, format)
                Else
                    g.DrawString(port.ProgrammaticName, Me.GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal), Me.Brush(Edit.Enums.Colors.ShapeFore), rect, format)
                End If

                ' rect is a ByVal copy, so advancing it one row per port leaves the caller's
                ' rectangle untouched; the marker below is placed from the port's own location,
                ' not from rect.
                rect.Y += cellH
                If Not port.LogicPort Is Nothing AndAlso port.LogicPort.MustBeConnected Then
                    ' The warning symbol appears for empty port
                    PaintMustBeConnected(g, portPen, port)
                End If

            Next

        End Sub

        ''' <summary>
        ''' Paint port area border lines
        ''' </summary>
        ''' <param name="g"></param>
        ''' <param name="location"></param>
        ''' <param name="lineWidth"></param>
        ''' <remarks></remarks>
        Private Sub PaintPortLines(ByVal g As System.Drawing.Graphics, _
                                   ByVal inputCount As Integer, ByVal outputCount As Integer, _
                                   ByVal location As Point, ByVal lineWidth As Integer, _
                                   ByVal cellH As Single)

            ' Separator lines use the block's back color.
            Dim colorPen As Pen = Me.Pen(Me.BackColor)

            Dim firstP = New Point(location.X, CInt(location.Y + cellH))
            Dim secondP = New Point(location.X + lineWidth, CInt(location.Y + cellH))

            ' draw the line of empty input ports
            For count As Integer = 0 To Math.Min(inputCount, outputCount) - 1

                ' One full-width line under each row where both columns have a port.
                g.DrawLine(colorPen, firstP, secondP)
                firstP.Y += cellH
                secondP.Y += cellH

            Next

            ' only input ports
            ' heigth of the point from side
            If inputCount < outputCount Then
                firstP.X += lineWidth \ 2
            ElseIf inputCount > outputCount Then
                secondP.X -= lineWidth \ 2
            End If

            For count As Integer = Math.Min(inputCount, outputCount) To Math.Max(inputCount, outputCount) - 1

                ' Example: 2 inputs, 4 outputs, width 160 and cell 16 give full lines at y+16 and
                ' y+32 and right-half lines from x+80 at y+48 and y+64.
                g.DrawLine(colorPen, firstP, secondP)
                firstP.Y += cellH
                secondP.Y += cellH

            Next

            firstP = New Point(location.X + lineWidth \ 2, location.Y - 1)
            secondP = New Point(location.X + lineWidth \ 2, CInt(location.Y + cellH * Math.Max(inputCount, outputCount) + 1))
            ' Vertical divider at half width from one pixel above the client area to one pixel
            ' below the last row, y-1 to y+65 in the example above.
            g.DrawLine(colorPen, firstP, secondP)

        End Sub

        Private Sub PaintMustBeConnected(ByVal g As System.Drawing.Graphics, ByVal pen As Pen, ByVal port As Ports.Port)
            Dim shapePoints As PointF() = GetMustBeConnectedShape(port.PortLocation, port.TypeIndex)
            ' A port that already has a link gets only an outline in the passed pen; an unlinked
            ' one is filled red with a dark red outline.
            If port.Links.Count > 0 Then
                g.DrawPolygon(pen, shapePoints)
            Else
                g.FillPolygon(Brushes.Red, shapePoints)
                g.DrawPolygon(Pens.DarkRed, shapePoints)
            End If

        End Sub

        Private Function GetMustBeConnectedShape(ByVal p As PointF, ByVal index As Edit.Enums.ShapeTypes) As PointF()
            '  Returns rectangle or a Triangle
            If Braretix.[Shared].Runtime.CustomizablePropertyManager.Exists(GetType(Shape), "MustBeConnected") Then
                Return GetRectangleShape(p, index)
            Else
                Return GetTriangleShape(p, index)
            End If
        End Function

        Private Function GetRectangleShape(ByVal p As PointF, ByVal index As Edit.Enums.ShapeTypes) As PointF()
            Dim points As PointF() = New PointF(3) {}
            ' middle layout from 1 to 3 in pixel
            Dim middle As Integer = Edit.GlobalManager.MinDistance \ 2 + 1

            ' Edge point
            points(0).X = p.X + CInt(If(index = Edit.Enums.ShapeTypes.InputPort, Me.Size.Width \ 2 - 5, -Me.Size.Width \ 2 + 5))
            points(0).Y = p.Y - middle + 3
            points(3).X = points(0).X
            points(3).Y = p.Y + middle - 3

            points(1).X = p.X + CInt(If(index = Edit.Enums.ShapeTypes.InputPort, Me.Size.Width \ 2 - 3, -Me.Size.Width \ 2 + 3))
            points(1).Y = p.Y - middle + 3
            points(2).X = points(1).X
            points(2).Y = p.Y + middle - 3
            Return points
        End Function

        Private Function GetTriangleShape(ByVal p As PointF, ByVal index As Edit.Enums.ShapeTypes) As PointF()
            Dim points As PointF() = New PointF(2) {}
            ' middle layout from 1 to 3 in pixel
            Dim middle As Integer = CInt(Edit.GlobalManager.MinDistance / 2 + 1)
            ' Edge point
            points(0).X = p.X + (If(index = Edit.Enums.ShapeTypes.InputPort, Me.Size.Width \ 2 - 6, -Me.Size.Width \ 2 + 6))
            points(0).Y = p.Y

            points(1).X = p.X + (If(index = Edit.Enums.ShapeTypes.InputPort, Me.Size.Width \ 2 - 3, -Me.Size.Width \ 2 + 3))
            points(1).Y = p.Y - middle + 2
            points(2).X = p.X + (If(index = Edit.Enums.ShapeTypes.InputPort, Me.Size.Width \ 2 - 3, -Me.Size.Width \ 2 + 3))
            points(2).Y = p.Y + middle - 2
            Return points
        End Function

        Private Function GetInsideIntegerDomain(ByVal rect1 As RectangleF, ByVal manager As Edit.GlobalManager) As Rectangle

            Dim percent As Single = manager.Percent
            ' Scales the rectangle by the manager's Percent before converting to integers.
            Dim rect = New RectangleF(rect1.X * percent, rect1.Y * percent, _
                                      rect1.Width * percent, rect1.Height * percent)

            ' Fix truncates toward zero, so positive coordinates are rounded down at this point.
            Dim result = New Rectangle(CInt(Fix(rect.X)), CInt(Fix(rect.Y)), CInt(Fix(rect.Width)), CInt(Fix(rect.Height)))

            Dim caller1 As Boolean = False
            Dim caller2 As Boolean = False

            ' A fractional X is bumped up by one when positive, rounding the edge inward, and the
            ' width loses one pixel; percent 1 and X 10.5 with width 20.5 give X 11 and width 19.
            ' Negative fractions are already truncated upward and are not bumped, but the width
            ' still shrinks.
            If Math.Abs(result.X - rect.X) > 0.0! Then
                If rect.X > 0.0! Then
                    result.X += 1
                End If
                caller1 = True
            End If

            ' Same treatment for Y and Height.
            If Math.Abs(result.Y - rect.Y) > 0.0! Then
                If rect.Y > 0.0! Then
                    result.Y += 1
                End If
                caller2 = True
            End If

            If caller1 Then
                result.Width -= 1
            End If

            If caller2 Then
                result.Height -= 1
            End If

            Return result

        End Function

        Public Overrides Function MouseAtRegion(ByVal e As Point) As Edit.Mouse.MouseRegionEventArgs

            ' Starts from the base hit test and only adds flags to its Index.
            Dim result As Edit.Mouse.MouseRegionEventArgs = MyBase.MouseAtRegion(e)

            Select Case result.Index

                Case Edit.Enums.MouseInShape.InSide

                    ' Inside the body, a port hit adds the InputPort or OutputPort flag to InSide;
                    ' a miss leaves the result as the base returned it with Object set to Nothing.
                    result.Object = Me.GetPortAt(e)

                    If Not result.Object Is Nothing Then

                        Select Case result.Object.TypeIndex

                            Case Edit.Enums.ShapeTypes.InputPort
                                result.Index = Edit.Enums.MouseInShape.InSide Or Edit.Enums.MouseInShape.InputPort

                            Case Edit.Enums.ShapeTypes.OutputPort
                                result.Index = Edit.Enums.MouseInShape.InSide Or Edit.Enums.MouseInShape.OutputPort

                        End Select

                    End If

                Case Else

                    Dim flag As Boolean = True

                    ' Select Case True idiom: if any of the Altitude, Elevation, Longitude or
                    ' Latitude bits is set, InSide is added as well.
                    Select Case flag
                        Case (result.Index And Edit.Enums.MouseInShape.Altitude) > 0,
                             (result.Index And Edit.Enums.MouseInShape.Elevation) > 0,
                             (result.Index And Edit.Enums.MouseInShape.Longitude) > 0,
                             (result.Index And Edit.Enums.MouseInShape.Latitude) > 0

                            result.Index = result.Index Or Edit.Enums.MouseInShape.InSide
                    End Select

            End Select

            Return result

        End Function

        Public Overrides Sub Move(ByVal pointFrom As System.Drawing.PointF, _
                                  ByVal pointTo As System.Drawing.PointF, _
                                  ByVal gManager As Edit.GlobalManager, _
                                  Optional ByVal WithUpdate As Boolean = True)
            ' Ports are moved after the base so they follow the new location.
            MyBase.Move(pointFrom, pointTo, gManager, WithUpdate)
            Me.UpdatePortLocation()
        End Sub

        Protected Sub UpdatePortLocation()

            ' Same layout as AddPorts but from the current unsnapped width; each port is moved
            ' without update to its row by index, so the list order fixes its row.
            Dim clientLocation As Point = Me.GetClientLocation(Me.Location, Me.HeaderHeight, 0.0!)

            Dim tempHeight As Integer = Me.GlobalManager.Size(Edit.Enums.Sizes.Port).Height
            For index As Integer = 0 To Me.m_InputPorts.Count - 1

                ' DirectCast throws InvalidCastException if the input list holds a port of another
                ' type.
                Dim port = DirectCast(Me.m_InputPorts(index), Ports.InputPort)
                Dim rectPortLocation As New Point(clientLocation.X, clientLocation.Y + index * tempHeight)

                port.Move(rectPortLocation, False)
            Next

            '' output port location
            '' same elevation that input ports
            clientLocation.X += (Me.Size.Width - CInt(Me.GlobalManager.Size(Edit.Enums.Sizes.Port).Width))

            For index As Integer = 0 To Me.m_OutputPorts.Count - 1

                Dim port = DirectCast(Me.m_OutputPorts(index), Ports.OutputPort)
                Dim rectPortLocation As Point = New Point(clientLocation.X, clientLocation.Y + index * tempHeight)

                port.Move(rectPortLocation, False)

            Next

        End Sub

        Private Function GetClientLocation(ByVal location As Point, _
                                           ByVal header As Integer, _
                                           ByVal border As Single) As Point

            ' Adds the header and border to Y and rounds via CInt; (100,50) with header 32 and
            ' border 0 gives (100,82).
            Return New Point(location.X, CInt(location.Y + header + border))

        End Function

        Public Overrides Sub Move(ByVal NewLocation As System.Drawing.Point, Optional ByVal WithUpdate As Boolean = True)
            ' Both Move overloads end by repositioning the ports.
            MyBase.Move(NewLocation, WithUpdate)
            Me.UpdatePortLocation()
        End Sub

        ''' <summary>
        ''' Get nearest port with the given type
        ''' </summary>
        ''' <param name="index"></param>
        ''' <param name="e"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetNearestPort(ByVal index As Edit.Enums.ShapeTypes, ByVal e As Point) As Ports.Port

            ' Given the type of the port being connected from, searches the opposite kind:
            ' InputPort scans this block's outputs and OutputPort scans its inputs. Any other
            ' type, or an empty list, returns Nothing.
            Dim distance As Single = Single.PositiveInfinity
            Dim currentDist As Single
            Dim result As Ports.Port = Nothing

            Select Case index

                Case Edit.Enums.ShapeTypes.InputPort
                    For Each port As Ports.OutputPort In Me.m_OutputPorts

                        Dim loc As Point = Point.Round(port.PortLocation)
                        ' Manhattan distance on the rounded port location; e (120,90) against
                        ' (244,89) gives 125. The strict comparison keeps the earlier port on a
                        ' tie.
                        currentDist = Math.Abs(loc.X - e.X) + Math.Abs(loc.Y - e.Y)

                        If currentDist < distance Then
                            distance = currentDist
                            result = port
                        End If

                    Next

                Case Edit.Enums.ShapeTypes.OutputPort
                    For Each port As Ports.InputPort In Me.m_InputPorts

                        Dim loc As Point = Point.Round(port.PortLocation)
                        currentDist = Math.Abs(loc.X - e.X) + Math.Abs(loc.Y - e.Y)

                        If currentDist < distance Then
                            distance = currentDist
                            result = port
                        End If

                    Next

            End Select

            Return result

        End Function

        ''' <summary>
        ''' Return the port at the given location
        ''' </summary>
        ''' <param name="e"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetPortAt(ByVal e As Point) As Ports.Port

            Dim result As Ports.Port

            Dim port As Ports.InputPort
            ' Inputs are tested before outputs, so where both contain the point the input port is
            ' returned; the loops run over array copies of the lists.
            For Each port In Me.m_InputPorts.ToArray
                If port.Contains(e) Then
                    result = port
                    Return result
                End If
            Next

            Dim port2 As Ports.OutputPort
            For Each port2 In Me.m_OutputPorts.ToArray
                If port2.Contains(e) Then
                    result = port2
                    Return result
                End If
            Next

            Return Nothing

        End Function

#Region " Ports management "

        ''' <summary>
        ''' Implement the common initialisation of a new input port
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub AddToInputPortLists(ByVal port As Model.Shapes.Blocks.IInputPort, ByVal gPort As Ports.InputPort, ByVal gManager As Edit.GlobalManager, Optional ByVal IsAddLocalList As Boolean = True)

            ' When the manager only builds an image, global registration is skipped and the port
            ' is always added locally.
            If Not gManager.AddingShapeToGetImageOnly Then
                ' The first registration for a model port wins: the new graphical port is neither
                ' registered nor added locally and the call returns at once.
                If gManager.InputPorts.ContainsKey(port) Then
                    Dim p As Ports.InputPort = gManager.InputPorts(port)
                    Return
                Else
                    gManager.InputPorts.Add(port, gPort)
                End If
            End If

            ' UpdateInputPorts passes False because it collects the ports into its own list.
            If IsAddLocalList OrElse gManager.AddingShapeToGetImageOnly Then
                Me.m_InputPorts.Add(gPort)
            End If

        End Sub

        ''' <summary>
        ''' Remove a input port
        ''' </summary>
        ''' <param name="port"></param>
        ''' <param name="gManager"></param>
        ''' <remarks></remarks>
        Protected Sub RemoveFromInputPortLists(ByVal port As Model.Shapes.Blocks.IInputPort, ByVal gManager As Edit.GlobalManager)

            ' Disposes the graphical port stored in the manager for this model port, which need
            ' not be one in this shape's list; an unregistered port is ignored.
            If (gManager.InputPorts.ContainsKey(port)) Then
                gManager.InputPorts(port).Dispose()
                gManager.InputPorts.Remove(port)
            End If

        End Sub

        ''' <summary>
        ''' Implement the common initialisation of a new output port
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub AddToOutputPortLists(ByVal port As Model.Shapes.Blocks.IOutputPort, _
                                           ByVal gPort As Ports.OutputPort, ByVal manager As Edit.GlobalManager, Optional ByVal IsAddLocalList As Boolean = True)

            ' Same rules as AddToInputPortLists: image-only building skips registration, and an
            ' already registered model port makes the call return without adding anything.
            If Not manager.AddingShapeToGetImageOnly Then
                If manager.OutputPorts.ContainsKey(port) Then
                    Dim p As Ports.OutputPort = manager.OutputPorts(port)
                    Return
                Else
                    manager.OutputPorts.Add(port, gPort)
                End If
            End If

            If IsAddLocalList OrElse manager.AddingShapeToGetImageOnly Then
                Me.m_OutputPorts.Add(gPort)
            End If

        End Sub

        Protected Sub RemoveFromOutputPortLists(ByVal port As Model.Shapes.Blocks.IOutputPort, ByVal manager As Edit.GlobalManager)

            ' Disposes and unregisters the manager's graphical port for this model port, if any.
            If (manager.OutputPorts.ContainsKey(port)) Then
                manager.OutputPorts(port).Dispose()
                manager.OutputPorts.Remove(port)
            End If

        End Sub

        Private Sub UpdateInputPorts(ByVal rect As Rectangle, _
                                     ByVal block As Model.Shapes.Blocks.Block, _
                                     ByVal manager As Edit.GlobalManager)

            ' Model ports currently shown; each one still visible in the model is struck off, and
            ' whatever is left afterwards no longer exists and is removed.
            Dim portList As New List(Of Model.Shapes.Blocks.IInputPort)
            Dim gPortList As New List(Of Ports.Port)

            ' calcul the inputport list of the block
            For Each port As Ports.InputPort In Me.m_InputPorts
                portList.Add(port.LogicPort)
            Next

            For Each port As Model.Shapes.Blocks.IInputPort In block.InputPorts.GetVisiblePorts

                Dim gPort As Ports.InputPort

                ' Example: shown A, B, C and model now visible B, D: B is reused on the first row,
                ' D is created on the second, and A and C are disposed and unregistered.
                If portList.Contains(port) Then

                    '' The port already exists
                    gPort = Me.GlobalManager.GetInputPort(port)
                    ' Reused ports are fetched from the manager by model port and only moved to
                    ' their new row.
                    gPort.Location = rect.Location
                    '' remove it
                    portList.Remove(port)

                Else

                    '' new port discovered
                    gPort = New Ports.InputPort(port, rect, Me, manager)
                    Me.AddToInputPortLists(port, gPort, manager, False)

                End If

                gPortList.Add(gPort)
                rect.Y += manager.Size(Edit.Enums.Sizes.Port).Height

            Next

            '' stock all ports not treated
            '' delete all model?
            For Each port In portList
                ' Disposes the manager's graphical port for each model port that vanished and
                ' drops it from the manager.
                Me.RemoveFromInputPortLists(port, manager)
            Next

            Me.m_InputPorts.Clear()
            ' The old list is cleared before being replaced, so outside references to it become
            ' empty.
            Me.m_InputPorts = gPortList

        End Sub

        Private Sub UpdateOutputPorts(ByVal rect As Rectangle, _
                                      ByVal block As Model.Shapes.Blocks.Block, _
                                      ByVal manager As Edit.GlobalManager)

            ' Same reconciliation as UpdateInputPorts for the output column: reuse ports still
            ' visible, create new ones, remove the rest.
            Dim portList As New List(Of Model.Shapes.Blocks.IOutputPort)
            Dim gPortList As New List(Of Ports.Port)

            ' calcul the outputport list of the bloc
            For Each port2 As Ports.OutputPort In Me.m_OutputPorts
                portList.Add(port2.LogicPort)
            Next

            For Each port As Model.Shapes.Blocks.IOutputPort In block.OutputPorts.GetVisiblePorts

                Dim gPort As Ports.OutputPort

                If portList.Contains(port) Then

                    '' The port already exists
                    gPort = Me.GlobalManager.GetOutputPort(port)
                    ' Existing output ports keep their object and only move to their new row.
                    gPort.Location = rect.Location
                    portList.Remove(port)

                Else

                    '' new port discovered
                    gPort = New Ports.OutputPort(port, rect, Me, manager)
                    Me.AddToOutputPortLists(port, gPort, manager, False)

                End If

                gPortList.Add(gPort)
                rect.Y += manager.Size(Edit.Enums.Sizes.Port).Height

            Next

            '' stock all ports not treated
            '' delete all model?
            For Each port In portList
                Me.RemoveFromOutputPortLists(port, manager)
            Next

            Me.m_OutputPorts.Clear()
            ' The old list is cleared and replaced by the rebuilt one, in model order.
            Me.m_OutputPorts = gPortList

        End Sub

        ''' <summary>
        ''' Update ports after a ModelDidChangeEvent
        ''' </summary>
        ''' <param name="block"></param>
        ''' <param name="gManager"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub UpdatePorts(ByVal block As Model.Shapes.Blocks.Block, _
                                              ByVal gManager As Edit.GlobalManager)

            ' Update ports depending on the different list in logic block    
            Dim clientLocation As Point = GetClientLocation(Me.Location, Me.HeaderHeight, 0.0!)
            Dim blockSize = Me.Size
            ' Same start as AddPorts, but the width is not snapped and the height below is
            ' recomputed for every type.
            Dim rect As Rectangle = New Rectangle(clientLocation, gManager.Size(Edit.Enums.Sizes.Port))

            ' input ports
            Me.UpdateInputPorts(rect, block, gManager)

            ' output ports
            rect.X += (blockSize.Width - CInt(gManager.Size(Edit.Enums.Sizes.Port).Width))
            ' Output column starts at the current width minus one port width.
            Me.UpdateOutputPorts(rect, block, gManager)

            ' set the new height
            Dim number As Integer = CInt(IIf(Me.m_InputPorts.Count > Me.m_OutputPorts.Count, Me.m_InputPorts.Count, Me.m_OutputPorts.Count))
            blockSize.Height = Me.HeaderHeight + Me.BottomHeight + number * gManager.Size(Edit.Enums.Sizes.Port).Height
            ' Height follows the new row count, for example header 32 + bottom 16 + 3 rows of 16 =
            ' 96.
            Me.Size = blockSize
            If Not Me.ReferencedBlock Is Nothing Then
                ' The counterpart rebuilds its ports from the same model block so both shapes show
                ' the same port set.
                Me.ReferencedBlock.UpdatePorts(block, gManager)
            End If

        End Sub

        Private Sub m_ModelBlock_PortsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_LogicBlock.PortsChanged
            ' A collapsed block forwards the rebuild to its counterpart only; any other block with
            ' a counterpart marks it Manual during its own rebuild so UpdateBounds leaves it
            ' alone, and a block with no counterpart just rebuilds itself.
            If Not Me.ReferencedBlock Is Nothing Then
                If TypeOf Me Is CollapsedBlock Then
                    Me.ReferencedBlock.UpdatePorts(Me.m_LogicBlock, Me.GlobalManager)
                Else
                    Me.ReferencedBlock.Manual = True
                    Me.UpdatePorts(Me.m_LogicBlock, Me.GlobalManager)
                    Me.ReferencedBlock.Manual = False
                End If
            Else
                Me.UpdatePorts(Me.m_LogicBlock, Me.GlobalManager)
            End If
            ' Listeners are told after the ports are rebuilt.
            OnPropertyChanged(Me, New Model.PropertyChangedEventArgs(Me, "PortsChanged"))
        End Sub

        ''' <summary>
        ''' implements propertychanged
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub m_ModelBlock_PropertyChanged(ByVal sender As Object, _
           ByVal e As Model.PropertyChangedEventArgs) Handles m_LogicBlock.PropertyChanged

            ' Events arriving after the manager is disposed are dropped entirely, including the
            ' re-raise at the end.
            If Not Me.GlobalManager.Disposed Then

                Select Case CType(e, System.ComponentModel.PropertyChangedEventArgs).PropertyName
                    Case "Bounds"
                        '' verify the new bounds.
                        Dim snapRectangle = Me.GlobalManager.PointManager.GetSnapRectangle(CType(e.NewValue, Rectangle))
                        Dim bounds = Me.GetBounds
                        Dim caller As Boolean = False

                        If snapRectangle <> bounds Then

                            If snapRectangle.Size <> bounds.Size Then
                                ' Size and location are applied separately without update;
                                ' MyBase.Move skips this class's override, so ports are
                                ' repositioned once afterwards.
                                Me.Resize(snapRectangle.Size, False)
                                caller = True
                            End If

                            If snapRectangle.Location <> bounds.Location Then
                                MyBase.Move(snapRectangle.Location, False)
                                caller = True
                            End If

                            '' the ports of the collapsed block need to be updated to follow the block move
                            Me.UpdatePortLocation()

                        End If


                        ' Only when the bounds changed, this block is not in the manager's shape
                        ' collection and a counterpart exists; the counterpart must be a
                        ' CollapsedBlock, or DirectCast throws.
                        If caller AndAlso Not Me.GlobalManager.Shapes.Contains(Me) AndAlso Not Me.ReferencedBlock Is Nothing Then
                            '' the block is expanded so the link must be recalculated only in the case
                            '' where the reference block has moved
                            DirectCast(Me.ReferencedBlock, CollapsedBlock).Update()
                        End If

                    Case "Name"
                        ' nothing to do

                    Case "Collapsed"

                        ' The manager switches this block between its collapsed and expanded
                        ' state.
                        Me.GlobalManager.ToggleCollapsibleBlockState(Me)

                End Select

                ' Every property change, handled or not, is raised again with this shape as
                ' sender.
                OnPropertyChanged(Me, e)

            End If

        End Sub

#End Region

        ''' <summary>
        ''' For collapsible shape, the size and the location must be updated (depends of the referenced block)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub UpdateBounds()

            ' Requires ReferencedBlock to be set whenever Manual is False.
            If Not Me.Manual Then

                Dim expectedLocation As Point = Me.ReferencedBlock.Location + CType(Me.ReferencedBlock.DeltaLocation, Size)
                ' Example: counterpart at (100,50) with DeltaLocation (0,140) and width 160 gives
                ' (100,190) and width 160; this block's own height is kept.
                Dim expectedSize As New Size(Me.ReferencedBlock.Size.Width, Me.Size.Height)

                ' Location and Size are assigned only when they differ, but ports are repositioned
                ' either way.
                If Not Me.Location.Equals(expectedLocation) Then
                    Me.Location = expectedLocation
                End If

                If Not Me.Size.Equals(expectedSize) Then
                    Me.Size = expectedSize
                End If

                '' the ports of the collapsed block need to be updated to follow the block move
                Me.UpdatePortLocation()

            End If

        End Sub

        Public Function GetCollapsedBlock() As CollapsedBlock

            Dim port = Me.GetCollapsedPort
            ' Each call builds a new CollapsedBlock with the manager's BlockRounder; the port
            ' passed in is Nothing when the model block is not collapsible.
            Return New CollapsedBlock(Me, port, Me.GlobalManager, Me.GlobalManager.BlockRounder)

        End Function

        Public Overridable Function GetCollapsedPort() As Ports.Port

            If Not TypeOf Me.LogicObject Is Model.Shapes.Blocks.ICollapsibleBlock Then
                Return Nothing
            End If

            ' DirectCast throws if the model returns a collapsed port that is not a model Port.
            Dim port As Model.Shapes.Blocks.Port = DirectCast(DirectCast(Me.LogicObject, Model.Shapes.Blocks.ICollapsibleBlock).GetCollapsedPort, Model.Shapes.Blocks.Port)

            For Each iPort As Ports.InputPort In Me.InputPorts
                ' Matched by reference identity of the model port, inputs first and then outputs;
                ' Nothing when no shown port matches.
                If iPort.LogicPort Is port Then
                    Return iPort
                End If
            Next

            For Each oPort As Ports.OutputPort In Me.OutputPorts
                If oPort.LogicPort Is port Then
                    Return oPort
                End If
            Next

            Return Nothing

        End Function


    End Class

End Namespace
