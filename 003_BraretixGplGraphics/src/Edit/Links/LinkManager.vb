' Routes each output port's links across a grid of index cells so that wires go around shapes and
' around one another. MakeLinks orders the output ports by height and reserves the cells of every
' port in the shared Fields object. For each port in turn, MakeLink first tries to reuse old paths
' or simple "basic" paths. When that fails, it runs a shortest-path search over region rectangles,
' and GetLinks walks the chain of regions back to the port to build each input port's index path.
' Routes are then simplified by the MinimizeMiddle and Optimize helpers, and crossings are traded
' through each port's OutputLinkManager. Static helpers split a rectangle into strips that are
' free of shapes.
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Utils
Imports System.Drawing
Imports System.Collections.Generic
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports NLog

Namespace Edit.Links
    ''' <summary>
    ''' Owns the RegionManager it is given and the OutputLinkManager objects held in OutputManagers,
    ''' and releases both in Dispose.
    ''' </summary>
    Public Class LinkManager
        Implements IDisposable

        ''' <summary>
        ''' Every use in the shown code is a timing message that is written only when debug logging
        ''' is on.
        ''' </summary>
        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Link)

#Region "public constant"
        ''' <summary>
        ''' LinkDemiSize is also the unit for the margin kept around shapes: GetShapeLinkRectangle
        ''' grows a shape by 4 × 3 = 12 pixels on each side.
        ''' </summary>
        Public Const LinkDemiSize As Int32 = 3, LinkSize As Int32 = LinkDemiSize * 2
        ''' <summary>
        ''' OccupiedValueBase seeds the occupied-value counter, so the first value handed out is 18.
        ''' Infinity is the PathLength given to every region before a search; a region still at or
        ''' above it afterwards was never reached.
        ''' </summary>
        Public Const OccupiedValueBase As Int32 = 17, Infinity As Int32 = 50000000
#End Region


#Region "private constant"
        ''' <summary>
        ''' Codes returned by PositionStatus. Direction_Undefined (-1) means the two points coincide
        ''' or lie on a diagonal; MinimizeMiddleIndexPoint tests for the same value as the literal
        ''' -1.
        ''' </summary>
        Private Const Direction_Vertical = 1,
                      Direction_Horizontal = 2,
                      Direction_Null = 0,
                      Direction_Undefined = -1
#End Region

#Region "private member"
        Private m_GlobalManager As GlobalManager
        Private m_RegionManager As RegionManager
        Private m_Order As Int32
        Private m_Fields As Fields
        ''' <summary>
        ''' When True, the next MakeLinks call rebuilds every input port's index path from its
        ''' link's pixel path before routing, and then resets this flag.
        ''' </summary>
        Private m_IndexPathNeedUpdate As Boolean = False
#End Region

        Public Property IndexPathNeedUpdate As Boolean
            Get
                Return m_IndexPathNeedUpdate
            End Get
            Set(value As Boolean)
                m_IndexPathNeedUpdate = value
            End Set
        End Property

        ''' <summary>
        ''' Set once in the constructor from the global manager's Fields; the code reaches it both
        ''' through this property and through m_GlobalManager.Fields.
        ''' </summary>
        Public Property Fields As Fields
            Get
                Return m_Fields
            End Get
            Private Set(value As Fields)
                m_Fields = value
            End Set
        End Property

        ''' <summary>
        ''' Entry data for a region in grid indexes: Left is the column and Top the row of the
        ''' region's InLocation, and LowerBound/SupperBound are the region's vertical index bounds,
        ''' as GetDistance fills them.
        ''' </summary>
        Public Structure InputRegion
            Public Left As Int32
            Public Top As Int32
            Public LowerBound As Int32
            Public SupperBound As Int32

            Public Sub New(ByVal left As Int32, ByVal top As Int32, ByVal lowerBound As Int32, ByVal supperBound As Int32)
                Me.Left = left
                Me.Top = top
                Me.LowerBound = lowerBound
                Me.SupperBound = supperBound
            End Sub
        End Structure

        ''' <summary>
        ''' The constructor takes its arguments in the order left, right, top, bottom, which differs
        ''' from the field order. GetDistance passes the two overlap indexes as left and right and
        ''' the input region's vertical bounds as top and bottom.
        ''' </summary>
        Public Structure OutputRegion
            Public Left As Int32
            Public Top As Int32
            Public Right As Int32
            Public Bottom As Int32

            Public Sub New(ByVal left As Int32, ByVal right As Int32, ByVal top As Int32, ByVal bottom As Int32)
                Me.Left = left
                Me.Top = top
                Me.Right = right
                Me.Bottom = bottom
            End Sub
        End Structure

        ''' <summary>
        ''' Records a horizontal span that could not be used, from the input index outward, together
        ''' with the key that Fields reported for it. ConnectToInput uses that key to find the
        ''' OutputLinkManager that should move its link away.
        ''' </summary>
        Public Structure BlockRegion
            Public Point As Point()
            Public OutputKey As Int32


            ''' <summary>
            ''' Point always holds exactly two points, first p1 and then p2.
            ''' </summary>
            Public Sub New(ByVal p1 As Point, ByVal p2 As Point, ByVal key As Int32)
                Point = New Point() {p1, p2}
                OutputKey = key
            End Sub
        End Structure

        Public Enum CrossingType
            Invalid
            Vertical
            Horizontal
            LeftTop
            LeftBottom
            TopRight
            BottomRight
            LeftTopBottomRight
            BottomRightLeftTop
            LeftBottomTopRight
            TopRightLeftBottom
        End Enum

        Private Enum LinkJoinType
            InValid
            Crossing
            JoinAtTerminus
            JoinAtMiddle
        End Enum

        Private Enum Intersections
            No
            VerticalTerminus
            HorizontalTerminus
            VerticalMiddle
            HorizontalMiddle
        End Enum

#Region "Constructor"
        ''' <summary>
        ''' Fields is read from the global manager here, so the global manager must have its Fields
        ''' in place before this LinkManager is built.
        ''' </summary>
        Sub New(ByVal value As GlobalManager, ByVal regionManager As RegionManager)
            m_GlobalManager = value
            m_RegionManager = regionManager
            Me.Fields = m_GlobalManager.Fields
        End Sub

        ''' <summary>
        ''' Releases the region manager and every registered OutputLinkManager, empties the
        ''' operation registry and drops the global manager reference, which the routing methods all
        ''' go through.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            If m_RegionManager IsNot Nothing Then
                m_RegionManager.Dispose()
                m_RegionManager = Nothing
            End If

            If m_OutputManagers IsNot Nothing Then
                For Each l In m_OutputManagers.Values
                    l.Dispose()
                Next
                m_OutputManagers.Clear()
            End If

            m_Operations.Clear()

            m_GlobalManager = Nothing
        End Sub
#End Region


