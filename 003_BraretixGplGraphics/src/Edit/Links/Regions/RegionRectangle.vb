' Models a rectangular area of free space used when routing link paths, together with the graph
' that such areas form. Each instance keeps four neighbour lists indexed by Sides. GetRectangle or
' GetRectangles splits a region's bounds around an obstacle rectangle, and the Add...Region
' helpers create the pieces and link each piece, in both directions, to whichever of the parent's
' neighbours it touches. Routing then chains regions through Next and Previous, with one
' RegionPath and a PathLength per hop, and SetSupperRegion can link a region directly to a region
' two steps away. Bounds are kept in drawing units and are converted to the index grid of the
' GlobalManager's Fields whenever paths are built.
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Model
Imports NLog

Namespace Edit.Links.Regions
    ''' <summary>
    ''' The constructor must run before any neighbour list is used. Clear, CleanUp and Dispose each
    ''' undo the graph or the routing state, each to a different depth.
    ''' </summary>
    Public Class RegionRectangle : Implements IDisposable

        ''' <summary>
        ''' Raised only by the PathLength setter, and only when the value actually changes.
        ''' </summary>
        Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Protected Property Logger As Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Link)

        ''' <summary>
        ''' Four neighbour lists, one per side, filled by the constructor for indexes 0 to 3. The
        ''' default Regions property and every loop over the sides read them by Sides value.
        ''' </summary>
        Private m_Regions(3) As RegionCollection
        Private m_Bounds As Rectangle
        ''' <summary>
        ''' Also set at construction when the bounds are an all-zero rectangle, so a region built
        ''' from a discarded strip starts out marked as disposed.
        ''' </summary>
        Private m_IsDisposed As Boolean = False
        Private m_GlobalManager As GlobalManager

        ''' <summary>
        ''' Next and Previous chain regions along a routed path. SetSupperRegion sets Next, and
        ''' CleanUp and Dispose reset both.
        ''' </summary>
        Private m_Next As RegionRectangle = Nothing
        Private m_Previous As RegionRectangle = Nothing
        Private m_PathLength As Integer = 0

        Private m_IsChecked As Boolean = False
        Private m_Direction As Sides
        Private m_InLocation As Point
        Private m_OutLocation As Point
        Private m_Ports As New List(Of Shapes.Ports.Port)
        Private m_IsTraited As Boolean = False

        Private m_Links As New List(Of Shapes.Ports.Link)
        Private m_PreferenceValue As Point
        Private m_Paths As RegionPathManager
        Private m_RegionPath As RegionPath
        Private m_Order As Integer
        Private m_Weight As Integer
        Private m_Brush As Brush
        Private m_StepPath As Point()
        Private m_EnterPoint As Point

        ''' <summary>
        ''' A value of 0 or less means no colour has been chosen yet. ChooseColorIndex only assigns
        ''' a colour in that state, and Clear resets the value to 0.
        ''' </summary>
        Private m_ColorIndex As Integer = 0


        Friend Property ColorIndex() As Integer
            Get
                Return m_ColorIndex
            End Get
            Set(value As Integer)
                m_ColorIndex = value
            End Set
        End Property

        Friend Property EnterPoint As Point
            Get
                Return m_EnterPoint
            End Get
            Set(ByVal value As Point)
                m_EnterPoint = value
            End Set
        End Property

        Friend Property StepPath() As Point()
            Get
                Return m_StepPath
            End Get
            Set(value As Point())
                m_StepPath = value
            End Set
        End Property

        Friend Property Weight() As Integer
            Get
                Return m_Weight
            End Get
            Set(value As Integer)
                m_Weight = value
            End Set
        End Property

        Friend Property Order() As Integer
            Get
                Return m_Order
            End Get
            Set(value As Integer)
                m_Order = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning a different path disposes the one held before, so this region owns its
        ''' RegionPath. A path that is still used elsewhere must not be assigned over.
        ''' </summary>
        Public Property RegionPath() As RegionPath
            Get
                Return m_RegionPath
            End Get
            Set(value As RegionPath)

                ' The identity check stops a path from being disposed when it is reassigned to
                ' itself.
                If (m_RegionPath IsNot Nothing) AndAlso (m_RegionPath IsNot value) Then
                    m_RegionPath.Dispose()
                End If
                m_RegionPath = value
            End Set
        End Property

        Public ReadOnly Property Paths() As RegionPathManager
            Get
                Return m_Paths
            End Get
        End Property

        Friend Property PreferenceValue() As Point
            Get
                Return m_PreferenceValue
            End Get
            Set(value As Point)
                m_PreferenceValue = value
            End Set
        End Property

        Friend Property OutLocation() As Point
            Get
                Return m_OutLocation
            End Get
            Set(value As Point)
                m_OutLocation = value
            End Set
        End Property

        Friend ReadOnly Property Links() As List(Of Shapes.Ports.Link)
            Get
                Return m_Links
            End Get
        End Property

        Public Property IsTraited() As Boolean
            Get
                Return m_IsTraited
            End Get
            Set(value As Boolean)
                m_IsTraited = value
            End Set
        End Property

        ''' <summary>
        ''' Recurses along Next, dropping one point per hop; the last region contributes 0. For
        ''' example, A with a 5-point path, then B with a 3-point path, then C with no Next gives (5
        ''' − 1) + (3 − 1) + 0 = 6.
        ''' </summary>
        Friend ReadOnly Property PathSize() As Integer
            Get
                If Me.Next IsNot Nothing Then
                    Return Me.m_RegionPath.PathSize - 1 + m_Next.PathSize
                Else
                    Return 0
                End If
            End Get
        End Property

        Friend ReadOnly Property PortList() As List(Of Shapes.Ports.Port)
            Get
                Return m_Ports
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when no path is set. SetSupperRegion reads element 0 of this only after
        ''' assigning RegionPath, so at that point the value is never Nothing.
        ''' </summary>
        Friend ReadOnly Property PathToNext() As Point()
            Get
                If (Me.m_RegionPath IsNot Nothing) Then
                    Return Me.m_RegionPath.GetPoints()
                End If
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property IndexPathToNext() As Point()
            Get
                If (Me.m_RegionPath IsNot Nothing) Then
                    Return Me.m_RegionPath.GetIndexPoints()
                End If
                Return Nothing
            End Get
        End Property


        Friend Property InLocation As Point
            Get
                Return Me.m_InLocation
            End Get
            Set(value As Point)
                Me.m_InLocation = value
            End Set
        End Property

        Friend Property Direction() As Sides
            Get
                Return m_Direction
            End Get
            Set(value As Sides)
                m_Direction = value
            End Set
        End Property

        ''' <summary>
        ''' The setter raises PropertyChanged with both the old and the new length, and skips the
        ''' event when the value is unchanged.
        ''' </summary>
        Public Property PathLength As Integer
            Get
                Return m_PathLength
            End Get
            Set(ByVal value As Integer)
                If m_PathLength <> value Then
                    Dim oldLength As Integer = m_PathLength
                    m_PathLength = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Me, "PathLength", oldLength, value))
                End If
            End Set
        End Property

        Public Property [Next]() As RegionRectangle
            Get
                Return Me.m_Next
            End Get
            Set(value As RegionRectangle)
                Me.m_Next = value
            End Set
        End Property

        Public Property Previous() As RegionRectangle
            Get
                Return Me.m_Previous
            End Get
            Set(value As RegionRectangle)
                Me.m_Previous = value
            End Set
        End Property

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me.m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Rectangle.IsEmpty is true only when X, Y, Width and Height are all zero. A zero-size
        ''' rectangle at a non-zero location therefore does not count as empty here.
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return Me.m_Bounds.IsEmpty
            End Get
        End Property

        ''' <summary>
        ''' The default property, so item(side) and Me(index) read the neighbour list for that side.
        ''' The index must map to 0–3, because the array has exactly four slots.
        ''' </summary>
        Default Public Property Regions(ByVal index As Sides) As RegionCollection
            Get
                Return m_Regions(index)
            End Get
            Set(value As RegionCollection)
                m_Regions(index) = value
            End Set
        End Property

        Public Property Bounds() As Rectangle
            Get
                Return Me.m_Bounds
            End Get
            Set(value As Rectangle)
                Me.m_Bounds = value
            End Set
        End Property

        Public Property IsChecked() As Boolean
            Get
                Return Me.m_IsChecked
            End Get
            Set(value As Boolean)
                Me.m_IsChecked = value
            End Set
        End Property

        Public Property Brush() As Brush
            Get
                Return m_Brush
            End Get
            Set(value As Brush)
                m_Brush = value
            End Set
        End Property


        ''' <summary>
        ''' Allocates the four neighbour lists before anything else, because the other methods
        ''' enumerate them without checking for Nothing.
        ''' </summary>
        Public Sub New(ByVal value As Rectangle, manager As GlobalManager)
            Dim index As Integer = 0
            Do
                m_Regions(index) = New RegionCollection(False)
                index += 1
            Loop While index <= 3
            Me.m_Bounds = value
            Me.m_IsDisposed = value.IsEmpty
            Me.m_GlobalManager = manager
            ' The path manager receives this region and the shared manager. It is disposed
            ' together with the region.
            Me.m_Paths = New RegionPathManager(Me, manager)
        End Sub

        ''' <summary>
        ''' Marks the region disposed first, then calls Clear to detach it from every neighbour's
        ''' opposite-side list, then releases the owned path, the path manager, the ports, the links
        ''' and the chain pointers.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            m_IsDisposed = True
            Clear()
            ' Zeroing the bounds makes IsEmpty true afterwards, so AddRegion and RemoveRegion
            ' ignore this instance from then on.
            Me.m_Bounds = New Rectangle(0, 0, 0, 0)
            If m_RegionPath IsNot Nothing Then
                m_RegionPath.Dispose()
                m_RegionPath = Nothing
            End If

            For index As Integer = 0 To 3
                For Each c As RegionRectangle In m_Regions(index)
                    c.Dispose()
                Next
                m_Regions(index).Clear()
            Next
            m_StepPath = Nothing
            m_Paths.Dispose()
            m_Brush = Nothing
            m_Links.Clear()
            m_Ports.Clear()
            m_Next = Nothing
            m_Previous = Nothing
        End Sub

        ''' <summary>
        ''' Resets only the routing state: the chain, the ports, the links, the checked flag and the
        ''' path. Unlike Clear, it keeps the bounds and the neighbour lists, so the region graph
        ''' survives.
        ''' </summary>
        Friend Sub CleanUp()
            m_Next = Nothing
            m_Ports.Clear()
            m_Links.Clear()
            m_IsChecked = False
            m_Previous = Nothing
            If m_RegionPath IsNot Nothing Then
                m_RegionPath.Dispose()
                m_RegionPath = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Tries to route from this region to a checked region two steps away on the given side,
        ''' that is, a neighbour of a neighbour. On success it sets Next, RegionPath, the In and Out
        ''' locations, Direction, PathLength and Weight, and then returns True. Each later checked
        ''' candidate that also yields a path overwrites the link set by an earlier one, so the last
        ''' match wins.
        ''' </summary>
        Friend Function SetSupperRegion(ByVal direction As Sides) As Boolean

            Dim result As Boolean = False
            Dim id As Integer, extIndex As Integer
            Dim dualSide As Sides
            Dim [in] As Point
            Dim extRo, extInt, rect As Rectangle
            Dim path As RegionPath

            ' The outer loop walks the direct neighbours on the side. The inner loop walks each of
            ' their neighbours on the same side, which are the candidates.
            For Each item As RegionRectangle In Me.m_Regions(direction)
                For Each subRegion As RegionRectangle In item(direction)
                    If (subRegion.IsChecked) Then
                        ' A candidate whose own direction matches gets a straight path across this
                        ' region. Any other direction needs a U-turn that comes back into this
                        ' region.
                        Select Case subRegion.Direction
                            Case direction

                                dualSide = RegionRectangle.GetDualIndex(direction)
                                [in] = m_GlobalManager.Fields.GetIndexPoint(subRegion.OutLocation)
                                If Not [in].IsEmpty Then
                                    extRo = GetExtensionRectangle(subRegion.OutLocation, Me.Bounds, direction)
                                    extInt = m_GlobalManager.Fields.GetIndexRectangle(extRo)
                                    rect = m_GlobalManager.Fields.GetIndexRectangle(Me.Bounds)
                                    ' Arguments are index-grid values: the candidate's column and
                                    ' this region's column span, then the candidate's column and
                                    ' the row span of the extension strip, followed by the side
                                    ' and its opposite side.
                                    path = m_Paths.GetPathDefinition([in].X, (rect.X), (rect.X + rect.Width), [in].X, extInt.Y, extInt.Y + extInt.Height, direction, dualSide)

                                    If path IsNot Nothing Then
                                        If path.TypeIndex <> Enums.RegionPathTypes.NoPathFound Then
                                            ' Tao tuyen duong vuong goc
                                            result = True
                                            path.IsSupperlink = True
                                            ' PathLength and Weight both accumulate the
                                            ' candidate's own PathLength plus this hop, so the
                                            ' length grows along the Next chain.
                                            Me.PathLength = subRegion.PathLength + path.GetPathLength()
                                            Me.Next = subRegion
                                            Me.RegionPath = path
                                            ' The entry point is the first point of the new path,
                                            ' rounded, because PathToNext returns the path's
                                            ' points.
                                            Me.InLocation = Point.Round(PathToNext(0))
                                            Me.Direction = direction
                                            Me.OutLocation = path(PointPositions.[To])
                                            Me.Weight = subRegion.PathLength + path.GetPathLength()
                                        End If
                                    End If

                                End If
                            Case Else

                                ' Candidates heading left or right are not handled here. Only top
                                ' and bottom U-turns are searched.
                                Select Case subRegion.Direction
                                    Case Sides.Left, Sides.Right
                                    Case Else
                                        [in] = m_GlobalManager.Fields.GetIndexPoint(subRegion.OutLocation)
                                        rect = Me.Bounds
                                        extRo = Me.GetExtensionRectangle(subRegion.OutLocation, rect, direction)
                                        ' Passes the candidate's horizontal span as the interval,
                                        ' as (start X, end X). This finds how far the region stack
                                        ' beyond the candidate reaches on this side.
                                        id = subRegion.GetMaxIndexExtension(direction, New Point(subRegion.Bounds.X, subRegion.Bounds.X + subRegion.Bounds.Width))

                                        ' For Bottom, the strip grows downward until it reaches
                                        ' id. For example, Y = 40, Height = 10 and id = 70 gives
                                        ' Height = 30. On the other side the strip grows upward,
                                        ' with Y moved to id.
                                        If (direction = Sides.Bottom) Then
                                            extRo.Height = CInt(IIf(id - extRo.Y > extRo.Height, id - extRo.Y, extRo.Height))
                                            extIndex = m_GlobalManager.Fields.GetIndexByValueHeight(extRo.Y)
                                        Else
                                            If id < extRo.Y Then
                                                extRo.Height = extRo.Height + extRo.Y - id
                                                extRo.Y = id
                                            End If
                                            extIndex = m_GlobalManager.Fields.GetIndexByValueHeight(extRo.Y + extRo.Height)
                                        End If

                                        ' From here on, rect, extRo and id are all in index-grid
                                        ' units, matching [in].
                                        extRo = m_GlobalManager.Fields.GetIndexRectangle(extRo)
                                        rect = m_GlobalManager.Fields.GetIndexRectangle(rect)
                                        id = m_GlobalManager.Fields.GetIndexByValueHeight(id)

                                        Dim xend, xbegin, step_ As Integer

                                        ' Scanning starts at the strip edge farther from the entry
                                        ' column. For example, strip X = 2, Width = 6 and [in].X =
                                        ' 3 gives |1| < |−5|, so the scan begins at 8 and steps −1
                                        ' toward rect.X.
                                        If [Math].Abs([in].X - extRo.X) < [Math].Abs([in].X - extRo.X - extRo.Width) Then
                                            xbegin = extRo.X + extRo.Width
                                            xend = rect.X
                                            step_ = -1
                                        Else
                                            xbegin = extRo.X
                                            xend = rect.X + rect.Width
                                            step_ = 1
                                        End If

                                        ' Walks rows from the entry row toward id, in either
                                        ' direction. The step is fixed once, when the loop starts.
                                        For i As Integer = [in].Y To id Step CInt(IIf(([in].Y <= id), 1, -1))
                                            Dim idx As Integer = m_GlobalManager.Fields.GetMaxIndexHorizontal(i, [in].X, xbegin)
                                            Select Case idx
                                                ' Continues only when the horizontal reach found on
                                                ' this row lands inside this region's column span,
                                                ' with both ends inclusive.
                                                Case rect.X To rect.X + rect.Width
                                                    For j As Integer = idx To xend Step step_
                                                        ' The first column whose vertical run down to
                                                        ' extIndex is free becomes the turning column for
                                                        ' the U-turn path.
                                                        If m_GlobalManager.Fields.IsVerticalAvailable(j, i, extIndex) = True Then
                                                            ' Tao tuyen duong vuong goc
                                                            path = New RegionPath(Me, Me.Paths)
                                                            path.AddSupperUTurnPath([in], New Point(j, i), New Point(j, extIndex), direction)

                                                            result = True
                                                            Me.PathLength = subRegion.PathLength + path.GetPathLength()
                                                            Me.Next = subRegion
                                                            Me.RegionPath = path
                                                            Me.InLocation = Point.Round(PathToNext(0))
                                                            Me.Direction = direction
                                                            Me.OutLocation = path(PointPositions.[To])
                                                            Me.Weight = subRegion.PathLength + path.GetPathLength()
                                                            ' Setting i to id leaves both loops. Exit For ends
                                                            ' the column loop, and the row loop's next step
                                                            ' moves i past id.
                                                            i = id
                                                            Exit For
                                                        End If
                                                    Next
                                            End Select
                                        Next
                                End Select
                        End Select
                    End If

                Next
            Next
            ' True once any candidate yielded a path, even if a later candidate found none.
            Return result
        End Function

        ''' <summary>
        ''' Builds the strip that a path must cross to leave the bounds on the given side. The strip
        ''' grows to include the 1×1 cell at the location. Left and Right return an all-zero
        ''' rectangle.
        ''' </summary>
        Private Function GetExtensionRectangle(ByVal location As Point, ByVal rect As Rectangle, ByVal direction As Sides) As Rectangle
            Select Case direction
                Case Sides.Top
                    Return Rectangle.Union(New Rectangle(rect.X, rect.Y - 1, rect.Width, 1), New Rectangle(location, New Size(1, 1)))
                Case Sides.Bottom
                    ' For Bottom, a copy of the bounds placed directly below them is joined with
                    ' the cell just above the location, and the result is clipped to the Fields
                    ' bounds.
                    Return Rectangle.Intersect(Rectangle.Union(New Rectangle(New Point(rect.X, rect.Y + rect.Height), rect.Size), New Rectangle(location.X, location.Y - 1, 1, 1)), m_GlobalManager.Fields.Bounds)
                Case Else
                    Return New Rectangle(0, 0, 0, 0)
            End Select
        End Function

        ''' <summary>
        ''' Follows a chain of single neighbours on the given side and returns an edge of the first
        ''' region that has zero or several neighbours there. That is the far edge when the region
        ''' covers the whole interval, and the near edge otherwise.
        ''' </summary>
        Public Function GetMaxIndexExtension(ByVal index As Sides, interval As Point) As Integer
            Dim rect As Rectangle

            If Me.m_Regions(index).Count = 1 Then
                Return Me.m_Regions(index).Item(0).GetMaxIndexExtension(index, interval)
            Else
                rect = Me.m_Bounds
                ' For example, bounds X = 10, Width = 50 with interval (20, 40) are covered. On
                ' Bottom this returns Y + Height; on Top it returns Y.
                If (rect.X <= interval.X) AndAlso (rect.X + rect.Width >= interval.Y) Then
                    Return If(index = Sides.Bottom, rect.Y + rect.Height, rect.Y)
                Else
                    Return If(index = Sides.Bottom, rect.Y, rect.Y + rect.Height)
                End If
            End If
        End Function

        ''' <summary>
        ''' Picks the first palette brush that no neighbour already uses. If every brush is taken,
        ''' the loop stops at the last index and that brush is used.
        ''' </summary>
        Public Sub InitializeBrush()
            Dim colors() As Brush = {Brushes.LightCyan, Brushes.WhiteSmoke, Brushes.LightGray, Brushes.SeaShell, Brushes.Gold, _
            Brushes.LightCyan, Brushes.LavenderBlush, Brushes.PaleGoldenrod, Brushes.Cyan, Brushes.Beige _
            , Brushes.Yellow, Brushes.GreenYellow}
            Dim i As Integer = 0
            While IsBrushInUse(colors(i)) AndAlso (i < colors.GetUpperBound(0))
                i = i + 1
            End While
            m_Brush = colors(i)
        End Sub

#Region "Private Methods"

        ''' <summary>
        ''' Compares the brush with each neighbour's brush using Equals, across every value of
        ''' Sides.
        ''' </summary>
        Private Function IsBrushInUse(ByVal brush As Brush) As Boolean

            For Each index As Sides In [Enum].GetValues(GetType(Sides))
                If m_Regions(index) Is Nothing Then
                    Continue For
                End If
                For Each Region As RegionRectangle In m_Regions(index)
                    If (Region.Brush IsNot Nothing) AndAlso (Region.Brush.Equals(brush)) Then
                        Return True
                    End If
                Next

            Next
            Return False
        End Function

        ''' <summary>
        ''' Finds the neighbour on the given side whose span strictly contains the value. For
        ''' example, a neighbour at X = 10 with Width = 20 matches values 11 to 29 but not 10 or 30,
        ''' so a shared corner never matches. Returns Nothing when no neighbour matches.
        ''' </summary>
        Public Function GetNeighbor(ByVal value As Integer, ByVal direction As Sides) As RegionRectangle

            Select Case direction
                Case Sides.Top, Sides.Bottom
                    For Each item As RegionRectangle In m_Regions(direction)
                        Select Case value
                            Case item.Bounds.X + 1 To item.Bounds.X + item.Bounds.Width - 1
                                Return item
                        End Select
                    Next
                Case Sides.Left, Sides.Right
                    For Each item As RegionRectangle In m_Regions(direction)
                        Select Case value
                            Case item.Bounds.Y + 1 To item.Bounds.Y + item.Bounds.Height - 1
                                Return item
                        End Select
                    Next
            End Select
            Return Nothing
        End Function

        Public Function IntersectWith(ByVal value As RegionRectangle) As Boolean
            Return Me.m_Bounds.IntersectsWith(value.Bounds)
        End Function

        Public Function IntersectWith(ByVal value As Rectangle) As Boolean
            Return Me.m_Bounds.IntersectsWith(value)
        End Function

        ''' <summary>
        ''' Hit test: a box of the Intersection size is placed with its top-left corner at the
        ''' pointer, and the test succeeds when that box overlaps the bounds.
        ''' </summary>
        Public Function IsVisible(ByVal e As Windows.Forms.MouseEventArgs) As Boolean
            Return Me.m_Bounds.IntersectsWith(New Rectangle(New Point(e.X, e.Y), m_GlobalManager.Size(Sizes.Intersection)))
        End Function

        Public Function IsVisible(ByVal e As Point) As Boolean
            Return Me.m_Bounds.IntersectsWith(New Rectangle(e, m_GlobalManager.Size(Sizes.Intersection)))
        End Function

        ''' <summary>
        ''' Ignores empty regions and regions already listed, so repeated calls never duplicate a
        ''' neighbour. Callers add the reverse link themselves.
        ''' </summary>
        Public Sub AddRegion(ByVal index As Sides, ByVal value As RegionRectangle)
            If (Not value.IsEmpty) AndAlso (Not m_Regions(index).Contains(value)) Then m_Regions(index).Add(value)
        End Sub

        Public Sub RemoveRegion(ByVal index As Sides, ByVal value As RegionRectangle)
            If (Not value.IsEmpty) AndAlso (m_Regions(index).Contains(value)) Then m_Regions(index).Remove(value)
        End Sub

        ''' <summary>
        ''' Creates a region for a rectangle on the top side and links it to the parent's neighbours
        ''' that it touches. Rectangle.IntersectsWith needs a real overlap, so each probe first
        ''' shifts or widens the rectangle by the Intersection width.
        ''' </summary>
        Private Function AddTopRegion(ByVal rect As Rectangle) As RegionRectangle
            Dim r As New RegionRectangle(rect, m_GlobalManager)

            If Not r.IsEmpty Then
                Dim value = m_GlobalManager.Size(Sizes.Intersection).Width
                Dim rIntersections As Rectangle = rect
                ' With width 4 and rect (10, 20, 30, 5), the probes are (10, 16, 30, 5) for top,
                ' (6, 20, 30, 5) for left, (10, 20, 34, 5) for right and (10, 20, 30, 9) for
                ' bottom. Each shift is undone before the next probe.
                rIntersections.Y = rIntersections.Y - value

                For Each rg As RegionRectangle In m_Regions(Sides.Top)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Top, rg)
                        rg.AddRegion(Sides.Bottom, r)
                    End If
                Next
                rIntersections.Y = rIntersections.Y + value
                rIntersections.X = rIntersections.X - value
                For Each rg As RegionRectangle In m_Regions(Sides.Left)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Left, rg)
                        rg.AddRegion(Sides.Right, r)
                    End If
                Next
                rIntersections.X = rIntersections.X + value
                rIntersections.Width = rIntersections.Width + value

                For Each rg As RegionRectangle In m_Regions(Sides.Right)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Right, rg)
                        rg.AddRegion(Sides.Left, r)
                    End If
                Next
                rIntersections.Width = rIntersections.Width - value
                rIntersections.Height = rIntersections.Height + value
                For Each rg As RegionRectangle In m_Regions(Sides.Bottom)

                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Bottom, rg)
                        rg.AddRegion(Sides.Top, r)
                    End If
                Next
            End If
            Return r
        End Function

        ''' <summary>
        ''' Removes this region from the opposite-side list of each neighbour before emptying its
        ''' own lists, so no neighbour keeps a link back to it.
        ''' </summary>
        Public Sub Clear()
            Me.m_ColorIndex = 0
            Dim dualIndex As Sides
            For Each index As Sides In [Enum].GetValues(GetType(Sides))
                dualIndex = RegionRectangle.GetDualIndex(index)
                For Each region As RegionRectangle In m_Regions(index)
                    region.RemoveRegion(dualIndex, Me)
                Next
                m_Regions(index).Clear()

            Next
            m_Links.Clear()
            m_Ports.Clear()
        End Sub

        ''' <summary>
        ''' Returns the opposite side. Any value other than the four named ones falls through and
        ''' yields the default value of Sides.
        ''' </summary>
        Public Shared Function GetDualIndex(ByVal index As Sides) As Sides
            Select Case index
                Case Sides.Top
                    Return Sides.Bottom
                Case Sides.Bottom
                    Return Sides.Top
                Case Sides.Left
                    Return Sides.Right
                Case Sides.Right
                    Return Sides.Left
            End Select
        End Function

        ''' <summary>
        ''' Same four probes as AddTopRegion, run in a different order. The new region is linked
        ''' only to the parent's neighbours, never to the parent itself.
        ''' </summary>
        Private Function AddLeftRegion(ByVal value As Rectangle) As RegionRectangle
            Dim r As New RegionRectangle(value, m_GlobalManager)

            If Not r.IsEmpty Then
                Dim valueDimension = m_GlobalManager.Size(Sizes.Intersection).Width
                Dim rIntersections As Rectangle = value
                rIntersections.Y = rIntersections.Y - valueDimension
                For Each rg As RegionRectangle In m_Regions(Sides.Top)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Top, rg)
                        rg.AddRegion(Sides.Bottom, r)
                    End If
                Next
                rIntersections.Y = rIntersections.Y + valueDimension
                rIntersections.X = rIntersections.X - valueDimension
                For Each rg As RegionRectangle In m_Regions(Sides.Left)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Left, rg)
                        rg.AddRegion(Sides.Right, r)
                    End If
                Next
                rIntersections.X = rIntersections.X + valueDimension
                rIntersections.Height = rIntersections.Height + valueDimension
                For Each rg As RegionRectangle In m_Regions(Sides.Bottom)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Bottom, rg)
                        rg.AddRegion(Sides.Top, r)
                    End If
                Next
                rIntersections.Height = rIntersections.Height - valueDimension
                rIntersections.Width = rIntersections.Width + valueDimension
                For Each rg As RegionRectangle In Me.m_Regions(Sides.Right)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Right, rg)
                        rg.AddRegion(Sides.Left, r)
                    End If
                Next
            End If
            Return r
        End Function

        ''' <summary>
        ''' Same probes as AddTopRegion, with the left probe done last by shifting X back after the
        ''' height is restored.
        ''' </summary>
        Private Function AddRightRegion(ByVal value As Rectangle) As RegionRectangle
            Dim r As New RegionRectangle(value, m_GlobalManager)


            If Not r.IsEmpty Then
                Dim intersectionWidth = m_GlobalManager.Size(Sizes.Intersection).Width
                Dim rIntersections As Rectangle = value
                rIntersections.Y = rIntersections.Y - intersectionWidth
                For Each rg As RegionRectangle In m_Regions(Sides.Top)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Top, rg)
                        rg.AddRegion(Sides.Bottom, r)
                    End If
                Next
                rIntersections.Y = rIntersections.Y + intersectionWidth
                rIntersections.Width = rIntersections.Width + intersectionWidth
                For Each rg As RegionRectangle In m_Regions(Sides.Right)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Right, rg)
                        rg.AddRegion(Sides.Left, r)
                    End If
                Next
                rIntersections.Width = rIntersections.Width - intersectionWidth
                rIntersections.Height = rIntersections.Height + intersectionWidth

                For Each rg As RegionRectangle In m_Regions(Sides.Bottom)


                    If rg.IntersectWith(rIntersections) Then

                        r.AddRegion(Sides.Bottom, rg)
                        rg.AddRegion(Sides.Top, r)
                    End If
                Next

                rIntersections.Height = rIntersections.Height - intersectionWidth
                rIntersections.X = rIntersections.X - intersectionWidth
                For Each rg As RegionRectangle In Me.m_Regions(Sides.Left)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Left, rg)
                        rg.AddRegion(Sides.Right, r)
                    End If
                Next
            End If
            Return r
        End Function

        ''' <summary>
        ''' Same probes as AddTopRegion, starting with the left side and ending with the top side.
        ''' </summary>
        Private Function AddBottomRegion(ByVal value As Rectangle) As RegionRectangle
            Dim r As New RegionRectangle(value, m_GlobalManager)
            If Not r.IsEmpty Then
                Dim intersectionWidth = m_GlobalManager.Size(Sizes.Intersection).Width
                Dim rIntersections As Rectangle = value
                rIntersections.X = rIntersections.X - intersectionWidth
                For Each rg As RegionRectangle In m_Regions(Sides.Left)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Left, rg)
                        rg.AddRegion(Sides.Right, r)
                    End If
                Next
                rIntersections.X = rIntersections.X + intersectionWidth
                rIntersections.Width = rIntersections.Width + intersectionWidth

                For Each rg As RegionRectangle In m_Regions(Sides.Right)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Right, rg)
                        rg.AddRegion(Sides.Left, r)
                    End If
                Next
                rIntersections.Width = rIntersections.Width - intersectionWidth
                rIntersections.Height = rIntersections.Height + intersectionWidth
                For Each rg As RegionRectangle In m_Regions(Sides.Bottom)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Bottom, rg)
                        rg.AddRegion(Sides.Top, r)
                    End If
                Next
                rIntersections.Height = rIntersections.Height - intersectionWidth
                rIntersections.Y = rIntersections.Y - intersectionWidth
                For Each rg As RegionRectangle In m_Regions(Sides.Top)
                    If rg.IntersectWith(rIntersections) Then
                        r.AddRegion(Sides.Top, rg)
                        rg.AddRegion(Sides.Bottom, r)
                    End If
                Next
            End If
            Return r
        End Function