#Region " path "

        ''' <summary>
        ''' Returns the free strips of rectPath, in columns, around every shape. A path 60 pixels
        ''' wide or narrower is returned whole, keyed by its plain width. Wider paths are cut shape
        ''' by shape, and each pass returns a fresh dictionary keyed by Int32.MaxValue − width, so
        ''' the widest strips are listed first.
        ''' </summary>
        Public Shared Function GetVerticalRectanglePath(ByVal rectPath As Rectangle, ByVal shapeList As ShapeCollection) As SortedDictionary(Of Int32, Rectangle)
            Dim l As New SortedDictionary(Of Int32, Rectangle)

            ' Only this seed entry is keyed by its plain width; every strip made by
            ' UpdateVerticalRectangleListWith gets the inverted key instead.
            l.Add(rectPath.Width, rectPath)

            If rectPath.Width <= 60 Then
                Return l
            End If

            For Each s In shapeList
                ' Shapes are widened by the 12-pixel link margin before cutting. The horizontal
                ' version below uses the bare bounds.
                l = UpdateVerticalRectangleListWith(GetShapeLinkRectangle(s.GetBoundsForLink()), l)
            Next
            Return l
        End Function

        ''' <summary>
        ''' Example: bounds (10, 20, 100, 50) become (-2, 8, 124, 74), because 12 is taken off X and
        ''' Y and 24 is added to the width and height.
        ''' </summary>
        Private Shared Function GetShapeLinkRectangle(rect As Rectangle) As Rectangle
            Return New Rectangle(rect.X - LinkDemiSize * 4, rect.Y - LinkDemiSize * 4, rect.Width + LinkDemiSize * 8, rect.Height + LinkDemiSize * 8)
        End Function

        ''' <summary>
        ''' Cuts one shape out of every strip. A strip the shape misses is kept as it is. When the
        ''' overlap starts within 4 pixels of the strip's left edge, only the part right of it is
        ''' kept, and only if more than 4 pixels remain. When the overlap ends within 4 pixels of
        ''' the right edge, the overlap width is trimmed off. Otherwise the strip splits in two.
        ''' Example: a strip from X 0 to 200 and an overlap from 80 to 120 give two strips, 0–80 and
        ''' 120–200.
        ''' </summary>
        Private Shared Function UpdateVerticalRectangleListWith(ByVal rectShape As Rectangle, ByVal rectList As SortedDictionary(Of Int32, Rectangle)) As SortedDictionary(Of Int32, Rectangle)

            Dim ls As New SortedDictionary(Of Int32, Rectangle)

            For Each r In rectList.Values
                Dim ir = Rectangle.Intersect(r, rectShape)

                If Not ir.IsEmpty Then
                    ' A strip whose overlap starts at its left edge but leaves 4 pixels or fewer
                    ' on the right is dropped entirely.
                    If Math.Abs(ir.Left - r.Left) < 4 Then
                        If ir.Right + 4 < r.Right Then
                            r.Width = r.Right - ir.Right
                            r.X = ir.Right

                            AddRectangleWithWidth(r, ls)
                        End If
                    Else
                        If Math.Abs(ir.Right - r.Right) < 4 Then
                            r.Width = r.Width - ir.Width

                            AddRectangleWithWidth(r, ls)
                        Else
                            AddRectangleWithWidth(New Rectangle(r.Location, New Size(ir.X - r.X, r.Height)), ls)
                            ' The right piece runs from the overlap's right edge to the strip's
                            ' right edge: its width is r.Right − ir.Right.
                            AddRectangleWithWidth(New Rectangle(New Point(ir.X + ir.Width, r.Y), New Size(r.X + r.Width - ir.X - ir.Width, r.Height)), ls)
                        End If
                    End If
                Else
                    AddRectangleWithWidth(r, ls)
                End If
            Next

            ' The caller's dictionary is emptied, so only the returned dictionary is meant to be
            ' kept, as GetVerticalRectanglePath does by reassigning l.
            rectList.Clear()
            Return ls
        End Function


        ''' <summary>
        ''' Same as GetVerticalRectanglePath but cuts across rows. The threshold is 60 pixels of
        ''' height, and the strips are keyed by Int32.MaxValue − height, so the tallest come first.
        ''' Shapes are cut with their link bounds as given, without the extra 12-pixel margin.
        ''' </summary>
        Public Shared Function GetHorizontalRectanglePath(ByVal rectPath As Rectangle, ByVal shapeList As ShapeCollection) As SortedDictionary(Of Int32, Rectangle)
            Dim l As New SortedDictionary(Of Int32, Rectangle)

            l.Add(rectPath.Height, rectPath)

            If rectPath.Height <= 60 Then
                Return l
            End If

            For Each s In shapeList
                l = UpdateHorizontalRectangleListWith(s.GetBoundsForLink(), l)
            Next
            Return l
        End Function

        ''' <summary>
        ''' Mirrors UpdateVerticalRectangleListWith on the Y axis: an overlap at the top keeps the
        ''' lower part, an overlap at the bottom trims the height, and an overlap in the middle
        ''' gives an upper and a lower piece.
        ''' </summary>
        Private Shared Function UpdateHorizontalRectangleListWith(ByVal rectShape As Rectangle, ByVal rectList As SortedDictionary(Of int32, rectangle)) As SortedDictionary(Of Int32, Rectangle)

            Dim ls As New SortedDictionary(Of Int32, Rectangle)

            For Each r In rectList.Values
                Dim ir = Rectangle.Intersect(r, rectShape)

                If Not ir.IsEmpty Then
                    If Math.Abs(ir.Top - r.Top) < 4 Then
                        If ir.Bottom + 4 < r.Bottom Then
                            r.Height = r.Bottom - ir.Bottom
                            r.Y = ir.Bottom

                            AddRectangleWithHeight(r, ls)
                        End If
                    Else
                        If Math.Abs(ir.Bottom - r.Bottom) < 4 Then
                            r.Height = r.Height - ir.Height

                            AddRectangleWithHeight(r, ls)
                        Else
                            AddRectangleWithHeight(New Rectangle(r.Location, New Size(r.Width, ir.Y - r.Y)), ls)
                            AddRectangleWithHeight(New Rectangle(New Point(r.X, ir.Bottom), New Size(r.Width, r.Bottom - ir.Bottom)), ls)
                        End If
                    End If
                Else
                    AddRectangleWithHeight(r, ls)
                End If
            Next

            rectList.Clear()
            Return ls
        End Function

        ''' <summary>
        ''' Keys by Int32.MaxValue − height so that taller strips sort first, and steps the key down
        ''' by one while it is taken. Example: two strips of height 30 get keys Int32.MaxValue − 30
        ''' and Int32.MaxValue − 31, and a later strip of height 31 then moves to Int32.MaxValue −
        ''' 32. Near-equal sizes can therefore end up slightly out of order.
        ''' </summary>
        Private Shared Sub AddRectangleWithHeight(ByVal rect As rectangle, ByVal list As sorteddictionary(Of Int32, rectangle))
            Dim height As Int32 = Int32.MaxValue - rect.Height
            Do While list.ContainsKey(height)
                height -= 1
            Loop

            list.Add(height, rect)
        End Sub

        ''' <summary>
        ''' Width version of AddRectangleWithHeight, with the same inverted key and the same
        ''' step-down on a taken key.
        ''' </summary>
        Private Shared Sub AddRectangleWithWidth(ByVal rect As rectangle, ByVal list As sorteddictionary(Of Int32, rectangle))
            Dim width As Int32 = Int32.MaxValue - rect.Width
            Do While list.ContainsKey(width)
                width -= 1
            Loop

            list.Add(width, rect)
        End Sub

#End Region

#Region "Public function"


        ''' <summary>
        ''' Each call returns one more than the last: 18, 19, 20 and so on. Nothing in this class
        ''' resets the counter, so the values do not repeat within one LinkManager.
        ''' </summary>
        Public Function GetOutputPortOccupiedValue() As Int32
            m_OccupiedValue += 1
            Return m_OccupiedValue
        End Function


#Region "Create links"

        ''' <summary>
        ''' Routes every output port that has links. Each port's links are first marked as reusable
        ''' or not. The ports are then sorted by Y, and every one of them reserves its cells in
        ''' Fields. Next, each port in order releases its own cells, is routed, rebuilds its tree,
        ''' re-marks its cells with its occupied value and trades crossings with the ports routed
        ''' before it. Any trade triggers up to 50 further passes.
        ''' </summary>
        Public Sub MakeLinks(ByVal g As System.Drawing.Graphics, ByVal list As RegionCollection, ByVal listLink As LinkDictionary, ByVal region As Region)
            Dim timeStart = System.Environment.TickCount
            Dim currentTime As Int64 = 0
            Dim timeTotal As Int64 = timeStart
            Dim sortdic As New SortedDictionary(Of Int32, OutputPort)
            Dim routedPorts As New List(Of OutputPort)

            ' CheckedKey starts empty and collects the occupied value of each port as it is routed
            ' in this call.
            m_GlobalManager.Fields.CheckedKey.Clear()

            If Me.IndexPathNeedUpdate Then
                UpdateIndexPath()
                Me.IndexPathNeedUpdate = False
            End If

            If Logger.IsDebugEnabled Then
                currentTime = System.Environment.TickCount
                Logger.Debug("MakeLinks: Update Index Time used {0} seconds.", (currentTime - timeStart) / 1000)
                timeStart = currentTime
            End If

            For Each ouputport In m_GlobalManager.OutputPorts.Values
                If ouputport.Links.Count = 0 Then
                    ' A port with no links only gives back its reserved cells; it is left out of
                    ' sortdic and never routed.
                    m_GlobalManager.Fields.FreePortAvailability(ouputport)
                    Continue For
                End If

                For Each link In ouputport.Links
                    ' IsChecked is True when the old path still stands: it has more than one
                    ' point, stays clear of region and matches its termini. AllBasicPathValid
                    ' re-routes the links for which it is False.
                    link.IsChecked = IsLinkValid(link, region)
                Next

                Dim p = ouputport.PortLocation
                ' Ports are keyed by Y in tenths of a pixel, and a taken key moves up by one.
                ' Example: ports at Y 12.34 and 12.3 both round to 123, so the second one gets
                ' 124. Routing therefore runs from top to bottom.
                Dim value = CInt(System.Math.Round((p.Y * 10)))

                Do While sortdic.ContainsKey(value)
                    value += 1
                Loop

                sortdic.Add(value, ouputport)

                ' Every port reserves its cells before any port is routed, so that each route is
                ' planned around the current cells of all other ports.
                m_GlobalManager.Fields.AllocatePortAvailability(ouputport)
            Next

            If Logger.IsDebugEnabled Then
                currentTime = System.Environment.TickCount
                Logger.Debug("MakeLinks: free ports out going places Time used {0} seconds.", (currentTime - timeStart) / 1000)
                timeStart = currentTime
            End If

            Dim flag = False
            Operations.Clear()

            For Each outputport In sortdic.Values
                ' The port's own reservation is released first so that its new route may reuse
                ' those cells. SetAvailability then marks the cells again with this port's
                ' occupied value.
                m_GlobalManager.Fields.FreePortAvailability(outputport)
                m_GlobalManager.Fields.CheckedKey.Add(outputport.OccupiedValue)
                MakeLink(g, outputport, list)
                outputport.Manager.CreateTree()
                fields.SetAvailability(outputport, outputPort.OccupiedValue)
                ' Or, not OrElse, so the crossing exchange always runs; flag only records whether
                ' any exchange reported a change.
                flag = flag Or ExchangeCrossingLinks(outputport, routedPorts)
                routedPorts.Add(outputport)
            Next

            If Logger.IsDebugEnabled Then
                currentTime = System.Environment.TickCount
                Logger.Debug("MakeLinks: make links Time used {0} seconds.", (currentTime - timeStart) / 1000)
                timeStart = currentTime
            End If

            ' Each pass walks the routed ports in routing order and stops at the first exchange
            ' that reports a change; the next pass starts again from the first port. k caps the
            ' passes at 50, so the loop ends even if exchanges keep reporting changes.
            If (flag <> 0) Then
                Dim k = 0
                Dim visitedPorts As New List(Of OutputPort)

                Do While flag = True AndAlso k < 50
                    flag = False
                    For Each item In routedPorts
                        flag = flag Or ExchangeCrossingLinks(item, visitedPorts)
                        ' visitedPorts holds the ports visited so far, newest first. It is not
                        ' cleared between passes and is trimmed to routedPorts' size by dropping
                        ' its oldest entry.
                        visitedPorts.Insert(0, item)

                        If visitedPorts.Count > routedPorts.Count Then
                            visitedPorts.RemoveAt(visitedPorts.Count - 1)
                        End If

                        If flag <> 0 Then
                            Exit For
                        End If
                    Next
                    k += 1
                Loop
            End If

            If Logger.IsDebugEnabled Then
                Logger.Debug(String.Format("Make link take {0} seconds", (System.Environment.TickCount - timeTotal) / 1000))
            End If
        End Sub

#Region "TestVerticalTerminusByLink"

        ''' <summary>
        ''' Reports True only when IsPathIndexSet accepts the index path of every link, and stops at
        ''' the first link that fails. A port with no links gives True. result is passed straight
        ''' through to Fields.
        ''' </summary>
        Private Function TestAvailability(ByVal outputPort As OutputPort, ByRef result As Point) As Boolean
            For Each link In outputPort.Links
                Dim ps = Me.fields.GetIndexPath(link.Path)

                If Not fields.IsPathIndexSet(ps, result) Then
                    Return False
                End If
            Next

            Return True
        End Function

#End Region


#Region "exchange path"

        ''' <summary>
        ''' Calls MinimizeCrossingPoints against every port in items, again with a non-short-circuit
        ''' Or so that no call is skipped. An empty list gives False.
        ''' </summary>
        Private Function ExchangeCrossingLinks(ByVal port As OutputPort, ByVal items As List(Of OutputPort)) As Boolean
            Dim flag As Boolean = False

            For Each item In items
                flag = flag Or port.Manager.MinimizeCrossingPoints(Me, item.Manager)
            Next

            Return flag
        End Function

        ''' <summary>
        ''' A link counts as valid only when it has a path of more than one point, does not touch
        ''' region and IsTerminusMatch holds. The single-point placeholder paths that failed routes
        ''' store therefore always count as invalid and are routed again.
        ''' </summary>
        Private Function IsLinkValid(link As Link, region As Region) As Boolean
            If link.Path IsNot Nothing Then
                If link.Path.GetUpperBound(0) = 0 Then
                    Return False
                End If

                If Not link.IntersectWith(region) Then
                    Return link.IsTerminusMatch
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' True only when every link passes; an empty list is True.
        ''' </summary>
        Private Function IsLinkValid(links As List(Of Link), region As Region) As Boolean
            For Each link In links
                If Not IsLinkValid(link, region) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Same test as the region overload, but checks the link against a collection of shapes
        ''' instead.
        ''' </summary>
        Private Function IsLinkValid(link As Link, shapes As ShapeCollection) As Boolean
            If link.Path IsNot Nothing Then
                If link.Path.GetUpperBound(0) = 0 Then
                    Return False
                End If

                If Not link.IntersectWith(shapes) Then
                    Return link.IsTerminusMatch
                End If
            End If

            Return False
        End Function

#End Region

#End Region

#Region "regions"

        ''' <summary>
        ''' Resets each region and sets its PathLength to Infinity, so the search only treats a
        ''' region as reached once CheckRegion has given it a finite length.
        ''' </summary>
        Private Sub InitializeRegions(ByVal list As RegionCollection, ByVal setUnfinished As ShortestPathCollection)
            For Each r In list
                r.CleanUp()
                r.PathLength = Infinity
                setUnfinished.Add(r)
            Next
        End Sub

        ''' <summary>
        ''' Input-side counterpart of IsOutputPortOutSide. It returns True, after blanking the index
        ''' path of every link, when the block has no region for the port. Otherwise it seeds the
        ''' port's region at length 0 and, from the first link only, adds the far output port's
        ''' region as a destination.
        ''' </summary>
        Private Function IsInputPortOutSide(ByVal port As InputPort, ByVal setFinished As RegionCollection, ByVal setUnfinished As ShortestPathCollection, ByVal listDestination As RegionCollection, ByVal listDestinationBackUp As RegionCollection) As Boolean
            Dim outputRegion = CType(port.Parent, Block).GetInputPortRegion(port)

            If outputRegion Is Nothing Then
                For Each link In port.Links
                    ' New Point() {Nothing} is the one-element placeholder that IsLinkValid and
                    ' the Length checks elsewhere treat as "no route".
                    link.InputPort.IndexPath = New Point() {Nothing}
                Next
                Return True
            End If

            ' The start region sits at length 0, faces Sides.Left and uses the port location as
            ' both its entry and exit.
            outputRegion.PortList.Add(port)
            outputRegion.PathLength = 0
            outputRegion.Direction = Sides.Left
            outputRegion.InLocation = port.LocationForLink()
            outputRegion.OutLocation = port.LocationForLink()

            If port.Links.Count > 0 Then
                Dim link = port.Links(0)

                outputRegion.PreferenceValue = link.GetPreferenceValue()

                AddRegionToFinishedSet(outputRegion, setUnfinished, setFinished)

                Dim inputRegion = CType(link.OutputPort.Parent, Block).GetOutputPortRegion(CType(link.OutputPort, OutputPort))

                If inputRegion IsNot Nothing Then
                    inputRegion.PortList.Add(link.OutputPort)

                    If Not inputRegion.IsChecked Then
                        listDestination.Add(inputRegion)
                    End If

                    listDestinationBackUp.Add(inputRegion)
                    inputRegion.Links.Add(link)
                Else
                    link.InputPort.IndexPath = New Point() {Nothing}
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Returns True, so MakeLink stops, when the block has no region for the port; every link
        ''' then gets a placeholder index path and pixel path. Otherwise the port's region becomes
        ''' the search start at length 0, its neighbours are relaxed, and the region of each link's
        ''' input port is collected as a destination.
        ''' </summary>
        Private Function IsOutputPortOutSide(ByVal port As OutputPort, ByVal setFinished As RegionCollection, ByVal setUnfinished As ShortestPathCollection, ByVal listDestination As RegionCollection, ByVal listDestinationBackUp As RegionCollection) As Boolean
            Dim outputRegion = CType(port.Parent, Block).GetOutputPortRegion(port)

            If outputRegion Is Nothing Then
                For Each link In port.Links
                    link.InputPort.IndexPath = New Point() {Nothing}
                    link.Path = New PointF() {Nothing}
                Next
                Return True
            End If

            outputRegion.PortList.Add(port)
            outputRegion.PathLength = 0
            outputRegion.Direction = Sides.Left
            outputRegion.InLocation = Point.Round(port.PortLocation)

            If port.Links.Count > 0 Then
                Dim link = port.Links(0)

                outputRegion.PreferenceValue = link.GetPreferenceValue()
                ' Marking the start region finished here relaxes its neighbours before the main
                ' loop in MakeLink picks its first region.
                AddRegionToFinishedSet(outputRegion, setUnfinished, setFinished)

                For Each lk In port.Links
                    Dim block = CType(lk.InputPort.Parent, Block).GetInputPortRegion(CType(lk.InputPort, InputPort))

                    If block IsNot Nothing Then
                        block.PortList.Add(lk.InputPort)

                        ' listDestination only controls when the search loop stops, and reached
                        ' regions are removed from it. listDestinationBackUp keeps every
                        ' destination for GetLinks, including regions that were already IsChecked.
                        If Not block.IsChecked Then
                            listDestination.Add(block)
                        End If

                        listDestinationBackUp.Add(block)
                        block.Links.Add(lk)
                    Else
                        lk.InputPort.IndexPath = New Point() {Nothing}
                        ' An input port with no region gets the same placeholders as an
                        ' unreachable output port.
                        lk.Path = New PointF() {CType(Nothing, Point)}
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' Compares two points after rounding their distances with CInt. Example: (0,0)–(0,5) is
        ''' vertical, (0,0)–(3,0) is horizontal, and both (1,1)–(1,1) and (1,1)–(2,3) are undefined.
        ''' A difference of 0.5 or less rounds to 0 and counts as no difference.
        ''' </summary>
        Private Shared Function PositionStatus(ByVal p1 As PointF, ByVal p2 As PointF) As Int32
            Dim xDistance As Int32 = CInt((System.Math.Abs((p1.X - p2.X))))
            Dim yDistance As Int32 = CInt((System.Math.Abs((p1.Y - p2.Y))))

            If (xDistance <= 0) Then
                If (yDistance <= 0) Then
                    Return (Direction_Undefined)
                Else
                    Return (Direction_Vertical)
                End If
            Else
                If (yDistance <= 0) Then
                    Return (Direction_Horizontal)
                Else
                    Return (Direction_Undefined)
                End If
            End If
        End Function


#Region "init regions"

        ''' <summary>
        ''' Relaxes, through GetDistance and CheckRegion, each neighbour on every side of the region
        ''' that is not yet IsChecked. It then moves the region from the unfinished collection to
        ''' the finished one.
        ''' </summary>
        Private Sub AddRegionToFinishedSet(ByVal regionChecked As RegionRectangle, ByVal listFrom As ShortestPathCollection, ByVal listTo As RegionCollection)
            For Each index As Sides In [Enum].GetValues(GetType(Sides))
                For Each r In regionChecked(index)
                    If r.IsChecked Then
                        Continue For
                    End If

                    CheckRegion(regionChecked, r, index, GetDistance(r, regionChecked, index))
                Next
            Next

            listTo.Add(regionChecked)
            listFrom.Remove(regionChecked)
        End Sub

        ''' <summary>
        ''' Relaxation step. Nothing changes when no path exists. A region that already has a Next
        ''' is updated only when the new total is strictly shorter. Example: the checked region is
        ''' at 100 and the step costs 30, so a neighbour at 120 keeps its route while a neighbour at
        ''' 140 switches to 130. A region without a Next always takes the new route.
        ''' </summary>
        Private Sub CheckRegion(ByVal regionChecked As RegionRectangle, ByVal region As RegionRectangle, ByVal index As Sides, ByRef regionPath As RegionPath)
            If regionPath.TypeIndex = Enums.RegionPathTypes.NoPathFound Then
                Return
            End If

            If region.Next IsNot Nothing Then
                Dim pathLength = regionChecked.PathLength + regionPath.GetPathLength()

                If region.PathLength <= pathLength Then
                    Return
                End If

                ' Direction records the side through which the region is entered, which is the
                ' dual of the side on which it was found.
                region.Direction = RegionRectangle.GetDualIndex(index)
                region.PathLength = pathLength
                region.Next = regionChecked
                region.RegionPath = regionPath
                region.InLocation = Point.Round(region.PathToNext(0))
                region.OutLocation = regionPath.Point(PointPositions.To)
            Else
                region.PathLength = regionChecked.PathLength + regionPath.GetPathLength()
                region.Next = regionChecked
                region.RegionPath = regionPath
                region.InLocation = Point.Round(region.PathToNext(0))
                region.Direction = RegionRectangle.GetDualIndex(index)
                region.OutLocation = regionPath.Point(PointPositions.To)
            End If
        End Sub