#End Region

        ''' <summary>
        ''' Returns Nothing for a side outside the four named ones.
        ''' </summary>
        Public Function AddRegion(ByVal index As Sides, rect As Rectangle) As RegionRectangle
            Select Case index
                Case Sides.Top
                    Return AddTopRegion(rect)
                Case Sides.Left
                    Return AddLeftRegion(rect)
                Case Sides.Right
                    Return AddRightRegion(rect)
                Case Sides.Bottom
                    Return AddBottomRegion(rect)
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the single strip of the bounds on the given side of rect. The strip is replaced
        ''' by an all-zero rectangle when it is narrower or shorter than the Intersection width
        ''' minus 1. For example, a width of 5 discards any strip under 4 units.
        ''' </summary>
        Public Function GetRectangle(ByVal index As Sides, ByVal rect As Rectangle) As Rectangle
            Dim size As Integer
            Dim temp As Rectangle
            Select Case index
                Case Sides.Top
                    temp = GetTopRectangle(rect)
                Case Sides.Left
                    temp = GetLeftRectangle(rect)
                Case Sides.Right
                    temp = GetRightRectangle(rect)
                Case Sides.Bottom
                    temp = GetBottomRectangle(rect)
            End Select
            size = m_GlobalManager.Size(Sizes.Intersection).Width - 1
            If ((temp.Width < size) OrElse (temp.Height < size)) Then
                temp.Size = New Size(0, 0)
                temp.Location = Point.Empty
            End If
            Return temp
        End Function

        ''' <summary>
        ''' Any side other than Top, Left or Right is treated as Bottom. Every helper is called with
        ''' its threshold left at 0, so any strip of positive size is kept.
        ''' </summary>
        Public Function GetRectangles(ByVal index As Sides, rect As Rectangle) As RegionDictionary
            Select Case index
                Case Sides.Top
                    Return GetTopRectangles(rect)
                Case Sides.Left
                    Return GetLeftRectangles(rect)
                Case Sides.Right
                    Return GetRightRectangles(rect)
                Case Else
                    Return GetBottomRectangles(rect)

            End Select
        End Function