#End Region

#End Region

#Region "link algorithm"
        ''' <summary>
        ''' Prices the step from regionFrom into its neighbour regionTo on the given side. The
        ''' overlap span, given as start and length, is turned into a pair of indexes, and
        ''' regionFrom's InLocation becomes the entry point. Both are passed to
        ''' regionFrom.Paths.GetRegionPath, together with regionFrom's own entry direction.
        ''' </summary>
        Private Function GetDistance(ByVal regionTo As RegionRectangle, ByVal regionFrom As RegionRectangle, ByVal direction As Sides) As RegionPath
            Dim intersect = GetIntersectionRectangle(direction, regionTo.Bounds, regionFrom.Bounds)
            Dim firstIndex = Me.m_GlobalManager.Fields.GetIndexByValueWidth(intersect.X)
            ' intersect.X is the start of the span and intersect.Y its length, so the second index
            ' is taken at start + length.
            Dim secondIndex = Me.m_GlobalManager.Fields.GetIndexByValueWidth(intersect.X + intersect.Y)
            Dim inputRegion = New InputRegion(m_GlobalManager.Fields.GetIndexByValueWidth((regionFrom.InLocation.X)), m_GlobalManager.Fields.GetIndexByValueHeight((regionFrom.InLocation.Y)), regionFrom.Paths.VerticalLowerBoundIndex, regionFrom.Paths.VerticalUpperBoundIndex)
            Dim outputRegion = New OutputRegion(firstIndex, secondIndex, inputRegion.LowerBound, inputRegion.SupperBound)
            Return regionFrom.Paths.GetRegionPath(outputRegion, inputRegion, regionFrom.Direction, direction)
        End Function

        ''' <summary>
        ''' Stretches rect by the configured intersection width toward rectBase, intersects the two,
        ''' and returns the shared edge as a Point holding a start and a length. That is (X, Width)
        ''' for Top and Bottom and (Y, Height) for Left and Right. Example: for Top, rect
        ''' (0,0,50,20) with width 4 becomes height 24; against (10,22,30,40) this gives (10,30).
        ''' Any other side returns (0,0).
        ''' </summary>
        Private Function GetIntersectionRectangle(ByVal direction As Sides, ByVal rect As Rectangle, ByVal rectBase As Rectangle) As Point

            Dim l = m_GlobalManager.Size(Sizes.Intersection).Width

            Select Case direction
                Case Sides.Bottom
                    rect.Y -= l
                    rect = Rectangle.Intersect(rect, rectBase)
                    Return New Point(rect.X, rect.Width)
                Case Sides.Left
                    rect.Width += l
                    rect = Rectangle.Intersect(rect, rectBase)
                    Return New Point(rect.Y, rect.Height)
                Case Sides.Right
                    rect.X -= l
                    rect = Rectangle.Intersect(rect, rectBase)
                    Return New Point(rect.Y, rect.Height)
                Case Sides.Top
                    rect.Height += l
                    rect = Rectangle.Intersect(rect, rectBase)
                    Return New Point(rect.X, rect.Width)
            End Select
        End Function

        ''' <summary>
        ''' Works on a copy of the unfinished set. For each region it tries SetSupperRegion on the
        ''' top side, and on the bottom side only if that fails. It returns True if any call
        ''' succeeded; when it returns False, MakeLink gives up on the remaining destinations.
        ''' </summary>
        Private Function IsSupperLinked(ByVal setUnfinished As ShortestPathCollection) As Boolean
            Dim list As New RegionCollection(False)
            For Each reg In setUnfinished
                list.Add(reg)
            Next

            Dim b = False

            For Each item In list
                If item.SetSupperRegion(Sides.Top) Then
                    b = True
                Else
                    b = b Or item.SetSupperRegion(Sides.Bottom)
                End If
            Next

            list.Clear()
            Return b
        End Function