#Region "Private Methods"

        ''' <summary>
        ''' Returns the full-width strip from the top of the bounds down to rect.Y. When rect sits
        ''' at the same top-left corner, an all-zero rectangle is returned instead.
        ''' </summary>
        Private Function GetTopRectangle(ByVal rect As Rectangle) As Rectangle

            If rect.Location <> Me.m_Bounds.Location Then
                Return New Rectangle(Me.m_Bounds.Location, New Size(Me.m_Bounds.Width, (rect.Y - Me.m_Bounds.Y)))
            End If
            Return New Rectangle(0, 0, 0, 0)
        End Function

        ''' <summary>
        ''' Splits the area above rect into up to three regions of equal height: left of rect (key
        ''' Left), directly above it (key Top) and right of it (key Right). For example, bounds (0,
        ''' 0, 100, 50) and rect (30, 20, 40, 10) give (0, 0, 30, 20), (30, 0, 40, 20) and (70, 0,
        ''' 30, 20).
        ''' </summary>
        Private Function GetTopRectangles(rect As Rectangle, Optional ByVal value As Integer = 0) As RegionDictionary

            Dim result As New RegionDictionary
            Dim r1 As RegionRectangle = Nothing
            Dim r2 As RegionRectangle = Nothing
            Dim r3 As RegionRectangle = Nothing
            Dim top As Rectangle = Me.m_Bounds
            Dim p As Point = top.Location
            Dim s As New Size(rect.X - Me.m_Bounds.X, rect.Y - Me.m_Bounds.Y)

            ' Nothing is created when rect starts at the top of the bounds, or is no more than
            ' value below it.
            If s.Height <= value Then
                Return result
            End If
            If s.Width > value Then
                r1 = AddRegion(Sides.Top, New Rectangle(p, s))
                result.Add(Sides.Left, r1)
            End If
            p.X = rect.X
            s.Width = rect.Width

            If rect.Width > value Then
                r2 = AddRegion(Sides.Top, New Rectangle(p, s))
                result.Add(Sides.Top, r2)
                ' Adjacent pieces are linked side to side by adding to the lists directly, which
                ' skips the empty and duplicate checks of AddRegion.
                If r1 IsNot Nothing Then
                    r1.Regions(Sides.Right).Add(r2)
                    r2.Regions(Sides.Left).Add(r1)
                End If
            End If

            p.X = p.X + rect.Width
            s.Width = (Me.m_Bounds.X + Me.m_Bounds.Width) - rect.X - rect.Width

            If s.Width > value Then
                r3 = AddRegion(Sides.Top, New Rectangle(p, s))
                result.Add(Sides.Right, r3)
                If r2 IsNot Nothing Then
                    r2.Regions(Sides.Right).Add(r3)
                    r3.Regions(Sides.Left).Add(r2)
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns the part of rect's rows left of rect, or an all-zero rectangle when rect starts
        ''' at the left edge of the bounds.
        ''' </summary>
        Private Function GetLeftRectangle(ByVal rect As Rectangle) As Rectangle
            Dim value As Integer = rect.X - Me.m_Bounds.X
            If value > 0 Then
                Return New Rectangle(Me.m_Bounds.X, rect.Y, value, rect.Height)
            End If
            Return New Rectangle(0, 0, 0, 0)
        End Function

        ''' <summary>
        ''' Creates at most one region, left of rect and as tall as rect, keyed Left in the result.
        ''' </summary>
        Private Function GetLeftRectangles(rect As Rectangle, Optional ByVal value As Integer = 0) As RegionDictionary

            Dim result As New RegionDictionary
            Dim p As New Point(Me.m_Bounds.X, rect.Y)
            Dim s As New Size(rect.X - Me.m_Bounds.X, rect.Height)

            If s.Width > value AndAlso s.Height > 0 Then
                result.Add(Sides.Left, AddLeftRegion(New Rectangle(p, s)))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns the part of rect's rows right of rect, up to the right edge of the bounds, or an
        ''' all-zero rectangle when nothing remains.
        ''' </summary>
        Private Function GetRightRectangle(ByVal rect As Rectangle) As Rectangle
            Dim value As Integer = (Me.m_Bounds.X + Me.m_Bounds.Width) - (rect.X + rect.Width)
            If value > 0 Then
                Return New Rectangle(rect.X + rect.Width, rect.Y, value, rect.Height)
            End If
            Return New Rectangle(0, 0, 0, 0)
        End Function

        ''' <summary>
        ''' Mirrors GetLeftRectangles on the right, from rect's right edge to the right edge of the
        ''' bounds.
        ''' </summary>
        Private Function GetRightRectangles(rect As Rectangle, Optional ByVal value As Integer = 0) As RegionDictionary
            Dim result As New RegionDictionary
            Dim p As New Point(rect.X + rect.Width, rect.Y)
            Dim s As New Size((Me.m_Bounds.X + Me.m_Bounds.Width) - rect.X - rect.Width, rect.Height)

            If s.Width > value AndAlso s.Height > 0 Then
                result.Add(Sides.Right, AddRegion(Sides.Right, New Rectangle(p, s)))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns the full-width strip below rect, or an all-zero rectangle when rect reaches the
        ''' bottom of the bounds.
        ''' </summary>
        Private Function GetBottomRectangle(ByVal rect As Rectangle) As Rectangle
            Dim value As Integer = (Me.m_Bounds.Y + Me.m_Bounds.Height) - (rect.Y + rect.Height)
            If value > 0 Then
                Return New Rectangle(Me.m_Bounds.X, rect.Y + rect.Height, Me.m_Bounds.Width, value)
            End If
            Return New Rectangle(0, 0, 0, 0)
        End Function

        ''' <summary>
        ''' Mirrors GetTopRectangles below rect. For example, bounds (0, 0, 100, 50) and rect (30,
        ''' 20, 40, 10) give pieces of height 20 at Y = 30: (0, 30, 30, 20), (30, 30, 40, 20) and
        ''' (70, 30, 30, 20).
        ''' </summary>
        Private Function GetBottomRectangles(rect As Rectangle, Optional ByVal value As Integer = 0) As RegionDictionary

            Dim result As New RegionDictionary
            Dim r1 As RegionRectangle = Nothing
            Dim r2 As RegionRectangle = Nothing
            Dim r3 As RegionRectangle = Nothing
            Dim p As New Point(Me.m_Bounds.X, rect.Y + rect.Height)
            Dim s As New Size(rect.X - Me.m_Bounds.X, (Me.m_Bounds.Y + Me.m_Bounds.Height) - rect.Y - rect.Height)

            If s.Height <= value Then Return result

            If s.Width > value Then
                r1 = AddRegion(Sides.Bottom, New Rectangle(p, s))
                result.Add(Sides.Left, r1)
            End If

            p.X = rect.X
            s.Width = rect.Width

            If s.Width > value Then
                r2 = AddRegion(Sides.Bottom, New Rectangle(p, s))
                result.Add(Sides.Bottom, r2)
                If r1 IsNot Nothing Then
                    r1.Regions(Sides.Right).Add(r2)
                    r2.Regions(Sides.Left).Add(r1)

                End If
            End If

            p.X = p.X + rect.Width
            s.Width = (Me.m_Bounds.X + Me.m_Bounds.Width) - rect.X - rect.Width
            If (s.Width > value) Then
                r3 = AddRegion(Sides.Bottom, New Rectangle(p, s))
                result.Add(Sides.Right, r3)
                If r2 IsNot Nothing Then
                    r2.Regions(Sides.Right).Add(r3)
                    r3.Regions(Sides.Left).Add(r2)
                End If
            End If
            Return result
        End Function