#End Region

        ''' <summary>
        ''' Tries to route the port without a search. A link counts when it is already checked with
        ''' a valid index path, or when its simplified basic path is valid. The result is True only
        ''' if every link counts. Links whose input port location is invalid never count, so they
        ''' force a full search. isAllOld stays True only if no link needed a new basic path; it is
        ''' left untouched when the output location itself is invalid.
        ''' </summary>
        Private Function AllBasicPathValid(ByVal g As System.Drawing.Graphics, ByVal outputPort As OutputPort, ByVal shapes As ShapeCollection, ByRef isAllOld As Boolean) As Boolean
            Dim validLinks As Int32 = 0

            If m_GlobalManager.Fields.IsValidLocation(outputPort.PortLocation) Then
                isAllOld = True
                For Each link In outputPort.Links
                    Dim inputPort = CType(link.InputPort, InputPort)

                    If Not m_GlobalManager.Fields.IsValidLocation(inputPort.PortLocation) Then
                        Continue For
                    End If

                    If link.IsChecked AndAlso fields.IsPathIndexValid(link.InputPort.IndexPath) Then
                        validLinks += 1
                    Else
                        isAllOld = False
                        link.IsChecked = False
                        Dim ps = link.GetBasicIndexPath(inputPort, outputPort, shapes)

                        ' A basic path of one point or fewer means there is no basic route; the
                        ' link stays unchecked for the region search.
                        If ps.Length <= 1 Then
                            Continue For
                        End If

                        MinimizeMiddleIndexPoint(ps)
                        link.InputPort.IndexPath = ps

                        If Me.fields.IsPathIndexValid(link.InputPort.IndexPath) Then
                            link.IsChecked = True
                            validLinks += 1
                        End If
                    End If
                Next
            End If

            Return validLinks = outputPort.Links.Count
        End Function


        ''' <summary>
        ''' Zeroes the per-search values StepPath, Weight and Order on every region that the global
        ''' manager holds.
        ''' </summary>
        Private Sub ClearRegisterTraces()
            For Each r In m_GlobalManager.Regions
                r.StepPath = Nothing
                r.Weight = 0
                r.Order = 0
            Next
        End Sub

        ''' <summary>
        ''' Routes the links of one port. If every basic path is valid, it returns True only when
        ''' some of them were new. It returns False when the port's block has no region for it.
        ''' Otherwise it runs the region search, builds the paths in GetLinks and returns True.
        ''' </summary>
        Public Function MakeLink(ByVal g As System.Drawing.Graphics, ByVal outputPort As OutputPort, ByVal list As RegionCollection) As Boolean
            Dim timeStart As Int64 = System.Environment.TickCount
            Dim currentTime As Int64
            Dim timeTotal = timeStart
            Dim bTotalOld As Boolean

            If AllBasicPathValid(g, outputPort, m_GlobalManager.Shapes, bTotalOld) Then
                Return Not bTotalOld
            End If

            Dim setFinished As New RegionCollection(True)
            Dim setUnfinished As New ShortestPathCollection()
            Dim listDestination As New RegionCollection(False)
            Dim listDestinationBackUp As New RegionCollection(False)

            ' The reference point is set to the port before the regions are reset and the port's
            ' region is seeded.
            m_GlobalManager.Fields.SetReferencePoint((Point.Round(outputPort.PortLocation)))
            InitializeRegions(list, setUnfinished)

            If IsOutputPortOutSide(outputPort, setFinished, setUnfinished, listDestination, listDestinationBackUp) Then
                Return False
            End If

            If Logger.IsDebugEnabled Then
                currentTime = System.Environment.TickCount
                Logger.Debug("MakeLinks: initialize region Time used {0} seconds.", (currentTime - timeStart) / 1000)
                timeStart = currentTime
            End If

            ' With no destination left to reach, each unchecked link gets placeholder paths, and
            ' the search loop below does not run.
            If listDestination.Count = 0 Then
                For Each link In outputPort.Links
                    If Not link.IsChecked Then
                        link.IndexPath = New Point() {Nothing}
                        link.InputPort.IndexPath = New Point() {Nothing}
                    End If
                Next
            End If

            ' Picks setUnfinished(0). A reached region (below Infinity) is finished, its
            ' neighbours are relaxed, and it is removed from the destinations. If the region is
            ' unreached and IsSupperLinked changes nothing, the destinations are cleared, so the
            ' loop ends and the destinations still unreached get placeholders in GetLinks.
            Do While (setUnfinished.Count > 0 AndAlso listDestination.Count > 0)

                Dim pathMin As RegionRectangle = setUnfinished(0)

                If (pathMin.PathLength < Infinity) Then
                    AddRegionToFinishedSet(pathMin, setUnfinished, setFinished)

                    If (listDestination.Contains(pathMin)) Then
                        listDestination.Remove(pathMin)
                    End If
                Else
                    If Not IsSupperLinked(setUnfinished) Then
                        listDestination.Clear()
                    End If
                End If
            Loop

            If Logger.IsDebugEnabled Then
                currentTime = System.Environment.TickCount
                Logger.Debug("MakeLinks: shortest path algorithm Time used {0} seconds.", (currentTime - timeStart) / 1000)
                timeStart = currentTime
            End If

            ' GetLinks needs the backup list because listDestination has been emptied as regions
            ' were reached; all four working collections are cleared afterwards.
            GetLinks(outputPort, listDestinationBackUp)
            listDestination.Clear()
            listDestinationBackUp.Clear()
            setFinished.Clear()
            setUnfinished.Clear()

            If Logger.IsDebugEnabled Then
                currentTime = System.Environment.TickCount
                Logger.Debug("MakeLinks: generates links Time used {0} seconds and total time {1} seconds.", (currentTime - timeStart) / 1000, (currentTime - timeTotal) / 1000)
                timeStart = currentTime
            End If

            Return True
        End Function

        ''' <summary>
        ''' Clamps setpoint to the range. Examples: (5,10,20) gives 10, (25,10,20) gives 20 and
        ''' (15,10,20) gives 15. The lower bound is tested first, so a reversed range (5,20,10)
        ''' gives 20.
        ''' </summary>
        Public Shared Function GetValidIntervalValue(ByVal setpoint As Int32, ByVal startValue As Int32, ByVal endValue As Int32) As Int32
            Select Case setpoint
                Case Is <= startValue
                    Return startValue
                Case Is >= endValue
                    Return endValue
            End Select

            Return setpoint
        End Function

        Private Function GetNearestPoint(ByVal ps As Point()) As Point
            ' Returns the first point without comparing distances; an empty array raises an index
            ' error.
            Return ps(0)
        End Function

        ''' <summary>
        ''' Merges runs of points that go in the same direction. Paths of more than five points are
        ''' then also optimised forward and, by reversing, optimising and reversing back, from the
        ''' other end, with merging after each pass. The start point stays first.
        ''' </summary>
        Private Function OptimizationofPath(ByVal ps As PointF()) As PointF()
            MinimizeMiddlePoint(ps)

            If ps.GetUpperBound(0) > 4 Then
                ps = OptimizePath(ps)
                MinimizeMiddlePoint(ps)
                ps = ReverseVector(ps)
                ps = OptimizePath(ps)
                MinimizeMiddlePoint(ps)
                ps = ReverseVector(ps)
            End If

            Return ps
        End Function

        ''' <summary>
        ''' Index-path twin of OptimizationofPath, built on MinimizeMiddleIndexPoint and
        ''' OptimizeIndexPath.
        ''' </summary>
        Private Function OptimizationIndexPath(ByVal ps As Point()) As Point()
            MinimizeMiddleIndexPoint(ps)

            If ps.GetUpperBound(0) > 4 Then
                ps = OptimizeIndexPath(ps)
                MinimizeMiddleIndexPoint(ps)
                ps = ReverseVector(ps)
                ps = OptimizeIndexPath(ps)
                MinimizeMiddleIndexPoint(ps)
                ps = ReverseVector(ps)
            End If

            Return ps
        End Function

        ''' <summary>
        ''' A single forward OptimizePath pass for paths of more than five points, with no merging
        ''' of points.
        ''' </summary>
        Private Function SimpleOptimization(ByVal ps As PointF()) As PointF()
            If ps.GetUpperBound(0) > 4 Then
                Return OptimizePath(ps)
            End If

            Return ps
        End Function


        ''' <summary>
        ''' Builds the index path of each destination link from the region chain. Length 0 means the
        ''' output and input are in the same region, so a horizontal path is used. A length at or
        ''' above Infinity means the region was never reached, so links from this output get
        ''' placeholders. Otherwise the region's exit path is joined to the input port and every
        ''' region's IndexPathToNext is appended, following Next back to the output port's region.
        ''' </summary>
        Private Sub GetLinks(ByVal outputPort As OutputPort, ByVal listDestination As RegionCollection)
            For Each destinationRegion In listDestination
                Dim length = destinationRegion.PathLength

                If length = 0 Then
                    'special case: the start and the goling ports are in same region
                    For Each link In destinationRegion.Links
                        If link.IsChecked Then
                            Continue For
                        End If

                        Dim inputPort = CType(link.InputPort, InputPort)
                        link.InputPort.IndexPath = m_GlobalManager.Fields.GetIndexPath(destinationRegion.Paths.GetHorizontalPath(inputPort, outputPort))
                        link.IsChecked = True
                    Next
                ElseIf length >= Infinity Then
                    'special case: the goling port is not reachable
                    For Each link In destinationRegion.Links
                        If link.IsChecked Then
                            Continue For
                        End If

                        If link.OutputPort IsNot outputPort Then
                            Continue For
                        End If

                        link.InputPort.IndexPath = New Point() {Nothing}
                    Next
                Else
                    For Each link In destinationRegion.Links
                        If link.IsChecked Then
                            Continue For
                        End If

                        ' Size estimate for the path: the chain's PathSize plus 2, grown below by
                        ' the points beyond three that ConnectToInput returns. A three-point join
                        ' adds 0, and a five-point join adds 2.
                        Dim tmpLength = destinationRegion.PathSize + 2
                        Dim inputPort = link.InputPort
                        Dim ps = destinationRegion.IndexPathToNext

                        If ps Is Nothing Then
                            link.InputPort.IndexPath = New Point() {Nothing}
                            Continue For
                        End If

                        ' ConnectToInput may shift the X of ps(0) and ps(1) in place. The clone
                        ' lets the region be reset to its original points once this link is done,
                        ' so that the next link starts from the same points.
                        Dim indexPath = CType(ps.Clone, Point())

                        Dim path = Me.ConnectToInput(ps, m_GlobalManager.Fields.GetIndexPoint((inputPort.PortLocation)), 0)

                        ' A one-point result means the join failed. The placeholder is stored, and
                        ' the link stays unchecked.
                        If path.Length = 1 Then
                            link.InputPort.IndexPath = path
                            Continue For
                        End If

                        ' The region is given the shifted points, so that the chain walk below
                        ' reads the adjusted exit path.
                        destinationRegion.ResetIndexPoint(ps)
                        tmpLength += path.GetUpperBound(0) - 2
                        ps = path

                        Dim pt = m_GlobalManager.Fields.GetIndexPoint(inputPort.PortLocation)

                        inputPort.ReDimIndexPath(tmpLength, pt)
                        inputPort.UpdateIndexPath(ps)

                        Dim nextRegion = destinationRegion
                        Do While nextRegion.Next IsNot Nothing
                            inputPort.UpdateIndexPath(nextRegion.IndexPathToNext())
                            nextRegion = nextRegion.Next
                        Loop

                        link.InputPort.IndexPath = OptimizationIndexPath(inputPort.IndexPath)
                        link.IsChecked = True
                        destinationRegion.ResetIndexPoint(indexPath)
                    Next


                End If
            Next
        End Sub

        ''' <summary>
        ''' Compares exact coordinates, so a link matches only if both port locations equal the
        ''' given whole numbers.
        ''' </summary>
        Private Function IsSelectedLink(ByVal link As Link, ByVal x1 As Int32, ByVal y1 As Int32, ByVal x2 As Int32, ByVal y2 As Int32) As Boolean
            If link.OutputPort.PortLocation.X = x1 Then
                If link.OutputPort.PortLocation.Y = y1 Then
                    If link.InputPort.PortLocation.X = x2 Then
                        If link.InputPort.PortLocation.Y = y2 Then
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns a new reversed array and leaves the input unchanged.
        ''' </summary>
        Friend Function ReverseVector(ByVal ps As PointF()) As PointF()
            Dim upperBound As Int32 = ps.GetUpperBound(0)
            Dim reversed(upperBound) As PointF

            For i = 0 To upperBound
                reversed(i) = ps(upperBound - i)
            Next

            Return reversed
        End Function

        Friend Function ReverseVector(ByVal ps As Point()) As Point()
            Dim upperBound As Int32 = ps.GetUpperBound(0)
            Dim reversed(upperBound) As Point

            For i = 0 To upperBound
                reversed(i) = ps(upperBound - i)
            Next

            Return reversed
        End Function

        ''' <summary>
        ''' Drops copies of the last point from the end, then keeps a middle point only where the
        ''' path switches between vertical and horizontal. Zero-length and diagonal steps do not
        ''' count as a switch. Example: (0,0),(0,5),(0,9),(4,9) becomes (0,0),(0,9),(4,9). Arrays of
        ''' three points or fewer, counting after the trim, are left exactly as they were.
        ''' </summary>
        Friend Shared Sub MinimizeMiddlePoint(ByRef ps As PointF())
            Dim upperIndex As Int32 = ps.GetUpperBound(0)

            If upperIndex > 1 Then
                Dim index As Int32 = upperIndex - 1

                Do While (index >= 0 AndAlso ps(upperIndex).Equals(ps(index)))
                    index -= 1
                    upperIndex -= 1
                Loop
            End If

            ' pointer is the next slot to fill. ps is compacted in place, and ReDim Preserve
            ' shortens the caller's array through ByRef.
            If upperIndex > 1 Then
                Dim pointer As Int32 = 1
                Dim lastStatus As Int32 = PositionStatus(ps(0), ps(1))

                For i = 2 To upperIndex
                    Dim status As Int32 = PositionStatus(ps(i - 1), ps(i))

                    If (status <> lastStatus AndAlso status <> Direction_Undefined) Then
                        If (lastStatus <> Direction_Undefined) Then
                            ps(pointer) = ps(i - 1)
                            pointer += 1
                        End If
                        lastStatus = status
                    End If
                Next

                ps(pointer) = ps(upperIndex)

                If (pointer <> upperIndex) Then
                    ReDim Preserve ps(pointer)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Integer twin of MinimizeMiddlePoint; here -1 plays the role of Direction_Undefined.
        ''' </summary>
        Friend Shared Sub MinimizeMiddleIndexPoint(ByRef ps As Point())
            Dim upperIndex As Int32 = ps.GetUpperBound(0)

            If upperIndex > 1 Then
                Dim index = upperIndex - 1

                Do While index >= 0 AndAlso ps(upperIndex).Equals(ps(index))
                    index -= 1
                    upperIndex -= 1
                Loop
            End If

            If upperIndex > 1 Then
                Dim pointer = 1
                Dim lastStatus = PositionStatus(ps(0), ps(1))

                For i = 2 To upperIndex
                    Dim status = PositionStatus(ps(i - 1), ps(i))

                    If status <> lastStatus AndAlso status <> -1 Then
                        If lastStatus <> -1 Then
                            ps(pointer) = ps(i - 1)
                            pointer += 1
                        End If

                        lastStatus = status
                    End If
                Next

                ps(pointer) = ps(upperIndex)

                If pointer <> upperIndex Then
                    ReDim Preserve ps(pointer)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Classifies the segment as a single point, vertical, horizontal or diagonal. The ByRef
        ''' points are only read.
        ''' </summary>
        Friend Shared Function GetLineStatus(ByRef p1 As Point, ByRef p2 As Point) As PathType
            If (p1.X = p2.X) Then
                If (p1.Y = p2.Y) Then
                    Return (PathType.Point)
                Else
                    Return (PathType.Vertical)
                End If
            Else
                If (p1.Y = p2.Y) Then
                    Return (PathType.Horizontal)
                Else
                    Return (PathType.Diagonal)
                End If
            End If
        End Function

        ''' <summary>
        ''' For paths of more than five points, slides a window of four points (index − 3 to index)
        ''' over the path and lets ChangeValues replace U-turns and Z-turns where the needed cells
        ''' are free; ChangeValues rewrites ps in place. The first point of each window left
        ''' unchanged is copied out, and the last four points are always copied. Example: with
        ''' upperIndex 6 only windows 4 and 5 are tested.
        ''' </summary>
        Friend Function OptimizePath(ByVal ps As PointF()) As PointF()
            Dim upperIndex As Int32 = ps.GetUpperBound(0)

            If (upperIndex > 4) Then
                Dim newPath(upperIndex) As PointF
                Dim count As Int32 = 0 ' the number of eliminated points
                Dim newIndex As Int32 = 1
                newPath(0) = ps(0)

                For index = 4 To upperIndex - 1
                    Dim changeType = Me.ChangeValues(ps, index - 3, index)

                    Select Case changeType
                        Case Enums.ChangeTypes.VerticalUTurnHorizontal, Enums.ChangeTypes.VerticalZTurnHorizontal, Enums.ChangeTypes.HorizontalUTurnVertical, Enums.ChangeTypes.HorizontalZTurnVertical
                            count += 2
                            ps(index) = ps(index - 1)
                            ps(index - 1) = ps(index - 2)
                            ' Changing the loop variable here makes the loop skip the next window,
                            ' which starts inside the points that were just shifted.
                            index += 1
                            Continue For
                        Case Enums.ChangeTypes.VerticalUTurnVertical, Enums.ChangeTypes.VerticalZTurnVertical, Enums.ChangeTypes.HorizontalUTurnHorizontal, Enums.ChangeTypes.HorizontalZTurnHorizontal

                            ' For turns that end in the same direction, after the first window the
                            ' window's first two points are folded onto the point before them.
                            If (index > 4) Then

                                ps(index - 3) = ps(index - 4)
                                ps(index - 2) = ps(index - 4)
                            End If
                            count += 2
                            Continue For
                        ' Only NoChange reaches the copy below; Case Else skips it for any other
                        ' result.
                        Case Enums.ChangeTypes.NoChange

                        Case Else
                            Continue For
                    End Select

                    newPath(newIndex) = ps(index - 3)
                    newIndex += 1

                Next

                ' The last four points are copied whatever the windows did, so the end point is
                ' always kept.
                For index = 0 To 3
                    newPath(newIndex + index) = ps(upperIndex - 3 + index)
                Next

                ReDim Preserve newPath(newIndex + 3)
                ps = newPath
            End If

            Return ps
        End Function

        ''' <summary>
        ''' Index-path twin of OptimizePath, using ChangeIndex. Only a NoChange window copies its
        ''' first point, and the last four points are always kept.
        ''' </summary>
        Friend Function OptimizeIndexPath(ByVal ps As Point()) As Point()
            Dim upperIndex As Int32 = ps.GetUpperBound(0)

            If (upperIndex > 4) Then
                Dim list(upperIndex) As Point
                Dim newPointLength As Int32 = 0
                Dim newPointPointer As Int32 = 1
                list(0) = ps(0)

                For i = 4 To upperIndex - 1
                    Dim lineType = Me.ChangeIndex(ps, i - 3, i)
                    Select Case lineType
                        Case Enums.ChangeTypes.VerticalUTurnHorizontal, Enums.ChangeTypes.VerticalZTurnHorizontal, Enums.ChangeTypes.HorizontalZTurnVertical, Enums.ChangeTypes.HorizontalUTurnVertical
                            newPointLength += 2
                            ps(i) = ps(i - 1)
                            ps(i - 1) = ps(i - 2)
                            i += 1
                        Case Enums.ChangeTypes.VerticalZTurnVertical, Enums.ChangeTypes.VerticalUTurnVertical, Enums.ChangeTypes.HorizontalZTurnHorizontal, Enums.ChangeTypes.HorizontalUTurnHorizontal
                            If (i > 4) Then
                                ps(i - 3) = ps(i - 4)
                                ps(i - 2) = ps(i - 4)
                            End If
                            newPointLength += 2
                        Case Enums.ChangeTypes.NoChange
                            list(newPointPointer) = ps(i - 3)
                            newPointPointer += 1
                    End Select
                Next

                For index As Int32 = 0 To 3
                    list(newPointPointer + index) = ps(upperIndex - 3 + index)
                Next

                ReDim Preserve list((newPointPointer + 3))
                ps = list
            End If

            Return ps
        End Function

        ''' <summary>
        ''' Converts the pixel row and column span to grid indexes before asking Fields about a
        ''' horizontal run.
        ''' </summary>
        Private Function IsHorizontalValueAvailable(ByVal verticalValue As Int32, ByVal startValue As Int32, ByVal endValue As Int32) As Boolean
            Return m_GlobalManager.Fields.IsHorizontalAvailable(m_GlobalManager.Fields.GetIndexByValueHeight(verticalValue), m_GlobalManager.Fields.GetIndexByValueWidth(startValue), m_GlobalManager.Fields.GetIndexByValueWidth(endValue))
        End Function

        ''' <summary>
        ''' Converts the pixel column and row span to grid indexes before asking Fields about a
        ''' vertical run.
        ''' </summary>
        Private Function IsVerticalValueAvailable(ByVal horizontalValue As Int32, ByVal startValue As Int32, ByVal endValue As Int32) As Boolean
            Return m_GlobalManager.Fields.IsVerticalAvailable(m_GlobalManager.Fields.GetIndexByValueWidth(horizontalValue), m_GlobalManager.Fields.GetIndexByValueHeight(startValue), m_GlobalManager.Fields.GetIndexByValueHeight(endValue))
        End Function

        ''' <summary>
        ''' Looks at four points: ps(s), ps(s+1), ps(s+2) and ps(e), where callers pass e = s + 3.
        ''' If both ends lie on the same side of ps(s+1) it is a U-turn; opposite sides make a
        ''' Z-turn. If the needed runs are free, ps(s+2) moves to a new corner and ps(s+1) onto
        ''' ps(s). Example: (0,10),(0,0),(20,0),(20,30) with free row 10 becomes
        ''' (0,10),(0,10),(20,10),(20,30), returning VerticalUTurnVertical.
        ''' </summary>
        Friend Function ChangeValues(ByRef ps As PointF(), ByVal startIndex As Int32, ByVal endIndex As Int32) As Enums.ChangeTypes
            Dim difValue1 As Int32, difValue2 As Int32, signValue As Int32

            If (ps(startIndex).X = ps(startIndex + 1).X) Then

                difValue1 = CInt((ps(startIndex).Y - ps(startIndex + 1).Y))
                difValue2 = CInt((ps(endIndex).Y - ps(startIndex + 1).Y))
                signValue = CInt((Math.Sign(difValue1) * System.Math.Sign(difValue2)))

                If (signValue > 0) Then

                    If (System.Math.Abs(difValue1) < System.Math.Abs(difValue2)) Then

                        If (IsHorizontalValueAvailable(CInt((ps(startIndex).Y)), CInt((ps(startIndex).X)), CInt((ps(endIndex).X)))) Then

                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.VerticalUTurnVertical)
                        End If
                    Else

                        If (IsHorizontalValueAvailable(CInt((ps(endIndex).Y)), CInt((ps(startIndex).X)), CInt((ps(endIndex).X)))) Then

                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (ChangeTypes.VerticalUTurnHorizontal)
                        End If
                    End If
                ElseIf (signValue = 0) Then
                Else

                    ' Z-turn: first tries running along the start row and then down the end
                    ' column; if that fails, it tries the end row with the start column. Each
                    ' option needs both its horizontal and its vertical run to be free.
                    If (IsHorizontalValueAvailable(CInt((ps(startIndex).Y)), CInt((ps(startIndex).X)), CInt((ps(endIndex).X))) = True) Then

                        If (IsVerticalValueAvailable(CInt((ps(endIndex).X)), CInt((ps(startIndex).Y)), CInt((ps(startIndex + 1).Y))) = True) Then

                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (ChangeTypes.VerticalZTurnVertical)
                        End If
                    End If

                    If (IsHorizontalValueAvailable(CInt((ps(endIndex).Y)), CInt((ps(startIndex).X)), CInt((ps(endIndex).X))) = True) Then

                        If (IsVerticalValueAvailable(CInt((ps(startIndex).X)), CInt((ps(startIndex + 1).Y)), CInt((ps(endIndex).Y))) = True) Then

                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.VerticalZTurnHorizontal)
                        End If
                    End If
                End If
            Else

                difValue1 = CInt((ps(startIndex).X - ps(startIndex + 1).X))
                difValue2 = CInt((ps(endIndex).X - ps(startIndex + 1).X))
                signValue = CInt((System.Math.Sign(difValue1) * System.Math.Sign(difValue2)))

                If (signValue > 0) Then

                    If (System.Math.Abs(difValue1) < System.Math.Abs(difValue2)) Then

                        If (IsVerticalValueAvailable(CInt((ps(startIndex).X)), CInt((ps(startIndex).Y)), CInt((ps(endIndex).Y))) = True) Then

                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalUTurnHorizontal)
                        End If
                    Else

                        If (IsVerticalValueAvailable(CInt((ps(endIndex).X)), CInt((ps(startIndex).Y)), CInt((ps(endIndex).Y))) = True) Then

                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalUTurnVertical)
                        End If
                    End If

                ElseIf (signValue < 0) Then

                    If (IsHorizontalValueAvailable(CInt((ps(endIndex).Y)), CInt((ps(startIndex).X)), CInt((ps(startIndex + 1).X))) = True) Then

                        If (IsVerticalValueAvailable(CInt((ps(startIndex).X)), CInt((ps(startIndex).Y)), CInt((ps(endIndex).Y))) = True) Then

                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalZTurnHorizontal)
                        End If
                    End If

                    If (IsHorizontalValueAvailable(CInt((ps(startIndex).Y)), CInt((ps(endIndex).X)), CInt((ps(startIndex + 1).X))) = True) Then

                        If (IsVerticalValueAvailable(CInt((ps(endIndex).X)), CInt((ps(startIndex).Y)), CInt((ps(endIndex).Y))) = True) Then

                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalZTurnVertical)
                        End If
                    End If

                End If

            End If

            Return (Enums.ChangeTypes.NoChange)
        End Function

        ''' <summary>
        ''' Same decisions as ChangeValues, but on index points, so Fields is queried directly
        ''' without any pixel-to-index conversion.
        ''' </summary>
        Friend Function ChangeIndex(ByRef ps As Point(), ByVal startIndex As Int32, ByVal endIndex As Int32) As Enums.ChangeTypes
            Dim difValue1 As Int32, difValue2 As Int32, signValue As Int32

            If (ps(startIndex).X = ps(startIndex + 1).X) Then

                difValue1 = ps(startIndex).Y - ps(startIndex + 1).Y
                difValue2 = ps(endIndex).Y - ps(startIndex + 1).Y
                signValue = Math.Sign(difValue1) * Math.Sign(difValue2)

                If (signValue > 0) Then

                    If (Math.Abs(difValue1) < Math.Abs(difValue2)) Then

                        If (fields.IsHorizontalAvailable(ps(startIndex).Y, ps(startIndex).X, ps(endIndex).X)) Then

                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.VerticalUTurnVertical)
                        End If
                    Else

                        If (fields.IsHorizontalAvailable(ps(endIndex).Y, ps(startIndex).X, ps(endIndex).X)) Then

                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (ChangeTypes.VerticalUTurnHorizontal)
                        End If
                    End If
                ElseIf (signValue = 0) Then

                Else

                    If (fields.IsHorizontalAvailable(ps(startIndex).Y, ps(startIndex).X, ps(endIndex).X)) Then

                        If (fields.IsVerticalAvailable(ps(endIndex).X, ps(startIndex).Y, ps(startIndex + 1).Y)) Then

                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (ChangeTypes.VerticalZTurnVertical)
                        End If
                    End If

                    If (fields.IsHorizontalAvailable(ps(endIndex).Y, ps(startIndex).X, ps(endIndex).X)) Then

                        If (fields.IsVerticalAvailable(ps(startIndex).X, ps(startIndex + 1).Y, ps(endIndex).Y)) Then

                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.VerticalZTurnHorizontal)
                        End If
                    End If
                End If
            Else

                difValue1 = ps(startIndex).X - ps(startIndex + 1).X
                difValue2 = ps(endIndex).X - ps(startIndex + 1).X
                signValue = Math.Sign(difValue1) * Math.Sign(difValue2)

                If (signValue > 0) Then

                    If (Math.Abs(difValue1) < Math.Abs(difValue2)) Then

                        If (fields.IsVerticalAvailable(ps(startIndex).X, ps(startIndex).Y, ps(endIndex).Y)) Then

                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalUTurnHorizontal)
                        End If
                    Else
                        If (fields.IsVerticalAvailable(ps(endIndex).X, ps(startIndex).Y, ps(endIndex).Y)) Then

                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalUTurnVertical)
                        End If
                    End If

                ElseIf (signValue < 0) Then

                    If (fields.IsHorizontalAvailable(ps(endIndex).Y, ps(startIndex).X, ps(startIndex + 1).X)) Then

                        If (fields.IsVerticalAvailable(ps(startIndex).X, ps(startIndex).Y, ps(endIndex).Y)) Then

                            ps(startIndex + 2).Y = ps(endIndex).Y
                            ps(startIndex + 2).X = ps(startIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalZTurnHorizontal)
                        End If
                    End If

                    If (fields.IsHorizontalAvailable(ps(startIndex).Y, ps(endIndex).X, ps(startIndex + 1).X)) Then

                        If (fields.IsVerticalAvailable(ps(endIndex).X, ps(startIndex).Y, ps(endIndex).Y)) Then

                            ps(startIndex + 2).Y = ps(startIndex).Y
                            ps(startIndex + 2).X = ps(endIndex).X
                            ps(startIndex + 1) = ps(startIndex)

                            Return (Enums.ChangeTypes.HorizontalZTurnVertical)
                        End If
                    End If

                End If

            End If

            Return (Enums.ChangeTypes.NoChange)
        End Function

#End Region

#Region "Shortest path"

#Region "GetTurnedPathForEndof Compose"

        ''' <summary>
        ''' Builds a pixel path from inputPort to outPoint around rectRegion, working in indexes.
        ''' indexVH is the column Fields reports along the input row toward rect.X, and indexV the
        ''' row it reports along the output column toward the edge chosen below. Candidate rows must
        ''' run from the output column toward rect.Right at least back to indexVH. The input's own
        ''' row gives a three-point path; another row needs a free vertical run to the input row and
        ''' gives five points. {Nothing} means no route.
        ''' </summary>
        Public Function GetTurnedPathByRectangle(ByVal rectRegion As Rectangle, ByVal outPoint As Point, ByVal inputPort As InputPort) As Point()
            Dim rect = m_GlobalManager.Fields.GetIndexRectangle(rectRegion)
            Dim inPoint = m_GlobalManager.Fields.GetIndexPoint(inputPort.PortLocation)
            Dim l = inPoint.X - inputPort.MaxUsedIndex
            Dim outIndexPoint = m_GlobalManager.Fields.GetIndexPoint(outPoint)
            Dim indexV As Int32
            Dim indexVH As Int32
            Dim maxIndexH As Int32
            Dim NewAvailabillity As Fields.Availability = Fields.Availability.Unoccupied

            If Not m_GlobalManager.Fields.GetMaxIndexHorizontal(inPoint.Y, inPoint.X - 1, rect.X, indexVH, NewAvailabillity, maxIndexH) Then
                indexVH = inPoint.X
            End If

            ' Of rect's top and bottom rows, picks the one farther from the output point's row.
            Dim indexR = CInt(IIf(System.Math.Abs((outIndexPoint.Y - rect.Y)) < System.Math.Abs((outIndexPoint.Y - rect.Bottom)), rect.Bottom, rect.Y))

            If Not m_GlobalManager.Fields.GetMaxIndexVertical(outIndexPoint.X, outIndexPoint.Y, indexR, indexV, NewAvailabillity) Then
                indexV = outIndexPoint.Y
            End If


            Dim listIndex() = PointManager.GetIndexArray(System.Math.Min(outIndexPoint.Y, indexV), System.Math.Max(outIndexPoint.Y, indexV), inPoint.Y)

            For Each firstIndex In listIndex
                Dim indexLast As Int32

                If Not m_GlobalManager.Fields.GetMaxIndexHorizontal(firstIndex, outIndexPoint.X, rect.Right, indexLast, NewAvailabillity, maxIndexH) OrElse indexLast < indexVH Then
                    Continue For
                End If

                If firstIndex = inPoint.Y Then
                    Return New Point() {Point.Round(inputPort.PortLocation), New Point(outPoint.X, CInt((inputPort.PortLocation.Y))), outPoint}
                End If

                For Each secondIndex In PointManager.GetIndexArray(indexVH, indexLast, (inPoint.X + outIndexPoint.X) \ 2)
                    If m_GlobalManager.Fields.IsVerticalAvailable(secondIndex, firstIndex, inPoint.Y) Then
                        Dim p = New Point(m_GlobalManager.Fields.GetValueByIndexWidth(secondIndex), m_GlobalManager.Fields.GetValueByIndexHeight(firstIndex))
                        Return New Point() {Point.Round(inputPort.PortLocation), New Point(p.X, CInt((inputPort.PortLocation.Y))), p, New Point(outPoint.X, p.Y), outPoint}
                    End If
                Next

            Next

            Return {Nothing}

        End Function
#End Region


        ''' <summary>
        ''' Counter behind GetOutputPortOccupiedValue.
        ''' </summary>
        Private m_OccupiedValue As Int32 = OccupiedValueBase
        ''' <summary>
        ''' Keyed by the key that Fields reports for occupied cells. ConnectToInput looks up a
        ''' blocking output here to ask it to move away.
        ''' </summary>
        Private m_OutputManagers As New Dictionary(Of Int32, OutputLinkManager)
        ''' <summary>
        ''' Cleared at the start of each MakeLinks routing phase.
        ''' </summary>
        Private m_Operations As New Dictionary(Of String, OutputLinkManager.OperationRegistry)

        Friend ReadOnly Property Operations As Dictionary(Of String, OutputLinkManager.OperationRegistry)
            Get
                Return Me.m_Operations
            End Get
        End Property

        Public ReadOnly Property OutputManagers As Dictionary(Of Int32, OutputLinkManager)
            Get
                Return Me.m_OutputManagers
            End Get
        End Property

        ''' <summary>
        ''' Joins a region's exit path to the input index. A two-point path goes to
        ''' GetLastRegionPath. Longer paths go left or right according to the X of path(1) against
        ''' path(2), and equal X tries left and then right. On a first failure, the output manager
        ''' whose key was recorded in t is asked to move away from the blocked span; if it does, its
        ''' paths are reset and the join is retried once, with count 1.
        ''' </summary>
        Public Function ConnectToInput(ByRef path As Point(), ByVal inputIndex As Point, ByVal count As Int32) As Point()
            Dim t As New BlockRegion

            If path Is Nothing OrElse path.Length = 1 Then
                Return {Nothing}
            End If

            Dim path2 As Point()

            If path.Length = 2 Then
                path2 = GetLastRegionPath(path(1), path(0), inputIndex, t)
            Else
                Select Case path(1).X
                    Case Is < path(2).X
                        path2 = ConnectToLeft(path, inputIndex, t)
                    Case path(2).X
                        path2 = ConnectToLeft(path, inputIndex, t)
                        If path2.Length <= 1 Then
                            path2 = ConnectToRight(path, inputIndex, t)
                        End If
                    Case Else
                        path2 = ConnectToRight(path, inputIndex, t)
                End Select
            End If

            ' After a retry, a one-point failure is returned as it is, so there is never more than
            ' one retry.
            If path2.Length > 1 OrElse (path2.Length = 1 AndAlso count > 0) Then
                Return path2
            End If

            Dim keyStr = t.OutputKey

            If m_OutputManagers.ContainsKey(keyStr) Then
                Dim man As OutputLinkManager = m_OutputManagers(keyStr)
                If man.MoveAwayAt(t.Point(0), t.Point(1)) Then
                    man.SetPaths()
                    Return ConnectToInput(path, inputIndex, count + 1)
                End If
            End If

            Return path2
        End Function

        ''' <summary>
        ''' Scans the input row leftwards, from two columns before the input to at most 40 columns
        ''' back. If the input column is below 2 or the scan reports False, the span and its key go
        ''' into outputOccupiedValue and the method fails. Otherwise the stricter of that limit and
        ''' the one found from path(1) bounds the candidate columns. The first column with a free
        ''' vertical run moves path(0) and path(1) onto it and gives input, corner, path(0).
        ''' </summary>
        Public Function ConnectToLeft(ByRef path As Point(), ByVal inputIndex As Point, ByRef outputOccupiedValue As BlockRegion) As Point()
            Dim l As Int32
            Dim m As Int32
            Dim key As Int32
            Dim occupied As Boolean = False

            If inputIndex.X < 2 OrElse Not Me.Fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 2, Math.Max(0, inputIndex.X - 40), m, occupied, key) Then
                outputOccupiedValue.OutputKey = key
                outputOccupiedValue.Point = New Point() {inputIndex, New Point(Math.Max(0, inputIndex.X - 40), inputIndex.Y)}
                Return {Nothing}
            End If

            If path(1).X < 2 OrElse Not Me.Fields.GetMaxIndexHorizontal(path(1).Y, path(1).X - 1, Math.Max(0, path(1).X - 40), l, occupied, key) Then
                l = path(1).X
            End If

            ' Example: the input is at column 50, the input-row scan yields 20 and the path(1)
            ' scan yields 30, so candidates run from 30 to 49.
            Dim n = Math.Max(l, m)

            If n >= inputIndex.X Then
                Return {Nothing}
            End If

            For Each newIndex In PointManager.GetIndexArray(n, inputIndex.X - 1, inputIndex.X)
                If Me.Fields.IsVerticalAvailable(newIndex, path(1).Y, inputIndex.Y) Then
                    path(1).X = newIndex
                    path(0).X = newIndex
                    Return {inputIndex, New Point(newIndex, inputIndex.Y), path(0)}
                End If
            Next

            Return {Nothing}
        End Function

        ''' <summary>
        ''' Needs the input to sit more than one column right of path(2). m is what the input row
        ''' reports leftwards down to path(2).X, and l what path(1)'s row reports rightwards toward
        ''' the input, or path(1).X. There is no route when m &gt; l. Candidates start near the
        ''' midpoint of path(2).X and the input column, and the chosen column moves path(0) and
        ''' path(1) as in ConnectToLeft.
        ''' </summary>
        Public Function ConnectToRight(ByRef path As Point(), ByVal inputIndex As Point, ByRef outputOccupiedValue As BlockRegion) As Point()
            Dim l As Int32
            Dim m As Int32
            Dim key As Int32
            Dim occupied As Boolean = False

            If inputIndex.X <= path(2).X + 1 OrElse Not Me.Fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 2, path(2).X, m, occupied, key) Then
                outputOccupiedValue.OutputKey = key
                outputOccupiedValue.Point = New Point() {inputIndex, New Point(path(2).X, inputIndex.Y)}
                Return {Nothing}
            End If

            If Not Me.Fields.GetMaxIndexHorizontal(path(1).Y, path(1).X + 1, inputIndex.X, l, occupied, key) Then
                l = path(1).X
            End If

            If m > l Then
                Return {Nothing}
            End If

            For Each newIndex In PointManager.GetIndexArray(m, l, CInt((path(2).X + inputIndex.X) / 2))
                If Me.Fields.IsVerticalAvailable(newIndex, path(1).Y, inputIndex.Y) Then
                    path(1).X = newIndex
                    path(0).X = newIndex
                    Return {inputIndex, New Point(newIndex, inputIndex.Y), path(0)}
                End If
            Next
            Return {Nothing}
        End Function

        ''' <summary>
        ''' Handles an exit path of two points, p1 = path(1) and p2 = path(0); if they are not in
        ''' one column, p2 is replaced by p1. An input left of p1 fails. An input in p1's column
        ''' succeeds when the vertical run is free. An input to the right searches rows from
        ''' indexPoint.Y to p1.Y for a column that joins it, returning three or five points.
        ''' </summary>
        Public Function GetLastRegionPath(ByVal p1 As Point, ByVal p2 As Point,
                                          ByVal inputIndex As Point, ByRef outputOccupiedValue As BlockRegion) As Point()
            Dim maxLeft As Int32, maxX As Int32, mxValue As Int32, defaultIndex As Int32
            Dim n As Int32
            Dim occupiedValue As Fields.Availability = Fields.Availability.Unoccupied

            If p1.X <> p2.X Then
                p2 = p1
            End If

            Dim indexPoint = p2
            ' indexPoint moves to the row that Fields reports along p1's column toward the input
            ' row, or stays at p2 if none is reported.
            If m_GlobalManager.Fields.GetMaxIndexVertical(p1.X, p2.Y, inputIndex.Y, maxLeft, occupiedValue) Then
                indexPoint = New Point(p1.X, maxLeft)
            End If

            Select Case inputIndex.X
                Case Is < p1.X
                    Return {Nothing}
                Case p1.X
                    If (Me.m_GlobalManager.Fields.IsVerticalAvailable(p2.X, p2.Y, inputIndex.Y)) Then
                        Return {inputIndex, p1}
                    Else
                        Return {Nothing}
                    End If
                Case Else
                    ' The left search limit is 40 columns before p1, but never below column 0.
                    ' This span is recorded as the blocked one in case the scan fails.
                    defaultIndex = Math.Max(0, CInt((p1.X - 40)))
                    outputOccupiedValue.Point = New Point() {inputIndex, New Point(defaultIndex, inputIndex.Y)}
                    If Not m_GlobalManager.Fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 2, defaultIndex, maxX, occupiedValue, n) Then
                        outputOccupiedValue.OutputKey = n
                        Return {Nothing}
                    End If

                    outputOccupiedValue.OutputKey = n

                    ' If the scan already reaches p1's column, the left limit becomes p1.X, which
                    ' makes each row below use maxLeft = p1.X.
                    If maxX >= p1.X Then
                        defaultIndex = p1.X
                    Else
                        defaultIndex = Math.Max(maxX, defaultIndex)
                    End If

                    For index = indexPoint.Y To p1.Y Step CInt(IIf((indexPoint.Y <= p1.Y), 1, -1))
                        Dim flag = False

                        ' flag marks a row whose rightward reach from p1 is missing or falls short
                        ' of maxX; such a row is skipped unless a leftward reach is found.
                        If Not m_GlobalManager.Fields.GetMaxIndexHorizontal(index, p1.X, inputIndex.X - 1, mxValue, occupiedValue, n) OrElse mxValue < maxX Then
                            flag = True
                        End If

                        If p1.X <> defaultIndex AndAlso m_GlobalManager.Fields.GetMaxIndexHorizontal(index, p1.X, defaultIndex, maxLeft, occupiedValue, n) Then
                        Else
                            maxLeft = p1.X
                            If flag Then
                                Continue For
                            End If
                        End If

                        For Each item In PointManager.GetIndexArray(Math.Max(maxX, maxLeft), mxValue, p1.X)
                            If index = inputIndex.Y Then
                                Return {inputIndex, indexPoint, p1}
                            End If

                            If m_GlobalManager.Fields.IsVerticalAvailable(item, index, inputIndex.Y) Then
                                Return {inputIndex, New Point(item, inputIndex.Y), New Point(item, index), New Point(indexPoint.X, index), p1}
                            End If
                        Next
                    Next

            End Select

            Return {Nothing}
        End Function

#Region "Paths"


#End Region

        ''' <summary>
        ''' For every link with a non-empty pixel path, rebuilds the input port's index path from
        ''' it, so that index paths match the current grid.
        ''' </summary>
        Private Sub UpdateIndexPath()
            For Each outputPort In m_GlobalManager.OutputPorts.Values
                For Each link In outputPort.Links
                    If link.Path.Length > 0 Then
                        link.InputPort.IndexPath = Me.fields.GetIndexPath(link.Path)
                    End If
                Next
            Next
        End Sub

#End Region

    End Class
End Namespace