#End Region

        ''' <summary>
        ''' Gives the region a colour index that differs from those of all its neighbours, starting
        ''' from current and cycling through 1 to count − 1. Nothing changes when a colour is
        ''' already set.
        ''' </summary>
        Friend Sub ChooseColorIndex(ByVal count As Integer, ByVal current As Integer)
            If ColorIndex <= 0 Then
                m_ColorIndex = current

                Dim size As Long = 0
                Dim index As Integer = 0
                Do
                    ' Builds a bit mask of the neighbours' colours, where colour c sets bit c − 1.
                    ' Neighbours with colour 0 are skipped.
                    For Each item As RegionRectangle In Me(index)
                        If (item.ColorIndex > 0) Then
                            size = CLng(size + [Math].Pow(2, item.ColorIndex - 1))
                        End If
                    Next
                    index += 1
                Loop While (index <= 3)

                ' For example, with count 5, current 2 and neighbour colours 2 and 3, the mask is
                ' 6. Colour 2 (bit 2) and colour 3 (bit 4) are taken, so the loop stops at 4 (bit
                ' 8). On wrap-around the value 0 is skipped in favour of 1.
                While (CLng([Math].Pow(2, m_ColorIndex - 1)) And size) > 0

                    m_ColorIndex = (m_ColorIndex + 1) Mod count
                    If (m_ColorIndex = 0) Then
                        m_ColorIndex = 1
                    End If

                End While
            End If
        End Sub

        ''' <summary>
        ''' Forwards the points to the current path. Does nothing when no path is set.
        ''' </summary>
        Public Sub ResetIndexPoint(p() As Point)
            If m_RegionPath IsNot Nothing Then
                m_RegionPath.ResetIndexPoint(p)
            End If
        End Sub

        ''' <summary>
        ''' Reports the bounds in index-grid units, converted through the Fields, not in drawing
        ''' units.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim r As Rectangle = Me.m_GlobalManager.Fields.GetIndexRectangle(Me.m_Bounds)
            Return String.Format("Left {0}; Top {1}; Right {2}; Bottom {3}, Width {4}, Height {5}", r.Left, r.Top, r.Right, r.Bottom, r.Width, r.Height)
        End Function
    End Class
End Namespace
