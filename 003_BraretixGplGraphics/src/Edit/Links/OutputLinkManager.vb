' Builds and edits the routing tree of one output port: every link leaving the port is a chain of
' horizontal or vertical LinkPath segments on the grid described by Fields, and all links are
' added under one Root starting from their output end. CreateTree is the main pipeline: it clears
' all state, refreshes index paths, feeds each link's index points to AddPath, merges parallel
' runs with RemoveDuplicatedPath, lets the root straighten U-turns, and finally SetPaths writes
' point lists back onto the links. MinimizeCrossingPoints works on two managers at once: it pairs
' crossings between their segments, picks a repair for each pattern and records attempts in
' LinkManager.Operations, so a keyed repair is not chosen again once it has been used four times.
' The Paths indexer, CrossingPaths and Items are shared state that these stages read and rewrite.
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Edit.Enums

Namespace Edit.Links
    Public Class OutputLinkManager
        Implements IDisposable

        ''' <summary>
        ''' Trace output about links that could not be routed goes through this logger. Every trace
        ''' call is guarded by IsTraceEnabled, so the message strings are only formatted when
        ''' tracing is on.
        ''' </summary>
        Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Link)

#Region " Type Declarations "

#Region " Enumerations "
        ''' <summary>
        ''' Selects one of the two segment indexes behind the default Paths property. The enum value
        ''' is used directly as the array index, so Vertical is m_Paths(0) and Horizontal is
        ''' m_Paths(1). It is distinct from PathType, which describes a single segment.
        ''' </summary>
        Friend Enum PathIndex
            Vertical
            Horizontal
        End Enum
        ''' <summary>
        ''' Pattern that FoundCrossingCoupleGeneral or FoundCrossingType assigned to a crossing;
        ''' MinimizeCrossingPoints picks the repair routine from it. TwoInSameLine means one path
        ''' crosses two segments forming an N shape (see IsTypeN), and DualTwoInSameLine is the same
        ''' pattern found from the dual path's side. NeighborOneToOne is a partner crossing one
        ''' level away, and GeneralOneToOne is a partner further up the ancestor chain. The name
        ''' also enters registry keys through ToString.
        ''' </summary>
        Friend Enum OperationType
            None
            TwoInSameLine
            DualTwoInSameLine
            NeighborOneToOne
            GeneralOneToOne
        End Enum
        ''' <summary>
        ''' Repair chosen for a crossing: Exchange moves both segments, Solo1 only the one described
        ''' by the first operation, Solo2 only the second, and None nothing. The ToString text is
        ''' part of every OperationRegistry key, so renaming a member changes the keys.
        ''' </summary>
        Friend Enum SolutionType
            Exchange
            Solo1
            Solo2
            None
        End Enum
        ''' <summary>
        ''' Declared as flags with power-of-two values, so members can be combined with Or and
        ''' tested with And; None is zero.
        ''' </summary>
        <Flags>
        Friend Enum IntersectionType
            None = 0
            CoupleAtEnd = 1
            CoupleAtStart = 2
            PathAtEnd = 4
            PathAtStart = 8
        End Enum
        ''' <summary>
        ''' Written to Operation.Index by OperationTypeGeneralOneToOne to record whether a couple's
        ''' Path or its DualPath passed IsPathOperable. ExecuteGeneralOneToOne turns these values
        ''' into the isOperating arguments of InsertPaths for each manager.
        ''' </summary>
        Public Enum OperationOrder
            None
            Path
            DualPath
        End Enum
#End Region

#Region " Classes "
        ''' <summary>
        ''' Remembers how often a crossing repair with a given key was chosen; instances live in
        ''' LinkManager.Operations. The solution selectors take an unseen key at once and fall back
        ''' to a seen key only while its Count is below 4, so the same repair on the same crossing
        ''' points cannot be picked endlessly across repeated minimization passes.
        ''' </summary>
        Friend Class OperationRegistry
            Public RegisteryKey As String
            Public Solution As SolutionType
            ''' <summary>
            ''' Starts at 0 and is raised by RegisterOperation on every selection, so a fresh entry
            ''' holds 1 after its first use.
            ''' </summary>
            Public Count As Integer = 0
            Public Sub New(ByVal key As String)
                RegisteryKey = key
            End Sub
            ''' <summary>
            ''' Sorts the points ascending by X and then by Y with a selection sort, so a key does
            ''' not depend on the order in which the caller listed them; for example {(5,1),(2,3)}
            ''' becomes {(2,3),(5,1)}. A Nothing array gives Nothing. GetMinimumPoint writes into
            ''' the passed array, so the caller's array is rearranged as well.
            ''' </summary>
            Private Shared Function OrderPoints(ByVal p() As Point) As Point()
                If p Is Nothing Then
                    Return Nothing
                End If
                Dim ps(p.Length - 1) As Point
                For i As Integer = 0 To p.Length - 1
                    ps(i) = GetMinimumPoint(p, i)
                Next
                Return ps
            End Function
            ''' <summary>
            ''' One selection-sort step: finds the smallest point in items(startIndex..end) and
            ''' returns it. The point that sat at startIndex is copied into the slot the minimum
            ''' came from, so it stays in the unsorted tail. items(startIndex) itself is left as it
            ''' is, because later steps begin after it.
            ''' </summary>
            Private Shared Function GetMinimumPoint(ByVal items() As Point, ByVal startIndex As Integer) As Point
                Dim minimumIndex As Integer = startIndex
                Dim minimumPoint As Point = items(startIndex)
                For i As Integer = startIndex + 1 To items.Length - 1
                    If IsP1LessThanP2(items(i), minimumPoint) Then
                        minimumPoint = items(i)
                        minimumIndex = i
                    End If
                Next
                If (minimumIndex <> startIndex) Then
                    items(minimumIndex) = items(startIndex)
                End If
                Return minimumPoint
            End Function
            ''' <summary>
            ''' Orders by X first and by Y only when X is equal. Equal points count as less, which
            ''' makes no difference to the sorted result since they are the same value.
            ''' </summary>
            Private Shared Function IsP1LessThanP2(ByVal p1 As Point, ByVal p2 As Point) As Boolean
                If p1.X = p2.X Then
                    Return p1.Y <= p2.Y
                End If
                Return p1.X < p2.X
            End Function
            ''' <summary>
            ''' Builds the registry key for one specific solution. The two manager values are put in
            ''' ascending order so that the pairs (7,3) and (3,7) yield the same key. For example,
            ''' key 7, dualkey 3, NeighborOneToOne, Horizontal, Exchange and points {(5,1),(2,3)}
            ''' give "3:7:NeighborOneToOne:Horizontal:Exchange:(X=2,Y=3)|(X=5,Y=1)".
            ''' </summary>
            Public Shared Function GetRegisterKey(ByVal key As Integer, ByVal dualkey As Integer, ByVal index As OperationType, ByVal type As PathType, ByVal solution As SolutionType, ByVal point() As Point) As String
                Dim k1 As Integer = key
                Dim k2 As Integer = dualkey
                If key > dualkey Then
                    k1 = dualkey
                    k2 = key
                End If
                Return String.Format("{0}:{1}:{2}:{3}:{4}:{5}", k1, k2, index.ToString, type.ToString, solution.ToString, GetPointData(OrderPoints(point)))
            End Function
            ''' <summary>
            ''' Builds the keys for all three solutions at once. Index 0 is Solo1, 1 is Solo2 and 2
            ''' is Exchange, which matches the registry(0..2) arrays used by the solution selectors.
            ''' </summary>
            Public Shared Function GetRegisterKeys(ByVal key As Integer, ByVal dualkey As Integer, ByVal index As OperationType, ByVal type As PathType, ByVal point() As Point) As String()
                Dim k1 As Integer = key
                Dim k2 As Integer = dualkey
                If key > dualkey Then
                    k1 = dualkey
                    k2 = key
                End If
                Dim items(2) As String
                ' The solution slot receives the literal text {0}, so the template can be
                ' formatted once more per solution below. The point text contains no braces, so
                ' that second formatting only fills in the solution.
                Dim form As String = String.Format("{0}:{1}:{2}:{3}:{4}:{5}", k1, k2, index.ToString, type.ToString, "{0}", GetPointData(OrderPoints(point)))
                items(2) = String.Format(form, SolutionType.Exchange.ToString)
                items(0) = String.Format(form, SolutionType.Solo1.ToString)
                items(1) = String.Format(form, SolutionType.Solo2.ToString)
                Return items
            End Function
            ''' <summary>
            ''' Joins points as (X=a,Y=b) separated by bars, e.g. {(1,2),(3,4)} gives
            ''' (X=1,Y=2)|(X=3,Y=4); the final Trim drops the trailing separator added by the loop.
            ''' Nothing or an empty array gives an empty string.
            ''' </summary>
            Private Shared Function GetPointData(ByVal p() As Point) As String
                Dim result As String = String.Empty
                If p Is Nothing Then
                    Return result
                End If
                For Each point As Point In p
                    result = String.Format("{0}(X={1},Y={2})|", result, point.X, point.Y)
                Next
                Return result.Trim("|")
            End Function
        End Class
        ''' <summary>
        ''' A crossing of Path with two segments of another tree at once: the base couple holds the
        ''' crossing with the first one (DualPath), and DualPath2 and Point2 hold the second.
        ''' FoundCrossingType creates it when IsTypeN accepts the two crossed segments.
        ''' FirstPathParentAtMiddle tells which of them hangs from the middle piece, and Dual
        ''' whether the pattern was found from the dual path's side. CoupleDual1 and CoupleDual2 are
        ''' the original couples, which MinimizeCrossingPoints disables after a successful repair.
        ''' </summary>
        Public Class Triple
            Inherits Couple
            Public DualPath2 As LinkPath
            Public Point2 As Point
            Public FirstPathParentAtMiddle As Boolean
            Public Dual As Boolean
            Public CoupleDual1, CoupleDual2 As Couple
            Public Sub New(ByVal path As LinkPath, ByVal npath1 As LinkPath, ByVal npath2 As LinkPath, ByVal isFirstParentAtMiddle As Boolean, ByVal dual As Boolean)
                MyBase.New(path, npath1)
                DualPath2 = npath2
                Me.Dual = dual
                If npath2 IsNot Nothing Then
                    ' Point2 is computed the same way as the base Point, with the constant
                    ' coordinate of each segment read from its first index point. For a vertical
                    ' path at X=4 and a horizontal DualPath2 at Y=9, Point2 is (4,9).
                    If path.Type = PathType.Vertical Then
                        Me.Point2 = New Point(Me.Path.Index(0).X, Me.DualPath2.Index(0).Y)
                    Else
                        Me.Point2 = New Point(Me.DualPath2.Index(0).X, Me.Path.Index(0).Y)
                    End If
                End If
                Me.FirstPathParentAtMiddle = isFirstParentAtMiddle
            End Sub
        End Class
        ''' <summary>
        ''' A crossing point between two perpendicular segments. In MinimizeCrossingPoints, Path
        ''' always belongs to the manager running the search and DualPath to the other manager;
        ''' IsCrossingPath builds couples with only Path and Point. Disabled marks couples already
        ''' repaired so later searches skip them, and AssociatedCouple is the partner couple found
        ''' by the search functions.
        ''' </summary>
        Public Class Couple
            Public Path As LinkPath
            Public DualPath As LinkPath
            Public Point As Point
            Public Disabled As Boolean = False
            Public AssociatedCouple As Couple
            ''' <summary>
            ''' Used when the crossing point is already known, as in IsCrossingPath. DualPath stays
            ''' Nothing, so these couples must not reach code that reads DualPath.
            ''' </summary>
            Public Sub New(ByVal path As LinkPath, ByVal point As Point)
                Me.Path = path
                Me.Point = point
                Me.DualPath = Nothing
            End Sub
            ''' <summary>
            ''' The crossing lies on both lines: the vertical segment supplies X and the horizontal
            ''' one Y, each taken from its first index point. Example: a horizontal path at Y=6 and
            ''' a vertical dual at X=2 give Point (2,6).
            ''' </summary>
            Public Sub New(ByVal path As LinkPath, ByVal dual As LinkPath)
                Me.Path = path
                Me.DualPath = dual
                If path.Type = PathType.Vertical Then
                    Me.Point = New Point(Me.Path.Index(0).X, Me.DualPath.Index(0).Y)
                Else
                    Me.Point = New Point(Me.DualPath.Index(0).X, Me.Path.Index(0).Y)
                End If
            End Sub
        End Class
        ''' <summary>
        ''' Operation for a Triple. For the main side, Terminus is the triple's path. For the dual
        ''' side, Terminus is the crossed segment whose parent is the middle piece according to
        ''' FirstPathParentAtMiddle, and TerminusParent is the other crossed segment;
        ''' OperationTypeTwoInSameLine moves Terminus.Parent.
        ''' </summary>
        Public Class OperationTriple
            Inherits Operation
            Public TerminusParent, ExtremeParent As LinkPath
            Public Sub New(ByVal triple As Triple, ByVal dual As Boolean)
                MyBase.New(triple, dual)
                If dual Then
                    If triple.FirstPathParentAtMiddle Then
                        Me.Terminus = triple.DualPath
                        Me.TerminusParent = triple.DualPath2
                    Else
                        Me.Terminus = triple.DualPath2
                        Me.TerminusParent = triple.DualPath
                    End If
                Else
                    Me.Terminus = triple.Path
                End If
            End Sub
        End Class
        ''' <summary>
        ''' Describes one candidate move of a segment during crossing repair. The constructors set
        ''' the corner points and directions. The LinkPath Can...Move methods receive the object,
        ''' and the solution selectors then read Exchangeable, Mixchangeable, SoloChangeable and the
        ''' solution values from it before the Move methods apply Solution.
        ''' </summary>
        Public Class Operation
            Public Exchangeable As Boolean
            Public Mixchangeable As Boolean
            Public MixSolution As Integer

            Public SoloChangeable As Boolean
            Public Terminus As LinkPath
            Public ExtremeChild As LinkPath
            Public SoloSolution As Integer
            Public Solution As Integer
            Public IsCornerAtEnd As Boolean
            Public Point() As Point
            Public DirectionHorizontal As Sides
            Public DirectionVertical As Sides
            Public CornerDegrees As Integer
            Public Index As OperationOrder
            ''' <summary>
            ''' Describes the corner between path1 and the adjacent path2, with Point(1) always the
            ''' shared corner. When path2 is not path1's parent, the corner is path1's end and
            ''' Point(2) is path2's end; otherwise the corner is path1's start and Point(2) is
            ''' path2's start. Point(0) is the far end of path1. GetOperation passes the vertical
            ''' segment as path1, hence the direction assignments below.
            ''' </summary>
            Public Sub New(ByVal path1 As LinkPath, ByVal path2 As LinkPath)
                ReDim Me.Point(2)
                Me.IsCornerAtEnd = path1.Parent IsNot path2
                If Me.IsCornerAtEnd Then
                    Point(0) = path1.GetStartIndexByDirection
                    Point(1) = path1.GetEndIndexByDirection
                    Point(2) = path2.GetEndIndexByDirection
                Else
                    Point(0) = path1.GetEndIndexByDirection
                    Point(1) = path1.GetStartIndexByDirection
                    Point(2) = path2.GetStartIndexByDirection
                End If
                Me.DirectionHorizontal = path2.Direction
                Me.DirectionVertical = path1.Direction
            End Sub
            ''' <summary>
            ''' Holds just the two index points of the segment to be moved: the triple's own path
            ''' or, for the dual side, the parent of the crossed segment that hangs from the middle
            ''' piece.
            ''' </summary>
            Public Sub New(ByVal triple As Triple, ByVal dual As Boolean)
                ReDim Me.Point(1)
                Dim path As LinkPath
                If dual Then
                    ' IIf evaluates both branches, so both DualPath.Parent and DualPath2.Parent
                    ' are read whichever one is chosen.
                    path = IIf(triple.FirstPathParentAtMiddle, triple.DualPath.Parent, triple.DualPath2.Parent)
                Else
                    path = triple.Path
                End If
                Me.Point(0) = path.Index(0)
                Me.Point(1) = path.Index(1)
            End Sub
            ''' <summary>
            ''' Direction-only operation for the first couple of a general one-to-one repair. For
            ''' each of couple1's two segments, the direction is kept when that segment is shallower
            ''' (lower Level) than the matching segment of couple2 and reversed otherwise. Since
            ''' Path and DualPath are perpendicular, one assignment fills DirectionHorizontal and
            ''' the other DirectionVertical.
            ''' </summary>
            Public Sub New(ByVal couple1 As Couple, ByVal couple2 As Couple)
                If couple1.Path.Level < couple2.Path.Level Then
                    Select Case couple1.Path.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple1.Path.Direction
                        Case Else
                            Me.DirectionVertical = couple1.Path.Direction
                    End Select
                Else
                    Select Case couple1.Path.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple1.Path.GetDualDirection
                        Case Else
                            Me.DirectionVertical = couple1.Path.GetDualDirection
                    End Select
                End If
                If couple1.DualPath.Level < couple2.DualPath.Level Then
                    Select Case couple1.DualPath.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple1.DualPath.Direction
                        Case Else
                            Me.DirectionVertical = couple1.DualPath.Direction
                    End Select
                Else
                    Select Case couple1.DualPath.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple1.DualPath.GetDualDirection
                        Case Else
                            Me.DirectionVertical = couple1.DualPath.GetDualDirection
                    End Select
                End If
            End Sub
            ''' <summary>
            ''' Mirror of the previous constructor for couple2: the level comparison is reversed and
            ''' the directions come from couple2's segments. The second argument only selects this
            ''' overload; its value is not read.
            ''' </summary>
            Public Sub New(ByVal couple1 As Couple, ByVal couple2 As Couple, ByVal second As Boolean)
                If couple1.Path.Level > couple2.Path.Level Then
                    Select Case couple2.Path.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple2.Path.Direction
                        Case Else
                            Me.DirectionVertical = couple2.Path.Direction
                    End Select
                Else
                    Select Case couple2.Path.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple2.Path.GetDualDirection
                        Case Else
                            Me.DirectionVertical = couple2.Path.GetDualDirection
                    End Select
                End If
                If couple1.DualPath.Level > couple2.DualPath.Level Then
                    Select Case couple2.DualPath.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple2.DualPath.Direction
                        Case Else
                            Me.DirectionVertical = couple2.DualPath.Direction
                    End Select
                Else
                    Select Case couple2.DualPath.Type
                        Case PathType.Horizontal
                            Me.DirectionHorizontal = couple2.DualPath.GetDualDirection
                        Case Else
                            Me.DirectionVertical = couple2.DualPath.GetDualDirection
                    End Select
                End If
            End Sub
        End Class
#End Region

#End Region

        Private m_OutputPort As OutputPort
        Private m_Root As LinkPath
        ''' <summary>
        ''' Segment indexes by orientation, each a SortedDictionary keyed by Long. Entries are read
        ''' through the default Paths property, and the crossing and optimization routines iterate
        ''' them in key order.
        ''' </summary>
        Private m_Paths(1) As SortedDictionary(Of Long, LinkPath)
        ''' <summary>
        ''' Scratch map shared by two routines with different keys: IsCrossingPath clears it and
        ''' fills it with crossing points keyed by X*1000000+Y, while MinimizeCrossingPoints refills
        ''' it with one couple per path key. Any call therefore replaces what the previous one left.
        ''' </summary>
        Private m_CrossingPaths As New Dictionary(Of Long, Couple)
        Private m_Disposed As Boolean 'Is the manager disposed
        ''' <summary>
        ''' Input ports of the links added so far, keyed by the first index point of each link,
        ''' which is the input end of the point list given to AddPath.
        ''' </summary>
        Private m_InputPorts As New Dictionary(Of Point, InputPort)
        Private m_Fields As Fields
        ''' <summary>
        ''' Sequence counter handed out by GetCount; Clear resets it to 0.
        ''' </summary>
        Private m_Count As Long
        Public Property Location As Point
        ''' <summary>
        ''' Reset to 0 by RemoveDuplicatedPath and written into the trace lines of
        ''' RemoveParallelPath.
        ''' </summary>
        Public Property CallNumber As Long
        ''' <summary>
        ''' Maps an input grid location to the leaf segment that ends there. SetPaths clears it and
        ''' calls Root.Convert before looking links up in it, so its entries come from that
        ''' conversion.
        ''' </summary>
        Public ReadOnly Property Items As New Dictionary(Of Point, LinkPath)
        Public Property Fields As Fields
            Get
                Return m_Fields
            End Get
            Private Set(value As Fields)
                m_Fields = value
            End Set
        End Property
        Public Property Root As LinkPath
            Get
                Return Me.m_Root
            End Get
            Set(value As LinkPath)
                Me.m_Root = value
            End Set
        End Property
        Public Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
            Private Set(value As Boolean)
                m_Disposed = value
            End Set
        End Property
        Public Property OutputPort As OutputPort
            Get
                Return m_OutputPort
            End Get
            Private Set(value As OutputPort)
                m_OutputPort = value
            End Set
        End Property
        ''' <summary>
        ''' Default property: manager(PathIndex.Vertical) returns the vertical index, because the
        ''' enum converts straight to the array slot.
        ''' </summary>
        Default Friend ReadOnly Property Paths(ByVal index As PathIndex) As SortedDictionary(Of Long, LinkPath)
            Get
                Return Me.m_Paths(index)
            End Get
        End Property
        Friend ReadOnly Property CrossingPaths As Dictionary(Of Long, Couple)
            Get
                Return Me.m_CrossingPaths
            End Get
        End Property
        Public ReadOnly Property InputPorts As Dictionary(Of Point, InputPort)
            Get
                Return Me.m_InputPorts
            End Get
        End Property
        Public Property Count As Long
            Get
                Return m_Count
            End Get
            Private Set(value As Long)
                m_Count = value
            End Set
        End Property
        ''' <summary>
        ''' Constructor for a manager without an output port: Location stands in for the port
        ''' location in PortLocation, and OccupiedValue returns 1. The root is a placeholder segment
        ''' with empty points facing Left.
        ''' </summary>
        Public Sub New(ByVal fields As Fields, ByVal p As Point)
            Me.m_Paths(0) = New SortedDictionary(Of Long, LinkPath)
            Me.m_Paths(1) = New SortedDictionary(Of Long, LinkPath)
            Me.Location = p
            Me.Fields = fields
            Me.Root = New LinkPath(Me, Point.Empty, Point.Empty, True)
            Me.Root.Direction = Sides.Left
            Me.Count = 0
        End Sub
        ''' <summary>
        ''' Constructor for a real output port; Location stays at its default, and PortLocation uses
        ''' the port instead.
        ''' </summary>
        Public Sub New(ByVal fields As Fields, ByVal outputPort As OutputPort)
            Me.m_Paths(0) = New SortedDictionary(Of Long, LinkPath)
            Me.m_Paths(1) = New SortedDictionary(Of Long, LinkPath)
            Me.OutputPort = outputPort
            Me.Fields = fields
            Me.Root = New LinkPath(Me, Point.Empty, Point.Empty, True)
            Me.Root.Direction = Sides.Left
            Me.Count = 0
        End Sub

#Region " IDisposable Support "
        ''' <summary>
        ''' Standard dispose pattern: collections are cleared and references dropped only on the
        ''' first call with disposing True. Disposed is set in every case, so a later call clears
        ''' nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.Disposed AndAlso disposing Then
                Me.Items.Clear()
                Me.m_OutputPort = Nothing
                Me.m_Paths(0).Clear()
                Me.m_Paths(1).Clear()
                Me.m_CrossingPaths.Clear()
                Me.m_InputPorts.Clear()
                If Me.m_Fields IsNot Nothing Then Me.m_Fields = Nothing
            End If
            Me.Disposed = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public Sub Reset()
            Me.Clear()
        End Sub
        ''' <summary>
        ''' Empties both segment indexes, the crossing scratch map, the port and item maps and the
        ''' counter. The existing Root is cleared in place, so the Root object keeps its identity
        ''' across rebuilds.
        ''' </summary>
        Public Sub Clear()
            Me.Paths(PathIndex.Horizontal).Clear()
            Me.Paths(PathIndex.Vertical).Clear()
            Me.CrossingPaths.Clear()
            Me.Count = 0
            Me.Root.Clear()
            Me.InputPorts.Clear()
            Me.Items.Clear()
        End Sub

#Region " Adding Paths "
        ''' <summary>
        ''' Adds one link's grid index path under Root. ps(0) is the input end and the last point
        ''' the output end, so segments are built walking backwards: each new segment runs from the
        ''' previous point p2 to p1 and is attached below the one added before, starting at Root.
        ''' Example: {(0,0),(0,5),(3,5)} adds (3,5)-&gt;(0,5) under Root and (0,5)-&gt;(0,0) below
        ''' it, then records the port under (0,0). A single point returns False; a diagonal step
        ''' returns False at once, leaving segments added earlier in place.
        ''' </summary>
        Public Function AddPath(ByVal ps() As Point, ByVal inputPort As InputPort) As Boolean
            If ps.Length = 1 Then
                Return False
            End If
            Dim p2 As Point = ps(ps.Length - 1)
            Dim p1 As Point
            Dim tempParent As LinkPath = Me.Root
            Dim newPath As LinkPath
            For i As Integer = ps.Length - 2 To 0 Step -1
                p1 = ps(i)
                ' Repeated consecutive points are skipped without creating a segment.
                If Not p1.Equals(p2) Then
                    newPath = New LinkPath(Me, p2, p1, False)
                    ' A degenerate Point segment is dropped and p2 is not advanced, so the next
                    ' point is measured from the same start.
                    Select Case newPath.Type
                        Case PathType.Point
                            'Do nothing
                        Case PathType.Diagonal
                            Return False
                        Case Else
                            ' Keeping the result of the parent's AddPath as the next parent is
                            ' what chains the segments of one link from the root down to the input
                            ' end.
                            tempParent = tempParent.AddPath(newPath, True)
                            p2 = p1
                    End Select
                End If
            Next

            ' Only the first port for a location is kept; a second link ending at the same grid
            ' point does not replace it.
            If Not InputPorts.ContainsKey(ps(0)) Then
                InputPorts.Add(ps(0), inputPort)
            End If
            ' The last segment reached, which ends at the input point, is marked so that
            ' RemovePath and the vertical straightening routines do not delete it.
            tempParent.ShouldntRemoved = True
            Return True
        End Function
#End Region

#Region " Setting Paths "
        ''' <summary>
        ''' Writes the routed geometry back onto every link of the output port. Root.Convert fills
        ''' Items, then each link is matched by its first index point (its input location). A
        ''' registered leaf with a non-empty Point yields a point list built upward by CreatePath;
        ''' the list is stored as lnk.Path, and its grid indices replace the port's IndexPath. Every
        ''' failure stores {PointF.Empty}, the marker for a link without a path.
        ''' </summary>
        Public Function SetPaths() As Boolean
            Me.Items.Clear()
            Me.Root.Convert()
            For Each lnk As Link In Me.OutputPort.Links
                ' A link without index points is left untouched.
                If lnk.InputPort.IndexPath Is Nothing Then
                    Continue For
                End If
                If Me.Items.ContainsKey(lnk.InputPort.IndexPath(0)) Then
                    Dim path As LinkPath = Me.Items(lnk.InputPort.IndexPath(0))
                    ' A leaf that was unregistered during optimization, or whose Point is still
                    ' empty, means the link's route was lost while the tree was rewritten.
                    If Not path.Registered OrElse path.Point = PointF.Empty Then
                        If Me.Logger.IsTraceEnabled Then
                            Me.Logger.Trace(String.Format("Link for Input {0} lost", lnk.InputPort.PortLocation.ToString))
                        End If
                        lnk.Path = {PointF.Empty}
                    Else
                        Dim ps As New List(Of PointF)
                        Dim inds As New List(Of Point)
                        ' The lists are seeded with the leaf's own point and its end index;
                        ' CreatePath then appends the points of the leaf and its ancestors.
                        ps.Add(path.Point)
                        inds.Add(path.GetEndIndexByDirection)
                        path.CreatePath(ps, inds)
                        If ps.Count > 0 Then
                            lnk.Path = ps.ToArray
                            lnk.InputPort.IndexPath = inds.ToArray
                        Else
                            If Me.Logger.IsTraceEnabled Then
                                Me.Logger.Trace(String.Format("No Link for Input {0}", lnk.InputPort.PortLocation.ToString))
                            End If
                            lnk.Path = {PointF.Empty}
                        End If
                    End If
                Else
                    ' With no leaf for this input, the length of the old index path decides. A
                    ' two-point path whose points coincide means input and output share one grid
                    ' cell, so a straight line between the two port locations is drawn. One point
                    ' and all other cases end as {PointF.Empty}.
                    Select Case lnk.InputPort.IndexPath.Length
                        Case 1
                            'Do nothing, no link is available
                        Case 2
                            If lnk.InputPort.IndexPath(0) = lnk.InputPort.IndexPath(1) Then
                                lnk.Path = {lnk.InputPort.PortLocation, lnk.OutputPort.PortLocation}
                                Continue For
                            End If
                        Case Else
                            If Me.Logger.IsTraceEnabled Then
                                Me.Logger.Trace(String.Format("Link for Input {0} lost", lnk.InputPort.PortLocation.ToString))
                            End If
                    End Select
                    lnk.Path = {PointF.Empty}
                End If
            Next
        End Function
        ''' <summary>
        ''' Performs the same lookup and point collection as SetPaths for a single input location,
        ''' without changing any link or port. Returns {PointF.Empty} when there is no registered
        ''' leaf, when its point is empty, or when no points were produced.
        ''' </summary>
        Public Function GetPath(ByVal inputLocation As Point) As PointF()
            If Me.Items.ContainsKey(inputLocation) Then
                Dim path As LinkPath = Me.Items(inputLocation)
                If path.Registered AndAlso path.Point <> PointF.Empty Then
                    Dim ps As New List(Of PointF)
                    Dim inds As New List(Of Point)
                    ps.Add(path.Point)
                    inds.Add(path.GetEndIndexByDirection)
                    path.CreatePath(ps, inds)
                    If ps.Count > 0 Then
                        Return ps.ToArray
                    End If
                End If
            End If
            Return {PointF.Empty}
        End Function
#End Region

#Region " RemovePaths "
        ''' <summary>
        ''' Reroutes around the crossings collected in points, usually the CrossingPaths map filled
        ''' by IsCrossingPath, and empties that map entry by entry. With one crossing, the two
        ''' segments are compared by the stretch from their start to the crossing (length minus
        ''' distance from the end), and the segment with the longer or equal stretch is moved onto
        ''' the other by ChangePath. With several crossings, they are handled farthest first and
        ''' each crossed segment is moved onto path.
        ''' </summary>
        Friend Function RemoveCrossingPath(ByRef path As LinkPath, ByVal points As Dictionary(Of Long, Couple)) As LinkPath
            Dim firstPoint As PointF = path.GetEndIndexByDirection
            Dim piP As Long


            Select Case points.Count
                Case 1
                    piP = Me.GetFirstPoint(firstPoint, path, points)
                    Dim pi As Couple = points.Item(piP)
                    points.Remove(piP)
                    ' A crossing that is not actually on both segments is ignored, and path is
                    ' returned unchanged.
                    If Not (path.IsPointTouched(pi.Point) AndAlso pi.Path.IsPointTouched(pi.Point)) Then
                        Return path
                    End If
                    ' d1 is the part of path between its start and the crossing. Example: length
                    ' 10, end at Y=20 and crossing at Y=16 give d1 = 10 - 4 = 6. A crossed segment
                    ' of length 8 whose end is 6 away gives d2 = 2, so d1 >= d2 and path itself is
                    ' reattached.
                    Dim d1 As Integer = path.GetPathLength - IIf(path.Type = PathType.Vertical, Math.Abs(firstPoint.Y - pi.Point.Y), Math.Abs(firstPoint.X - pi.Point.X))

                    firstPoint = pi.Path.GetEndIndexByDirection
                    Dim d2 As Integer = pi.Path.GetPathLength - IIf(pi.Path.Type = PathType.Vertical, Math.Abs(firstPoint.Y - pi.Point.Y), Math.Abs(firstPoint.X - pi.Point.X))
                    If d1 >= d2 Then
                        Return ChangePath(path, pi.Path, pi.Point)
                    End If
                    ChangePath(pi.Path, path, pi.Point)
                    Return path
                Case Else
                    ' GetFirstPoint is re-run after every removal, so the next crossing handled is
                    ' again the farthest remaining one from path's end.
                    Do While points.Count > 0
                        piP = Me.GetFirstPoint(firstPoint, path, points)
                        Dim pi As Couple = points.Item(piP)
                        points.Remove(piP)
                        If (path.IsPointTouched(pi.Point) AndAlso pi.Path.IsPointTouched(pi.Point)) Then
                            ChangePath(pi.Path, path, pi.Point)
                        End If
                    Loop
                    Return path
            End Select
        End Function
        ''' <summary>
        ''' Returns the key of the couple whose point is farthest, by Manhattan distance, from p.
        ''' Ties keep the first in enumeration order because the comparison is strict. With an empty
        ''' map the result is 0, so callers only call it with at least one entry.
        ''' </summary>
        Private Function GetFirstPoint(ByVal p As PointF, ByVal path As LinkPath, ByVal points As Dictionary(Of Long, Couple)) As Long
            Dim pointer As Long
            Dim longest As Integer = Integer.MinValue
            Dim d As Integer
            For Each c As Long In points.Keys
                Dim pi As Couple = points.Item(c)
                ' Manhattan distance: from (2,3) to (5,7) it is 3 + 4 = 7.
                d = Math.Abs(pi.Point.X - p.X) + Math.Abs(pi.Point.Y - p.Y)
                If d > longest Then
                    longest = d
                    pointer = c
                End If
            Next

            Return pointer
        End Function
        ''' <summary>
        ''' Takes a segment out of the tree before ChangePath reattaches it; Root is never touched.
        ''' A protected segment (ShouldntRemoved) is only cleared from its parent's child slot, and
        ''' the parent is removed recursively when that leaves it childless and unprotected. Any
        ''' other segment is unregistered together with each ancestor that has no remaining child,
        ''' stopping at the first protected ancestor or at the top.
        ''' </summary>
        Private Sub RemovePath(ByVal operatingPath As LinkPath)
            If operatingPath IsNot Me.Root Then
                If operatingPath.ShouldntRemoved Then
                    operatingPath.Parent.Item(operatingPath.Direction) = Nothing
                    If Not operatingPath.Parent.HasChild() AndAlso Not operatingPath.Parent.ShouldntRemoved Then
                        Me.RemovePath(operatingPath.Parent)
                    End If
                    Exit Sub
                End If
                operatingPath.Unregister()
                Dim tmp As LinkPath = operatingPath.Parent
                Do Until tmp Is Nothing OrElse tmp.HasChild()
                    If tmp.ShouldntRemoved Then Exit Do
                    tmp.Unregister()
                    tmp = tmp.Parent
                Loop
            End If
        End Sub
        ''' <summary>
        ''' Moves operatingPath onto path at point. operatingPath is detached, then trimmed to start
        ''' at point when point is on its line. If point is inside path, path is split and a new
        ''' segment from path's start to point is put between path and its old parent. When point is
        ''' operatingPath's end, its children are merged with Inherit; when it is operatingPath's
        ''' start, it becomes a child or merges into an existing child in its direction. Returns the
        ''' trimmed segment or the segment it was joined to.
        ''' </summary>
        Private Function ChangePath(ByRef operatingPath As LinkPath, ByVal path As LinkPath, ByVal point As Point) As LinkPath
            Me.RemovePath(operatingPath)
            Dim result As LinkPath
            If operatingPath.IsPointInLine(point) Then
                operatingPath.SetPoints(point, operatingPath.GetEndIndexByDirection, False)
                result = operatingPath
            Else
                result = Nothing
            End If

            ' After this split path starts at point, so the IsPathEndsWith branch below is skipped
            ' and the ElseIf branch attaches operatingPath to p through path.Parent.
            If path.IsPointInLine(point) Then
                Dim p As New LinkPath(Me, path.GetStartIndexByDirection, point, False)
                p.Register(path.Parent)
                path.SetPoints(point, path.GetEndIndexByDirection, False)
                path.Register(p)
            End If
            If path.IsPathEndsWith(point) Then
                If operatingPath.IsPathEndsWith(point) Then
                    path.Inherit(operatingPath)
                ElseIf operatingPath.IsPathStartsWith(point) Then
                    If path.HasChild(operatingPath.Direction) Then
                        path.Item(operatingPath.Direction).AddPath(operatingPath, False)
                    Else
                        operatingPath.Register(path)
                    End If
                End If
                If result Is Nothing Then result = path
            ElseIf path.IsPathStartsWith(point) Then
                If operatingPath.IsPathEndsWith(point) Then
                    path.Parent.Inherit(operatingPath)
                ElseIf operatingPath.IsPathStartsWith(point) Then
                    If path.Parent.HasChild(operatingPath.Direction) Then
                        path.Parent.Item(operatingPath.Direction).AddPath(operatingPath, False)
                    Else
                        operatingPath.Register(path.Parent)
                    End If
                End If
                If result Is Nothing Then result = path.Parent
            End If
            Return result
        End Function
#End Region

#Region " IsCrossingPath "
        ''' <summary>
        ''' Collects into CrossingPaths every segment of the opposite orientation, except execept,
        ''' whose rectangle overlaps path's adjusted rectangle with positive width and height, and
        ''' reports whether any was found. The map is cleared first, so it only ever holds the
        ''' result of the latest call.
        ''' </summary>
        Friend Function IsCrossingPath(ByVal path As LinkPath, ByVal execept As LinkPath) As Boolean
            Dim rec As RectangleF = path.GetAdjustedRectangle
            ' A horizontal path can only be crossed by vertical segments and the other way round,
            ' so only the other index is scanned.
            Dim index As PathIndex = IIf(path.Type = PathType.Horizontal, PathIndex.Vertical, PathIndex.Horizontal)
            CrossingPaths.Clear()
            For Each p As LinkPath In Me.Paths(index).Values
                If p IsNot execept Then
                    Dim inter As RectangleF = RectangleF.Intersect(p.Rectangle, rec)
                    If inter.Width > 0 AndAlso inter.Height > 0 Then
                        ' The crossing cell is the intersection's top-left corner, rounded after
                        ' adding 0.3: a left edge of 4.8 gives Round(5.1) = 5 and 4.0 gives
                        ' Round(4.3) = 4.
                        Dim c As New Couple(p, New Point(Math.Round(inter.Left + 0.3), Math.Round(inter.Top + 0.3)))
                        ' The key combines both coordinates, e.g. (5,7) gives 5000007, and stays
                        ' distinct for Y from 0 to 999999. On a clash the key is raised by one
                        ' until it is free, so two crossings in the same cell are both kept.
                        Dim p1 As Long = c.Point.X * 1000000 + c.Point.Y
                        Do While Me.CrossingPaths.ContainsKey(p1)
                            p1 += 1
                        Loop
                        Me.CrossingPaths.Add(p1, c)
                    End If
                End If
            Next
            Return Me.CrossingPaths.Count > 0
        End Function
#End Region

#Region " Parallel Paths "
#Region " Crossing  "
        ''' <summary>
        ''' Finds a partner crossing for couple. A neighbor found by FoundCrossingCouple wins as
        ''' NeighborOneToOne. Otherwise the ancestors of couple.Path are walked up to, but not
        ''' including, Root, and the first enabled crossing whose dual segment passes the level test
        ''' below is returned as GeneralOneToOne. AssociatedCouple on the result is set to couple.
        ''' None means no partner was found.
        ''' </summary>
        Private Function FoundCrossingCoupleGeneral(ByVal couple As Couple, ByRef result As Couple) As OperationType
            If Me.FoundCrossingCouple(couple, result) Then
                Return OperationType.NeighborOneToOne
            End If
            Dim item As LinkPath = couple.Path.Parent
            Do While item IsNot Nothing AndAlso item IsNot Me.Root
                If item.CrossingPoints.Count > 0 Then
                    For Each current As Couple In item.CrossingPoints
                        If Not current.Disabled Then
                            ' Same level never matches. Otherwise the deeper of the two dual
                            ' segments calls IsGrandParent with the shallower one, and a False
                            ' answer skips this crossing.
                            Select Case current.DualPath.Level
                                Case Is < couple.DualPath.Level
                                    If Not couple.DualPath.IsGrandParent(current.DualPath) Then
                                        GoTo NEXT_CROSSING_PATH
                                    End If
                                Case couple.DualPath.Level
                                    GoTo NEXT_CROSSING_PATH
                                Case Else
                                    If Not current.DualPath.IsGrandParent(couple.DualPath) Then
                                        GoTo NEXT_CROSSING_PATH
                                    End If
                            End Select
                            result = current
                            result.AssociatedCouple = couple
                            Return OperationType.GeneralOneToOne
                        End If
NEXT_CROSSING_PATH:
                    Next
                End If
                item = item.Parent
            Loop
            Return OperationType.None
        End Function
        ''' <summary>
        ''' Looks one level around couple.Path for a crossing whose dual segment is the parent or a
        ''' child of couple.DualPath. The parent is checked first, but only when it runs
        ''' perpendicular to couple.Path's direction; then each child of couple.Path in the
        ''' perpendicular directions is checked. Disabled crossings are skipped, and the first match
        ''' gets AssociatedCouple = couple before True is returned.
        ''' </summary>
        Private Function FoundCrossingCouple(ByVal couple As Couple, ByRef result As Couple) As Boolean
            Dim current As Couple
            If couple.Path.Parent.IsVertical(couple.Path.Direction) AndAlso couple.Path.Parent.CrossingPoints.Count > 0 Then
                For Each current In couple.Path.Parent.CrossingPoints
                    If current.Disabled Then Continue For
                    If current.DualPath Is couple.DualPath.Parent OrElse current.DualPath.Parent Is couple.DualPath Then
                        result = current
                        result.AssociatedCouple = couple
                        Return True
                    End If
                Next
            End If
            Dim dirs As Sides() = couple.Path.GetVerticalDirections(couple.Path.Direction)
            For Each dir As Sides In dirs
                If couple.Path.HasChild(dir) AndAlso couple.Path.Item(dir).CrossingPoints.Count > 0 Then
                    For Each current In couple.Path.Item(dir).CrossingPoints
                        If current.Disabled Then Continue For
                        If current.DualPath Is couple.DualPath.Parent OrElse current.DualPath.Parent Is couple.DualPath Then
                            result = current
                            result.AssociatedCouple = couple
                            Return True
                        End If
                    Next
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Classifies a couple whose path or dual path has more than one crossing. On each side,
        ''' every enabled pair of crossings on that segment is tested with IsTypeN, and a match
        ''' becomes a Triple (TwoInSameLine or DualTwoInSameLine). For a crossing without such a
        ''' pair, FoundCrossingCoupleGeneral is tried, and its partner is returned with
        ''' AssociatedCouple set to that crossing. The Path side is searched fully before the
        ''' DualPath side.
        ''' </summary>
        Private Function FoundCrossingType(ByVal couple As Couple, ByRef result As Couple) As OperationType
            Dim isFirstParentAtMiddle As Boolean
            Dim isDualFirstParentAtMiddle As Boolean
            If couple.Path.CrossingPoints.Count > 1 Then
                For idx1 As Integer = 0 To couple.Path.CrossingPoints.Count - 1
                    Dim cp1 As Couple = couple.Path.CrossingPoints(idx1)
                    If cp1.Disabled Then Continue For
                    For idx2 As Integer = idx1 + 1 To couple.Path.CrossingPoints.Count - 1
                        Dim cp2 As Couple = couple.Path.CrossingPoints(idx2)
                        If cp2.Disabled Then Continue For
                        ' Pairs are tested in list order only (idx2 > idx1), so each unordered
                        ' pair is tried once; IsTypeN fills isFirstParentAtMiddle for the Triple.
                        If Me.IsTypeN(cp1.DualPath, cp2.DualPath, isFirstParentAtMiddle) Then
                            Dim res As New Triple(couple.Path, cp1.DualPath, cp2.DualPath, isFirstParentAtMiddle, False)
                            res.CoupleDual1 = cp1
                            res.CoupleDual2 = cp2
                            result = res
                            Return OperationType.TwoInSameLine
                        End If
                    Next

                    Dim found As Couple = Nothing
                    Select Case Me.FoundCrossingCoupleGeneral(cp1, found)
                        Case OperationType.NeighborOneToOne
                            'Should not be here
                        Case OperationType.GeneralOneToOne
                            result = found
                            result.AssociatedCouple = cp1
                            Return OperationType.GeneralOneToOne
                        Case Else
                            ' This Continue For continues the idx1 loop and moves on to the next
                            ' first crossing.
                            Continue For
                    End Select
                    result = found
                    result.AssociatedCouple = cp1
                    Return OperationType.NeighborOneToOne
                Next
            End If

            ' Same search with the roles swapped: the crossings on couple.DualPath are paired, and
            ' the Triple is built around the dual segment with Dual set to True and
            ' AssociatedCouple set to couple.
            If couple.DualPath.CrossingPoints.Count > 1 Then
                For idx1 As Integer = 0 To couple.DualPath.CrossingPoints.Count - 1
                    Dim cp1 As Couple = couple.DualPath.CrossingPoints(idx1)
                    If cp1.Disabled Then Continue For
                    For idx2 As Integer = idx1 + 1 To couple.DualPath.CrossingPoints.Count - 1
                        Dim cp2 As Couple = couple.DualPath.CrossingPoints(idx2)
                        If cp2.Disabled Then Continue For
                        If Me.IsTypeN(cp1.Path, cp2.Path, isDualFirstParentAtMiddle) Then
                            Dim res As New Triple(couple.DualPath, cp1.Path, cp2.Path, isDualFirstParentAtMiddle, True)
                            res.CoupleDual1 = cp1
                            res.CoupleDual2 = cp2
                            result = res
                            result.AssociatedCouple = couple
                            Return OperationType.DualTwoInSameLine
                        End If
                    Next
                    Dim found As Couple = Nothing
                    Select Case Me.FoundCrossingCoupleGeneral(cp1, found)
                        Case OperationType.NeighborOneToOne
                            'Should not be here
                        Case OperationType.GeneralOneToOne
                            result = found
                            result.AssociatedCouple = cp1
                            Return OperationType.GeneralOneToOne
                        Case Else
                            Continue For
                    End Select
                    result = found
                    result.AssociatedCouple = cp1
                    Return OperationType.NeighborOneToOne
                Next
            End If

            Return OperationType.None
        End Function
        ''' <summary>
        ''' Tests whether two parallel segments of one tree are joined by a single middle piece in
        ''' an N or Z arrangement. With opposite directions, one segment's grandparent must be the
        ''' other, so its parent is the middle piece. With equal directions, their parents must be
        ''' one level apart and of the same type as the segments. Branching limits reject the pair,
        ''' and isFirstPathParentAtMiddle is written only when True is returned.
        ''' </summary>
        Private Function IsTypeN(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByRef isFirstPathParentAtMiddle As Boolean) As Boolean
            If path1.Type <> path2.Type Then
                Return False
            End If
            Select Case path1.Direction
                Case LinkPath.GetDualDirection(path2.Direction)
                    If path1.Parent IsNot Me.Root AndAlso path1.Parent.Parent Is path2 Then
                        ' Rejects when the middle piece continues straight, when path2 has a child
                        ' opposite to the middle piece, or when the two carry more than three
                        ' children together; for example, 2 + 2 = 4 children fails.
                        If path1.Parent.HasChild(path1.Parent.Direction) OrElse path2.HasChild(path1.Parent.GetDualDirection) OrElse path1.Parent.NumberOfChildren + path2.NumberOfChildren > 3 Then
                            Return False
                        End If
                        isFirstPathParentAtMiddle = True
                        Return True
                    ElseIf path2.Parent IsNot Me.Root AndAlso path2.Parent.Parent Is path1 Then
                        If path2.Parent.HasChild(path2.Parent.Direction) OrElse path1.HasChild(path2.Parent.GetDualDirection) OrElse path2.Parent.NumberOfChildren + path1.NumberOfChildren > 3 Then
                            Return False
                        End If
                        isFirstPathParentAtMiddle = False
                        Return True
                    End If
                ' With the same direction, the segments hang one level apart, so whichever parent
                ' is the grandparent of the other is the shared line. The upper parent may have at
                ' most two children and the lower at most one.
                Case path2.Direction
                    If path2.Parent IsNot Me.Root AndAlso path1.Parent IsNot Me.Root Then
                        If path2.Parent.Parent Is path1.Parent AndAlso path1.Parent.Type = path1.Type Then
                            If path1.Parent.NumberOfChildren > 2 OrElse path2.Parent.NumberOfChildren > 1 Then
                                Return False
                            End If
                            isFirstPathParentAtMiddle = False
                            Return True
                        ElseIf path1.Parent.Parent Is path2.Parent AndAlso path2.Parent.Type = path2.Type Then
                            If path2.Parent.NumberOfChildren > 2 OrElse path1.Parent.NumberOfChildren > 1 Then
                                Return False
                            End If
                            isFirstPathParentAtMiddle = True
                            Return True
                        End If
                    End If
            End Select
            Return False
        End Function
#End Region
#End Region
#Region " Others "
        ''' <summary>
        ''' Post-increment: returns the current counter and then raises it, so after Clear the calls
        ''' return 0, 1, 2 in turn.
        ''' </summary>
        Friend Function GetCount() As Long
            Dim result As Long = Me.Count
            Me.Count += 1
            Return result
        End Function
#End Region


        ''' <summary>
        ''' Full rebuild, and the order is required. Clear empties the tree and maps,
        ''' UpdateIndexPath refreshes index paths before AddPath reads them, and every link is
        ''' added. The parallel-run and U-turn passes then rewrite the tree, and only after that
        ''' does SetPaths copy the final geometry onto the links.
        ''' </summary>
        Public Sub CreateTree()
            Me.Clear()
            Me.UpdateIndexPath()
            For Each Link As Link In Me.OutputPort.Links
                Me.AddPath(Link.InputPort.IndexPath, Link.InputPort)
            Next
            Me.RemoveDuplicatedPath()
            Me.OptimizingUturnPath()
            Me.SetPaths()
        End Sub

#Region " RemoveDuplicatedPath "
        ''' <summary>
        ''' Delegates the U-turn pass to the root and passes along the grid.
        ''' </summary>
        Private Sub OptimizingUturnPath()
            Me.Root.OptimizingUturnPath(Me.Fields)
        End Sub

        ''' <summary>
        ''' Straightens vertical runs at the output first and then at protected input segments.
        ''' Protected vertical segments are passed to RemoveVerticalInputPath, and protected
        ''' horizontal ones heading right with at least one child go to RemoveVerticalPathWithInput.
        ''' </summary>
        Private Sub RemoveVerticalInputOutput()
            Me.RemoveVerticalOutputPaths()
            For Each path As LinkPath In Me.Paths(PathIndex.Vertical).Values
                If path.ShouldntRemoved Then
                    Me.RemoveVerticalInputPath(path)
                End If
            Next
            For Each path As LinkPath In Me.Paths(PathIndex.Horizontal).Values
                If path.ShouldntRemoved AndAlso path.Direction = Sides.Right AndAlso path.NumberOfChildren >= 1 Then
                    Me.RemoveVerticalPathWithInput(path)
                End If
            Next
        End Sub
        Private Sub RemoveVerticalInputPath(ByVal inputPath As LinkPath)

        End Sub
        ''' <summary>
        ''' Tries to move the topmost and bottommost vertical chains hanging from the root to one
        ''' shared column. leftMin is the largest X they may not cross (root end, left branches
        ''' along the chains, the input segment's start) plus one. Columns are scanned from right to
        ''' left, and the first column whose span from the top chain's end to the bottom chain's end
        ''' is free in Fields receives both chains.
        ''' </summary>
        Private Sub RemoveVerticalPathWithInput(ByVal inputPath As LinkPath)
            Dim topPath As LinkPath = Me.Root.GetGrandChildByDirection(Sides.Top)
            Dim bottomPath As LinkPath = Me.Root.GetGrandChildByDirection(Sides.Bottom)
            Dim rightMax As Integer = Integer.MinValue
            Dim leftMin As Integer = Me.Root.Index(1).X
            leftMin = Math.Max(leftMin, Me.GetLeftLimit(inputPath, topPath, Sides.Top))
            leftMin = Math.Max(leftMin, Me.GetLeftLimit(inputPath, bottomPath, Sides.Bottom))
            leftMin = Math.Max(leftMin, inputPath.Index(0).X)
            leftMin += 1

            If leftMin <> Integer.MinValue Then
                If leftMin < rightMax Then
                    If Me.IsLeftOperable(inputPath, topPath, Sides.Top, leftMin) AndAlso Me.IsLeftOperable(inputPath, bottomPath, Sides.Bottom, leftMin) Then
                        If leftMin < rightMax Then
                            Dim top As Integer
                            If topPath Is Nothing Then
                                top = inputPath.Index(0).Y
                            Else
                                top = topPath.GetEndIndexByDirection.Y
                            End If
                            Dim bottom As Integer
                            If bottomPath Is Nothing Then
                                bottom = inputPath.Index(0).Y
                            Else
                                bottom = bottomPath.GetEndIndexByDirection.Y
                            End If
                            ' Scanning downward from rightMax - 1 picks the rightmost free column
                            ' inside the bounds.
                            For i As Integer = rightMax - 1 To leftMin Step -1
                                If Me.Fields.IsVerticalAvailable(i, top, bottom) Then
                                    Me.MoveHorizontally(inputPath, topPath, Sides.Top, i)
                                    Me.MoveHorizontally(inputPath, bottomPath, Sides.Bottom, i)
                                    Exit Sub
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Moves the chains hanging above and below the root to the first free column to the right
        ''' of the root start. The right bound is one less than the nearest X at which a right-going
        ''' branch along either chain ends, and IsRightOperable must accept that bound for both
        ''' chains. Example: a root starting at X=2 with right branches ending at X=9 and X=7 gives
        ''' rightMax 6, so columns 3 to 6 are tried in order.
        ''' </summary>
        Private Sub RemoveVerticalOutputPaths()
            ' With at most one child there is no pair of upper and lower chains to align.
            If Me.Root.NumberOfChildren <= 1 Then
                Exit Sub
            End If
            Dim topPath As LinkPath = Me.Root.GetGrandChildByDirection(Sides.Top)
            Dim bottomPath As LinkPath = Me.Root.GetGrandChildByDirection(Sides.Bottom)
            Dim lefMin As Integer = Me.Root.Index(0).X
            Dim rightMax As Integer = Integer.MaxValue
            rightMax = Math.Min(rightMax, Me.GetRightLimit(Me.Root, topPath, Sides.Top))
            rightMax = Math.Min(rightMax, Me.GetRightLimit(Me.Root, bottomPath, Sides.Bottom))
            rightMax -= 1

            If rightMax = Integer.MaxValue Then
                Exit Sub
            End If

            If lefMin < rightMax Then
                If Me.IsRightOperable(Me.Root, topPath, Sides.Top, rightMax) AndAlso Me.IsRightOperable(Me.Root, bottomPath, Sides.Bottom, rightMax) Then
                    If lefMin < rightMax Then
                        Dim top As Integer
                        If topPath Is Nothing Then
                            top = Me.Root.Index(0).Y
                        Else
                            top = topPath.GetEndIndexByDirection.Y
                        End If
                        Dim bottom As Integer
                        If bottomPath Is Nothing Then
                            bottom = Me.Root.Index(0).Y
                        Else
                            bottom = bottomPath.GetEndIndexByDirection.Y
                        End If
                        ' The scan runs left to right, so the column nearest the root start that
                        ' is free from the top chain end to the bottom chain end wins, and both
                        ' chains are moved there before leaving.
                        For i As Integer = lefMin + 1 To rightMax
                            If Me.Fields.IsVerticalAvailable(i, top, bottom) Then
                                Me.MoveHorizontally(Me.Root, topPath, Sides.Top, i)
                                Me.MoveHorizontally(Me.Root, bottomPath, Sides.Bottom, i)
                                Exit Sub
                            End If
                        Next
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Walks from startPath through its children in directionChild and calls MoveX on each
        ''' segment reached, endPath included and startPath excluded. endPath must be reachable this
        ''' way, as the loop only stops on reaching it.
        ''' </summary>
        Private Sub MoveHorizontally(ByVal startPath As LinkPath, ByVal endPath As LinkPath, ByVal directionChild As Sides, ByRef rightposition As Integer)
            Dim path As LinkPath = startPath
            Do While path IsNot endPath
                path = path.Item(directionChild)
                path.MoveX(rightposition)
            Loop
        End Sub
        ''' <summary>
        ''' Checks that every segment along the chain can follow a move of the column to rightLimit.
        ''' A segment with a left child but no right child is checked along its end row through
        ''' Fields.GetMaxIndexHorizontal, from one cell past its end to rightLimit, and a False
        ''' result rejects the move. Finally, the chain's start X must be left of rightLimit. A
        ''' missing chain (Nothing) is always accepted.
        ''' </summary>
        Private Function IsRightOperable(ByVal startPath As LinkPath, ByVal endPath As LinkPath, ByVal directionChild As Sides, ByRef rightLimit As Integer) As Boolean
            If endPath Is Nothing Then
                Return True
            End If
            Dim f As Boolean = False
            Dim idxF As Integer
            Dim path As LinkPath = startPath
            Do While path IsNot endPath
                path = path.Item(directionChild)
                If Not path.HasChild(Sides.Right) Then
                    If path.HasChild(Sides.Left) Then
                        Dim p As Point = path.GetEndIndexByDirection
                        If p.X < rightLimit Then
                            If Not Me.Fields.GetMaxIndexHorizontal(p.Y, p.X + 1, rightLimit, rightLimit, f, idxF) Then
                                Return False
                            End If
                        End If
                    End If
                End If
            Loop
            Return startPath.Index(0).X < rightLimit
        End Function
        ''' <summary>
        ''' Mirror of IsRightOperable for moves to the left: segments with a right child and no left
        ''' child are checked from one cell before their end down to leftLimit, and the chain's end
        ''' X must lie right of leftLimit.
        ''' </summary>
        Private Function IsLeftOperable(ByVal startPath As LinkPath, ByVal endPath As LinkPath, ByVal directionChild As Sides, ByRef leftLimit As Integer) As Boolean
            If endPath Is Nothing Then
                Return True
            End If
            Dim f As Boolean = False
            Dim idxF As Integer
            Dim path As LinkPath = startPath
            Do While path IsNot endPath
                path = path.Item(directionChild)
                If path.HasChild(Sides.Right) Then
                    If Not path.HasChild(Sides.Left) Then
                        Dim p As Point = path.GetEndIndexByDirection
                        If p.X > leftLimit Then
                            If Not Me.Fields.GetMaxIndexHorizontal(p.Y, p.X - 1, leftLimit, leftLimit, f, idxF) Then
                                Return False
                            End If
                        End If
                    End If
                End If
            Loop
            Return startPath.Index(1).X > leftLimit
        End Function
        ''' <summary>
        ''' Smallest end X of the right-going children along the chain, endPath included. It is
        ''' Integer.MaxValue when there is no chain or no such child, which leaves the caller's
        ''' Math.Min unchanged.
        ''' </summary>
        Private Function GetRightLimit(ByVal startPath As LinkPath, ByVal endPath As LinkPath, ByVal directionChild As Sides) As Integer
            If endPath Is Nothing Then
                Return Integer.MaxValue
            End If
            Dim result As Integer = Integer.MaxValue
            Dim path As LinkPath = startPath
            Do While path IsNot endPath
                If path.HasChild(Sides.Right) Then
                    result = Math.Min(result, path.Item(Sides.Right).Index(1).X)
                End If
                path = path.Item(directionChild)
            Loop
            If endPath.HasChild(Sides.Right) Then
                result = Math.Min(result, endPath.Item(Sides.Right).Index(1).X)
            End If
            Return result
        End Function
        ''' <summary>
        ''' Largest start X of the left-going children along the chain. It is Integer.MinValue when
        ''' there is no chain, which leaves the caller's Math.Max unchanged.
        ''' </summary>
        Private Function GetLeftLimit(ByVal startPath As LinkPath, ByVal endPath As LinkPath, ByVal directionChild As Sides) As Integer
            If endPath Is Nothing Then
                Return Integer.MinValue
            End If
            Dim result As Integer = Integer.MinValue
            Dim path As LinkPath = startPath
            Do While path IsNot endPath
                If path.HasChild(Sides.Left) Then
                    result = Math.Max(result, path.Item(Sides.Left).Index(0).X)
                End If
                path = path.Item(directionChild)
            Loop
            If endPath.HasChild(Sides.Right) Then
                result = Math.Min(result, endPath.Item(Sides.Left).Index(0).X)
            End If
            Return result
        End Function
        ''' <summary>
        ''' Repeats the parallel-run pass from the root while it reports a change, at most six
        ''' times: the counter reaches 6 after the sixth changing pass and the loop ends without a
        ''' seventh call. The counter lives on Root, and RemoveParallelPath uses the same field on
        ''' each child for its own nested limit.
        ''' </summary>
        Public Sub RemoveDuplicatedPath()
            Me.CallNumber = 0
            Me.Root.RecusiveCallCount = 0
            Do While RemoveParallelPath(Me.Root) IsNot Nothing
                Me.Root.RecusiveCallCount += 1
                If Me.Root.RecusiveCallCount > 5 Then
                    Exit Do
                End If
            Loop
        End Sub
        ''' <summary>
        ''' Lists the existing children in Sides order, starting at Top and incrementing the enum up
        ''' to Left, so it depends on Top and Left being the first and last of a run of consecutive
        ''' values.
        ''' </summary>
        Private Function GetChildrenSet(ByVal path As LinkPath) As List(Of LinkPath)
            Dim result As New List(Of LinkPath)
            Dim i As Sides = Sides.Top
            Do
                If path.HasChild(i) Then
                    result.Add(path.Item(i))
                End If
                i += 1
            Loop While i <= Sides.Left
            Return result
        End Function
        ''' <summary>
        ''' Returns through result the children perpendicular to a segment of the given type: Top
        ''' before Bottom for a horizontal segment, Left before Right for a vertical one. When False
        ''' is returned, result is left untouched; any other type also returns False.
        ''' </summary>
        Private Function GetVerticalChildren(ByVal item As LinkPath, ByVal type As PathType, ByRef result() As LinkPath) As Boolean
            Select Case type
                Case PathType.Horizontal
                    If item.HasChild(Sides.Top) Then
                        If item.HasChild(Sides.Bottom) Then
                            result = {item.Item(Sides.Top), item.Item(Sides.Bottom)}
                            Return True
                        Else
                            result = {item.Item(Sides.Top)}
                            Return True
                        End If
                    ElseIf item.HasChild(Sides.Bottom) Then
                        result = {item.Item(Sides.Bottom)}
                        Return True
                    End If
                Case PathType.Vertical
                    If item.HasChild(Sides.Left) Then
                        If item.HasChild(Sides.Right) Then
                            result = {item.Item(Sides.Left), item.Item(Sides.Right)}
                            Return True
                        Else
                            result = {item.Item(Sides.Left)}
                            Return True
                        End If
                    ElseIf item.HasChild(Sides.Right) Then
                        result = {item.Item(Sides.Right)}
                        Return True
                    End If
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Handles two parallel segments that each turn into a further child (dir1 for item1, dir2
        ''' for item2) after merging them directly was not possible. Both must end without a
        ''' straight continuation and must differ in length. d1 and d2 then become the lengths of
        ''' those turning grandchildren. When one exceeds the gap between the parallels, its branch
        ''' is rehung with type I; when only their sum exceeds the gap, type II is tried, shorter
        ''' segment first.
        ''' </summary>
        Private Function RemoveDualParellelPaths(ByVal item1 As LinkPath, ByVal item2 As LinkPath, ByVal dir1 As Sides, ByVal dir2 As Sides, ByVal distance As Integer) As Boolean
            If item1.HasChild(item1.Direction) OrElse item2.HasChild(item2.Direction) Then
                Return False
            End If

            Dim d1 As Integer = PointManager.DistancePoint(item1.GetStartIndexByDirection, item1.GetEndIndexByDirection)
            Dim d2 As Integer = PointManager.DistancePoint(item2.GetStartIndexByDirection, item2.GetEndIndexByDirection)
            If Not item1.HasChild(dir1) OrElse Not item2.HasChild(dir2) OrElse d1 = d2 Then
                Return False
            End If

            Dim minIsItem1 As Boolean = d1 < d2

            Dim grandChild1 As LinkPath = item1.Item(dir1)
            Dim grandChild2 As LinkPath = item2.Item(dir2)
            d1 = PointManager.DistancePoint(grandChild1.GetEndIndexByDirection, item1.GetEndIndexByDirection)
            d2 = PointManager.DistancePoint(grandChild2.GetEndIndexByDirection, item2.GetEndIndexByDirection)
            If d1 > distance Then
                Return RemoveBranchTypeI(item1, item2, grandChild1)
            ElseIf d2 > distance Then
                Return RemoveBranchTypeI(item2, item1, grandChild2)
            ElseIf d1 + d2 > distance Then
                If minIsItem1 Then
                    If RemoveBranchTypeII(item1, grandChild1, grandChild2, item1.GetDualDirection) Then
                        Return True
                    End If
                    Return RemoveBranchTypeII(item2, grandChild2, grandChild1, item1.Direction)
                Else
                    If RemoveBranchTypeII(item2, grandChild2, grandChild1, item2.GetDualDirection) Then
                        Return True
                    End If
                    Return RemoveBranchTypeII(item1, grandChild1, grandChild2, item2.Direction)
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Rehangs branch so that it leaves parent's line at betweenPoint, the point on that line
        ''' level with branch's end. The stretch from betweenPoint toward branch's end, stopping one
        ''' cell before that end, must be free in Fields. Parent is then split at betweenPoint, and
        ''' a new segment from betweenPoint to branch's end is hung below the new piece. The new
        ''' segment takes over branch's children, and branch is removed. branch must have children
        ''' and none in direction.
        ''' </summary>
        Private Function RemoveBranchTypeII(ByVal grandparent As LinkPath, ByVal parent As LinkPath, ByVal branch As LinkPath, ByVal direction As Sides) As Boolean
            If Not branch.HasChild OrElse branch.HasChild(direction) Then
                Return False
            End If

            Dim indexParent As Point = parent.GetEndIndexByDirection
            Dim indexBranch As Point = branch.GetEndIndexByDirection
            Dim betweenPoint As Point
            'Check basic operation
            If grandparent.Type = PathType.Vertical Then
                betweenPoint = New Point(indexBranch.X, indexParent.Y)
                ' Example for a vertical grandparent: parent end (3,4) and branch end (8,10) give
                ' betweenPoint (8,4), and column 8 is checked from Y=4 to Y=9.
                If Not Me.Fields.IsVerticalAvailable(betweenPoint.X, betweenPoint.Y, indexBranch.Y + IIf(indexBranch.Y <= betweenPoint.Y, 1, -1)) Then
                    Return False
                End If
            Else
                betweenPoint = New Point(indexParent.X, indexBranch.Y)
                If Not Me.Fields.IsHorizontalAvailable(betweenPoint.Y, betweenPoint.X, indexBranch.X + IIf(indexBranch.X <= betweenPoint.X, 1, -1)) Then
                    Return False
                End If

            End If
            'Do operation
            Dim newBranch As New LinkPath(Me, betweenPoint, indexBranch, False)
            Dim newParent As New LinkPath(Me, parent.GetStartIndexByDirection, betweenPoint, False)
            parent.Insert(newParent, newParent.Direction)
            newBranch.Register(newParent)
            newBranch.Inherit(branch)
            branch.Remove()
            Return True
        End Function
        ''' <summary>
        ''' Moves branch so that it hangs from parent at the point level with grandParent's end.
        ''' Fields must be free from one cell past parent's end to betweenPoint. A new segment from
        ''' parent's end to betweenPoint is registered under parent, and branch is registered under
        ''' it. The temporary segment from grandParent's end to betweenPoint, inserted into branch
        ''' first, is emptied and removed again.
        ''' </summary>
        Private Function RemoveBranchTypeI(ByVal grandParent As LinkPath, ByVal parent As LinkPath, ByVal branch As LinkPath) As Boolean
            Dim indexGrandParent As Point = grandParent.GetEndIndexByDirection
            Dim indexParent As Point = parent.GetEndIndexByDirection
            Dim betweenPoint As Point
            'Check basic operation
            If grandParent.Type = PathType.Vertical Then
                betweenPoint = New Point(indexParent.X, indexGrandParent.Y)
                ' Example: grandParent vertical and ending at (2,6), parent ending at (5,3):
                ' betweenPoint is (5,6), and column 5 is checked from Y=4 to Y=6.
                If Not Me.Fields.IsVerticalAvailable(indexParent.X, indexParent.Y + IIf(betweenPoint.Y <= indexParent.Y, -1, 1), betweenPoint.Y) Then
                    Return False
                End If
            Else
                betweenPoint = New Point(indexGrandParent.X, indexParent.Y)
                If Not Me.Fields.IsHorizontalAvailable(indexParent.Y, indexParent.X + IIf(betweenPoint.X <= indexParent.X, -1, 1), betweenPoint.X) Then
                    Return False
                End If
            End If
            'Do operation
            Dim newGrandParent As New LinkPath(Me, indexParent, betweenPoint, False)
            Dim newParent As New LinkPath(Me, indexGrandParent, betweenPoint, False)
            branch.Insert(newParent, newParent.Direction)
            newGrandParent.Register(parent)
            branch.Register(newGrandParent)
            newParent.ClearChilden()
            newParent.Remove()
            Return True
        End Function
        ''' <summary>
        ''' One depth-first pass that merges parallel runs below root. For two children going in
        ''' opposite directions, grandchildren turning the same way (where root has no child) are
        ''' parallel, with a gap equal to the two children's lengths. The shorter is moved onto the
        ''' longer by Operate once Economic agrees, and RemoveDualParellelPaths is tried after that.
        ''' Perpendicular pairs go through TwistItemsTest both ways. The first change returns root
        ''' at once; otherwise each child is processed recursively, at most six times, and root is
        ''' returned if any of that changed the tree, else Nothing.
        ''' </summary>
        Private Function RemoveParallelPath(ByVal root As LinkPath) As LinkPath
            If Me.Logger.IsTraceEnabled Then
                Me.Logger.Trace(String.Format("CallsNumber = {0} with level {1} from root {2}", Me.CallNumber, root.Level, root.ToString))
            End If

            Dim items1 As List(Of LinkPath) = Me.GetChildrenSet(root)

            For i As Integer = 0 To items1.Count - 1
                Dim item1 As LinkPath = items1(i)
                For j As Integer = i + 1 To items1.Count - 1
                    Dim item2 As LinkPath = items1(j)
                    If item2.Direction = item1.GetDualDirection Then
                        For Each dir As Sides In root.GetVerticalDirections(item2.Direction)
                            If item2.HasChild(dir) Then
                                If item1.HasChild(dir) AndAlso Not root.HasChild(dir) Then
                                    Dim item11 As LinkPath = item1.Item(dir)
                                    Dim item22 As LinkPath = item2.Item(dir)
                                    ' Example: item1 goes left 3 and item2 goes right 4 from root,
                                    ' both turning up with lengths 6 and 9. item11 is shorter, so
                                    ' it is operated onto item22 in item2's direction with a gap
                                    ' of 7. Equal lengths also require IsOperable on item22, and a
                                    ' longer item11 moves item22 the other way.
                                    Select Case item11.Length
                                        Case Is < item22.Length
                                            If Me.Economic(item11, item22, item22.Parent.Direction, True, item11.Parent.Length + item22.Parent.Length) AndAlso Me.Operate(item11, item22, item22.Parent.Direction, True) Then
                                                Return root
                                            End If
                                        Case item22.Length
                                            If Me.Economic(item11, item22, item22.Parent.Direction, True, item11.Parent.Length + item22.Parent.Length) AndAlso Me.IsOperable(item22, item11.Parent.Direction) AndAlso Me.Operate(item11, item22, item22.Parent.Direction, True) Then
                                                Return root
                                            End If
                                        Case Else
                                            If Me.Economic(item11, item22, item22.Parent.Direction, False, item11.Parent.Length + item22.Parent.Length) AndAlso Me.Operate(item22, item11, item11.Parent.Direction, False) Then
                                                Return root
                                            End If
                                    End Select
                                    If Me.RemoveDualParellelPaths(item11, item22, item2.Direction, item1.Direction, item11.Parent.Length + item22.Parent.Length) Then
                                        Return root
                                    End If
                                End If

                            End If
                        Next
                    Else
                        ' Tried with item2 as the turning segment first and then item1; only the
                        ' first attempt also checks the two-grandchild variant.
                        If TwistItemsTest(item2, item1, True) Then
                            Return root
                        ElseIf TwistItemsTest(item1, item2, False) Then
                            Return root
                        End If
                    End If
                Next
            Next
            ' With no change at this level, the pass recurses. resuscitated records that a subtree
            ' changed, so the caller repeats its own pass.
            Dim resuscitated As Boolean = False
            For Each item As LinkPath In items1
                item.RecusiveCallCount = 0
                Do While Me.RemoveParallelPath(item) IsNot Nothing
                    resuscitated = True
                    item.RecusiveCallCount += 1
                    If item.RecusiveCallCount > 5 Then
                        Exit Do
                    End If
                Loop
            Next
            If resuscitated Then
                Return root
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Handles two perpendicular siblings where item turns into a child in item1's direction;
        ''' item1 and that child item2 are then parallel, with a gap of item.Length. The shorter is
        ''' moved onto the longer exactly as in RemoveParallelPath, with equal lengths needing
        ''' IsOperable on item2. With checkdual set, the turning-grandchild variant follows.
        ''' </summary>
        Private Function TwistItemsTest(ByVal item As LinkPath, ByVal item1 As LinkPath, ByVal checkdual As Boolean) As Boolean
            If item.HasChild(item1.Direction) Then
                Dim item2 As LinkPath = item.Item(item1.Direction)
                Select Case item1.Length
                    Case Is < item2.Length
                        If Me.Economic(item1, item2, item.Direction, True, item.Length) AndAlso Me.Operate(item1, item2, item.Direction, True) Then
                            Return True
                        End If
                    Case item2.Length
                        If Me.Economic(item1, item2, item.Direction, True, item.Length) AndAlso Me.IsOperable(item2, LinkPath.GetDualDirection(item.Direction)) AndAlso Me.Operate(item1, item2, item.Direction, True) Then
                            Return True
                        End If
                    Case Else
                        If Me.Economic(item1, item2, item.Direction, False, item.Length) AndAlso Me.Operate(item2, item1, LinkPath.GetDualDirection(item.Direction), False) Then
                            Return True
                        End If
                End Select
                If checkdual Then
                    If Me.RemoveDualParellelPaths(item1, item2, item.Direction, item.GetDualDirection, item.Length) Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Decides whether moving one parallel segment onto the other is worthwhile. For is1to2,
        ''' item1 must pass IsOperable and, when item2's parent has several children, be longer than
        ''' the gap. Otherwise item2 must pass IsOperable in the opposite direction and, when its
        ''' parent has several children, be longer than the gap. Example: a gap of 7, a length of 5
        ''' and a shared parent give False.
        ''' </summary>
        Private Function Economic(ByVal item1 As LinkPath, ByVal item2 As LinkPath, ByVal operationDirection As Sides, ByVal is1to2 As Boolean, ByVal paralleleLength As Integer) As Boolean
            If is1to2 Then
                If Not Me.IsOperable(item1, operationDirection) Then
                    Return False
                ElseIf item2.Parent.NumberOfChildren > 1 Then
                    Return item1.Length > paralleleLength
                End If
                Return True
            End If
            If Not Me.IsOperable(item2, LinkPath.GetDualDirection(operationDirection)) Then
                Return False
            ElseIf item2.Parent.NumberOfChildren > 1 Then
                Return item2.Length > paralleleLength
            End If
            Return True
        End Function
        ''' <summary>
        ''' Looks two levels below item for two parallel segments in index2 whose parents are joined
        ''' by a run in index1. It returns them in item1 and item2, together with the direction in
        ''' which to operate. The first pattern is accepted through HasDescendant. The second needs
        ''' a child in index1 that continues in index1 and also turns in index2, with that branch
        ''' turning back to index1, and it counts only when item2 is longer than item1. Equal
        ''' indexes, or no child in either direction, give False.
        ''' </summary>
        Private Function IsParallelCouple(ByRef item As LinkPath, ByRef index1 As Sides, ByRef index2 As Sides, ByRef item1 As LinkPath, ByRef item2 As LinkPath, ByRef operationDirection As Sides) As Boolean
            If index1 = index2 OrElse (Not item.HasChild(index1) AndAlso Not item.HasChild(index2)) Then
                Return False
            ElseIf item.HasDescendant(index1, index2) Then
                If Me.Logger.IsTraceEnabled Then
                    Me.Logger.Trace(String.Format("GrandParent {0}: Parent {1}  Child {2} and BP {4} grand child {3}", item.ToString, item.Item(index1).ToString, item1.ToString, item2.ToString, item2.Parent.ToString))
                End If
                item1 = item.Item(index1).Item(index2)
                item2 = item.Item(index1).Item(index1).Item(index2)
                operationDirection = index1
                Return True
            ElseIf item.HasChild(index1) AndAlso item.Item(index1).HasChild(index2) AndAlso item.Item(index1).HasChild(index1) AndAlso item.Item(index1).Item(index2).HasChild(index1) Then
                item1 = item.Item(index1).Item(index1)
                item2 = item.Item(index1).Item(index2).Item(index1)
                If item2.Length > item1.Length Then
                    If Me.Logger.IsTraceEnabled Then
                        Me.Logger.Trace(String.Format("GrandParent {0}: Parent {1}  Child {2} and BP {4} grand child {3}", item.ToString, item.Item(index1).ToString, item1.ToString, item2.ToString, item2.Parent.ToString))
                    End If
                    operationDirection = index2
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' A segment can absorb a move in direction index only when it has children and does not
        ''' end in a leaf child in that direction. A child in index that branches on, or no child
        ''' there at all, is acceptable.
        ''' </summary>
        Private Function IsOperable(ByVal item As LinkPath, ByVal index As Sides) As Boolean
            If Not item.HasChild() OrElse (item.HasChild(index) AndAlso Not item.Item(index).HasChild) Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Replaces one of two parallel segments by a connector from the other. beginPoint is the
        ''' far end of item11's straight run in index. endpoint is either the far end of item21's
        ''' run in the opposite direction or, when item21 is longer than item11, the point on item21
        ''' level with beginPoint, where item21 is split. Once IsAvailable accepts the span, the
        ''' connector is attached and Switch is called with the replaced segment and the connector.
        ''' The replaced segment and any ancestors left without children are unregistered, and
        ''' Extract is applied to the pieces around the joins.
        ''' </summary>
        Private Function Operate(ByVal item11 As LinkPath, ByVal item21 As LinkPath, ByVal index As Sides, ByVal is11To21 As Boolean) As Boolean
            Dim beginPoint As Point
            Dim endpoint As Point
            ' toEndPoint means the target is longer, so the connector must end partway along it
            ' instead of at its end.
            Dim toEndPoint As Boolean = item21.Length > item11.Length
            ' The connector runs perpendicular to item11, so it is vertical when item11 is
            ' horizontal.
            Dim isVertical As Boolean = item11.Type = PathType.Horizontal
            Dim dualIndex As Integer = LinkPath.GetDualDirection(index)

            Dim item1 As LinkPath = Nothing
            Dim item2 As LinkPath = Nothing
            Dim item1IsExcluded As Boolean = False
            Dim item2IsExcluded As Boolean = False

            If item11.HasChild(index) Then
                item1 = item11.Item(index)
                Do While item1.HasChild(index)
                    item1 = item1.Item(index)
                Loop
                beginPoint = item1.GetEndIndexByDirection
                item1IsExcluded = True
            Else
                beginPoint = item11.GetEndIndexByDirection
                item1 = item11
                ' Without a straight continuation, the begin cell counts as already used when
                ' item11 branches backwards, so IsAvailable skips it.
                item1IsExcluded = item11.HasChild(CType(dualIndex, Sides))
            End If

            If Not toEndPoint Then
                If item21.HasChild(CType(dualIndex, Sides)) Then
                    item2 = item21.Item(CType(dualIndex, Sides))
                    Do While item2.HasChild(CType(dualIndex, Sides))
                        item2 = item2.Item(CType(dualIndex, Sides))
                    Loop
                    endpoint = item2.GetEndIndexByDirection
                    item2IsExcluded = True
                Else
                    endpoint = item21.GetEndIndexByDirection
                    item2IsExcluded = item21.HasChild(index)
                    item2 = item21
                End If
            Else
                ' Projection of beginPoint onto item21; for a vertical connector only X changes.
                ' Example: beginPoint (4,2) and item21 starting at (1,8) give endpoint (4,8).
                endpoint = item21.Index(0)
                If isVertical Then
                    endpoint.X = beginPoint.X
                Else
                    endpoint.Y = beginPoint.Y
                End If
                item2 = item21
            End If

            If Not Me.IsAvailable(beginPoint, endpoint, isVertical, item1IsExcluded, item2IsExcluded) Then
                Return False
            End If

            If is11To21 Then
                Dim left As LinkPath
                ' When the begin and end points coincide, no connector is needed and item1 itself
                ' takes the connector's place.
                If beginPoint.Equals(endpoint) Then
                    left = item1
                Else
                    left = New LinkPath(Me, beginPoint, endpoint, False)
                    item1.AddPath(left, False)
                End If
                If toEndPoint Then
                    item2 = New LinkPath(Me, item21.GetStartIndexByDirection, endpoint, False)
                    item21.SetPoints(endpoint, item21.GetEndIndexByDirection, False)

                    item2.Register(item21.Parent)
                    item21.Register(item2)
                    item21 = item2
                End If
                item2.Switch(item21, left)
                item21.Unregister()
                ' Climbs while the current parent has no children left and unregisters each such
                ' ancestor, so no dead branch remains above the removed segment.
                Do Until item21.Parent.HasChild
                    item21 = item21.Parent
                    item21.Unregister()
                Loop
                If item21.Parent.HasChild Then
                    item21.Parent.Extract()
                End If
                If left.HasChild(left.Direction) Then
                    left.Extract()
                End If
            Else
                If toEndPoint Then
                    item2 = New LinkPath(Me, item21.GetStartIndexByDirection, endpoint, False)
                    item21.SetPoints(endpoint, item21.GetEndIndexByDirection, False)

                    item2.Register(item21.Parent)
                    item21.Register(item2)
                End If
                Dim right As LinkPath
                If beginPoint.Equals(endpoint) Then
                    right = item2
                Else
                    right = New LinkPath(Me, endpoint, beginPoint, False)
                    item2.AddPath(right, False)
                End If

                item1.Switch(item11, right)
                item11.Unregister()
                Do Until item11.Parent.HasChild
                    item11 = item11.Parent
                    item11.Unregister()
                Loop
                If item11.Parent.HasChild Then
                    item11.Parent.Extract()
                End If
                If right.HasChild(right.Direction) Then
                    right.Extract()
                End If
            End If
            Return True

        End Function
        ''' <summary>
        ''' Checks the straight span between p1 and p2 along one axis, with X fixed for a vertical
        ''' span and Y fixed for a horizontal one. An excluded end is shortened by one step toward
        ''' the other end, and spans of at most one step after shortening pass without asking
        ''' Fields. Example: p1 (3,2) and p2 (3,9), both excluded, ask IsVerticalAvailable(3,3,8).
        ''' p1 (3,2) and p2 (3,3), both excluded, give l=3 and f=2 and are accepted directly.
        ''' </summary>
        Private Function IsAvailable(ByVal p1 As Point, ByVal p2 As Point, ByVal isVertical As Boolean, ByVal p1IsExcluded As Boolean, ByVal p2IsExcluded As Boolean) As Boolean
            Dim i As Integer
            Dim l As Integer
            Dim f As Integer
            If isVertical Then
                i = IIf(p1.Y <= p2.Y, 1, -1)
                l = p1.Y + IIf(p1IsExcluded, i, 0)
                f = p2.Y - IIf(p2IsExcluded, i, 0)
                Return Math.Abs(f - l) <= 1 OrElse Me.Fields.IsVerticalAvailable(p1.X, l, f)
            Else
                i = IIf(p1.X <= p2.X, 1, -1)
                l = p1.X + IIf(p1IsExcluded, i, 0)
                f = p2.X - IIf(p2IsExcluded, i, 0)
                Return Math.Abs(f - l) <= 1 OrElse Me.Fields.IsHorizontalAvailable(p1.Y, l, f)
            End If
        End Function

#End Region

        ''' <summary>
        ''' Registers every horizontal segment with the grid; vertical segments are not passed here.
        ''' </summary>
        Public Sub Register()
            For Each path As LinkPath In Me.Paths(PathIndex.Horizontal).Values
                path.Register(Me.Fields)
            Next
        End Sub

        ''' <summary>
        ''' Reduces crossings between this manager's tree and outputmanager's. The crossing data of
        ''' both trees are reset. Each horizontal segment here is then paired with each vertical
        ''' segment there that it crosses, and the other way round, and every crossing is stored on
        ''' both segments as a Couple whose Path is this manager's segment. Each enabled work-list
        ''' entry is classified and repaired, with the couples involved disabled. If anything
        ''' changed, both managers rewrite their links with SetPaths and True is returned.
        ''' </summary>
        Public Function MinimizeCrossingPoints(ByVal linkmanager As LinkManager, ByVal outputmanager As OutputLinkManager) As Boolean
            ' Two managers whose roots start at the same index point are not compared.
            If Me.Root.Index(0) = outputmanager.Root.Index(0) Then
                Return False
            End If
            outputmanager.ResetCrossingPointsInfo()
            Me.ResetCrossingPointsInfo()
            Dim minimized As Boolean = False
            For Each verticalPath As LinkPath In outputmanager.Paths(PathIndex.Vertical).Values
                For Each horizontalPath As LinkPath In Me.Paths(PathIndex.Horizontal).Values
                    Dim inter As RectangleF = RectangleF.Intersect(verticalPath.Rectangle, horizontalPath.Rectangle)
                    If inter.Width > 0 AndAlso inter.Height > 0 Then
                        Dim v As New Couple(horizontalPath, verticalPath)
                        horizontalPath.CrossingPoints.Add(v)
                        verticalPath.CrossingPoints.Add(v)
                        ' Only the first couple per segment key enters the work list; other
                        ' crossings of the same segment stay reachable through its CrossingPoints
                        ' list.
                        If Not CrossingPaths.ContainsKey(horizontalPath.Key) Then
                            CrossingPaths.Add(horizontalPath.Key, v)
                        End If
                    End If
                Next
            Next
            For Each verticalPath As LinkPath In Me.Paths(PathIndex.Vertical).Values
                For Each horizontalPath As LinkPath In outputmanager.Paths(PathIndex.Horizontal).Values
                    Dim inter As RectangleF = RectangleF.Intersect(verticalPath.Rectangle, horizontalPath.Rectangle)
                    If inter.Width > 0 AndAlso inter.Height > 0 Then
                        Dim v As New Couple(verticalPath, horizontalPath)
                        horizontalPath.CrossingPoints.Add(v)
                        verticalPath.CrossingPoints.Add(v)
                        If Not CrossingPaths.ContainsKey(verticalPath.Key) Then
                            CrossingPaths.Add(verticalPath.Key, v)
                        End If
                    End If
                Next
            Next

            Dim mincouple As Couple
            For Each operateCouple As Couple In CrossingPaths.Values
                If operateCouple.Disabled Then
                    Continue For
                End If
                ' Takes the larger crossing count of the two segments, so Case 1 means both are
                ' crossed only here and only a partner crossing elsewhere along the chain can
                ' help.
                Dim numberOfCrossingPoints As Integer = Math.Max(operateCouple.Path.CrossingPoints.Count, operateCouple.DualPath.CrossingPoints.Count)
                Select Case numberOfCrossingPoints
                    Case 1
                        mincouple = Nothing
                        Select Case Me.FoundCrossingCoupleGeneral(operateCouple, mincouple)
                            Case OperationType.NeighborOneToOne
                                If Me.OperationTypeNeighborOneToOne(linkmanager, mincouple.AssociatedCouple, mincouple) Then
                                    mincouple.Disabled = True
                                    mincouple.AssociatedCouple.Disabled = True
                                    minimized = True
                                End If
                            Case OperationType.GeneralOneToOne
                                If Me.OperationTypeGeneralOneToOne(mincouple.AssociatedCouple, mincouple) Then
                                    minimized = True
                                    mincouple.Disabled = True
                                    mincouple.AssociatedCouple.Disabled = True
                                End If
                        End Select

                    ' With several crossings on a segment, the N-shaped patterns are tried first
                    ' through FoundCrossingType. For DualTwoInSameLine the Triple was built around
                    ' the dual segment, and both N patterns are repaired by the same routine.
                    Case Else
                        mincouple = Nothing
                        Select Case Me.FoundCrossingType(operateCouple, mincouple)
                            Case OperationType.None
                            Case OperationType.DualTwoInSameLine
                                Dim couple As Triple = mincouple
                                If Me.OperationTypeTwoInSameLine(linkmanager, couple) Then
                                    couple.CoupleDual1.Disabled = True
                                    couple.CoupleDual2.Disabled = True
                                    minimized = True
                                End If
                            Case OperationType.TwoInSameLine
                                Dim couple As Triple = mincouple
                                If Me.OperationTypeTwoInSameLine(linkmanager, couple) Then
                                    couple.CoupleDual1.Disabled = True
                                    couple.CoupleDual2.Disabled = True
                                    minimized = True
                                End If
                            Case OperationType.NeighborOneToOne
                                If Me.OperationTypeNeighborOneToOne(linkmanager, mincouple.AssociatedCouple, mincouple) Then
                                    mincouple.Disabled = True
                                    mincouple.AssociatedCouple.Disabled = True
                                    minimized = True
                                End If
                            Case OperationType.GeneralOneToOne
                                If Me.OperationTypeGeneralOneToOne(mincouple.AssociatedCouple, mincouple) Then
                                    minimized = True
                                    mincouple.Disabled = True
                                    mincouple.AssociatedCouple.Disabled = True
                                End If
                        End Select
                End Select
            Next

            If minimized Then
                outputmanager.SetPaths()
                Me.SetPaths()
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Clears the crossing work list and calls Root.Reset; MinimizeCrossingPoints calls it on
        ''' both managers before refilling the CrossingPoints lists.
        ''' </summary>
        Public Sub ResetCrossingPointsInfo()
            Me.CrossingPaths.Clear()
            Me.Root.Reset()
        End Sub
        ''' <summary>
        ''' Appends every crossing of item to items in list order; items is not cleared first.
        ''' </summary>
        Private Sub AddToList(ByVal item As LinkPath, ByVal items As List(Of Couple))
            For Each pt As Couple In item.CrossingPoints
                items.Add(pt)
            Next
        End Sub

        ''' <summary>
        ''' A neighbor repair needs two proper straight segments, one horizontal and one vertical,
        ''' as the Path of the two couples. Diagonal, point and invalid segments, or two segments of
        ''' the same type, give False.
        ''' </summary>
        Private Function IsMinimumConditional(ByRef couple1 As Couple, ByRef couple2 As Couple) As Boolean
            Select Case couple1.Path.Type
                Case PathType.Diagonal, PathType.Point, PathType.Invalid
                    Return False
            End Select
            Select Case couple2.Path.Type
                Case PathType.Diagonal, PathType.Point, PathType.Invalid
                    Return False
            End Select
            If couple2.Path.Type = couple1.Path.Type Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Chooses which of the two neighbor operations to apply along one axis. Exchange needs
        ''' both operations to find a target: each takes the other's corner coordinate or its mixed
        ''' solution. Unseen registry keys are taken immediately in the order Exchange, Solo1,
        ''' Solo2. Otherwise, seen keys are reused in that order while their Count is below 4.
        ''' Example: Exchange used four times and Solo1 unseen with SoloChangeable set gives Solo1.
        ''' </summary>
        Private Function GetOperationTypeNeighborOneToOneSolutionType(ByVal linkmanager As LinkManager, ByVal operation As Operation(), ByVal index As PathType, ByVal couple1 As Couple, ByVal couple2 As Couple) As SolutionType
            Dim registerkeys() As String = OutputLinkManager.OperationRegistry.GetRegisterKeys(couple1.Path.OutputLinkManager.OccupiedValue, couple1.DualPath.OutputLinkManager.OccupiedValue, OperationType.NeighborOneToOne, index, {couple1.Point, couple2.Point})
            Dim registry(2) As OutputLinkManager.OperationRegistry
            Dim distances(1) As Integer
            Dim exchangeRate As Integer = 0
            If index = PathType.Horizontal Then
                ' GetOperation swapped the corner points, so these are each operation's target:
                ' the other segment's corner X, or Y for vertical moves.
                distances = {operation(0).Point(1).X, operation(1).Point(1).X}
            Else
                distances = {operation(0).Point(1).Y, operation(1).Point(1).Y}
            End If

            ' A total of more than 3 corner degrees rules out any exchange, leaving only solo
            ' moves.
            If (operation(0).CornerDegrees + operation(1).CornerDegrees) <= 3 Then
                If operation(0).Exchangeable Then
                    operation(0).Solution = distances(0)
                    exchangeRate += 1
                ElseIf operation(0).Mixchangeable Then
                    operation(0).Solution = operation(0).MixSolution
                    exchangeRate += 1
                End If
                If operation(1).Exchangeable Then
                    operation(1).Solution = distances(1)
                    exchangeRate += 1
                ElseIf operation(1).Mixchangeable Then
                    operation(1).Solution = operation(1).MixSolution
                    exchangeRate += 1
                End If

                ' Two mixed solutions must keep the order of the corners. Example: solutions 3 and
                ' 7 give sign -1 while corners 10 and 4 give +1; the signs differ, so the exchange
                ' is dropped.
                If operation(1).Mixchangeable AndAlso operation(0).Mixchangeable AndAlso Math.Sign(operation(0).Solution - operation(1).Solution) <> Math.Sign(distances(0) - distances(1)) Then
                    exchangeRate = 0
                End If
            End If

            ' exchangeRate 2 means both operations found a target; a key seen for the first time
            ' is registered and returned straight away.
            If exchangeRate = 2 Then
                If linkmanager.Operations.ContainsKey(registerkeys(2)) Then
                    registry(2) = linkmanager.Operations.Item(registerkeys(2))
                Else
                    Return Me.RegisterSolution(linkmanager, registerkeys(2), SolutionType.Exchange)
                End If
            End If

            ' A solo choice sets the operation's Solution to its SoloSolution before returning.
            If operation(0).SoloChangeable Then
                If linkmanager.Operations.ContainsKey(registerkeys(0)) Then
                    registry(0) = linkmanager.Operations.Item(registerkeys(0))
                Else
                    operation(0).Solution = operation(0).SoloSolution
                    Return Me.RegisterSolution(linkmanager, registerkeys(0), SolutionType.Solo1)
                End If
            End If
            If operation(1).SoloChangeable Then
                If linkmanager.Operations.ContainsKey(registerkeys(1)) Then
                    registry(1) = linkmanager.Operations.Item(registerkeys(1))
                Else
                    operation(1).Solution = operation(1).SoloSolution
                    Return Me.RegisterSolution(linkmanager, registerkeys(1), SolutionType.Solo2)
                End If
            End If
            If registry(2) IsNot Nothing AndAlso registry(2).Count < 4 Then
                Return Me.RegisterSolution(linkmanager, registerkeys(2), SolutionType.Exchange)
            End If
            If registry(0) IsNot Nothing AndAlso registry(0).Count < 4 Then
                operation(0).Solution = operation(0).SoloSolution
                Return Me.RegisterSolution(linkmanager, registerkeys(0), SolutionType.Solo1)
            End If
            If registry(1) IsNot Nothing AndAlso registry(1).Count < 4 Then
                operation(1).Solution = operation(1).SoloSolution
                Return Me.RegisterSolution(linkmanager, registerkeys(1), SolutionType.Solo2)
            End If
            Return SolutionType.None
        End Function
        ''' <summary>
        ''' Moves the first horizontal segment that lies on row p1.Y, overlaps the X range of p1 and
        ''' p2, and is accepted by CanVerticallyMove; the move uses the returned offset t, and True
        ''' is returned. Otherwise the function yields False, the Boolean default.
        ''' </summary>
        Public Function MoveAwayAt(ByVal p1 As Point, ByVal p2 As Point) As Boolean
            For Each p As LinkPath In Me.Paths(PathIndex.Horizontal).Values
                If p.Index(0).Y = p1.Y AndAlso PointManager.Intersect(p1.X, p2.X, p.Index(0).X, p.Index(1).X) Then
                    Dim t As Integer
                    If p.CanVerticallyMove(t) Then
                        p.MoveVertically(t)
                        Return True
                    End If
                End If
            Next
        End Function
        ''' <summary>
        ''' Records the choice in the registry and returns it, so selectors can register and answer
        ''' in one statement.
        ''' </summary>
        Private Function RegisterSolution(ByVal linkmanager As LinkManager, ByVal registeryKey As String, ByVal solution As SolutionType) As SolutionType
            Me.RegisterOperation(linkmanager, registeryKey, solution)
            Return solution
        End Function
        ''' <summary>
        ''' Repairs two neighboring crossings by moving segments, with the arguments swapped when
        ''' needed so that couple1.Path is vertical. The two vertical segments (couple1.Path and
        ''' couple2.DualPath) are tried for a horizontal move first. If that fails, the two
        ''' horizontal ones (couple2.Path and couple1.DualPath) are tried for a vertical move, each
        ''' time asking the selector for Exchange, Solo1 or Solo2. Exchange moves both and calls
        ''' AllocateNeighbors; a solo choice returns that single move's result.
        ''' </summary>
        Private Function OperationTypeNeighborOneToOne(ByVal linkmanager As LinkManager, ByRef couple1 As Couple, ByRef couple2 As Couple) As Boolean
            If Not Me.IsMinimumConditional(couple1, couple2) Then
                Return False
            End If
            ' IsMinimumConditional guarantees the two Path types differ, so one swap makes
            ' couple1.Path vertical and the recursion ends there.
            If couple1.Path.Type = PathType.Horizontal Then
                Return Me.OperationTypeNeighborOneToOne(linkmanager, couple2, couple1)
            End If
            Dim operation() As Operation = Me.GetOperation(couple1, couple2)
            couple1.Path.CanHorizontallyMove(operation(0))
            couple2.DualPath.CanHorizontallyMove(operation(1))
            Select Case Me.GetOperationTypeNeighborOneToOneSolutionType(linkmanager, operation, PathType.Horizontal, couple1, couple2)
                Case SolutionType.Exchange
                    couple1.Path.MoveHorizontally(operation(0).Solution)
                    couple2.DualPath.MoveHorizontally(operation(1).Solution)
                    couple1.Path.AllocateNeighbors()
                    Return True
                Case SolutionType.Solo1
                    Return couple1.Path.MoveHorizontally(operation(0).Solution)
                Case SolutionType.Solo2
                    Return couple2.DualPath.MoveHorizontally(operation(1).Solution)
            End Select
            ' The same operation objects are reused for the vertical attempt: operation(0) now
            ' describes couple2.Path and operation(1) couple1.DualPath, which is why Solo1 moves
            ' couple2.Path below.
            couple1.DualPath.CanVerticallyMove(operation(1))
            couple2.Path.CanVerticallyMove(operation(0))
            Select Case Me.GetOperationTypeNeighborOneToOneSolutionType(linkmanager, operation, PathType.Vertical, couple1, couple2)
                Case SolutionType.Exchange
                    couple1.DualPath.MoveVertically(operation(1).Solution)
                    couple2.Path.MoveVertically(operation(0).Solution)
                    couple1.DualPath.AllocateNeighbors()
                    Return True
                Case SolutionType.Solo1
                    Return couple2.Path.MoveVertically(operation(0).Solution)
                Case SolutionType.Solo2
                    Return couple1.DualPath.MoveVertically(operation(1).Solution)
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Get-or-create for the registry entry under registeryKey. The count is raised and the
        ''' solution overwritten on every call, so the entry reflects the latest choice.
        ''' </summary>
        Private Function RegisterOperation(ByVal linkmanager As LinkManager, ByVal registeryKey As String, ByVal solution As SolutionType) As OperationRegistry
            Dim res As OperationRegistry
            If Not linkmanager.Operations.ContainsKey(registeryKey) Then
                res = New OperationRegistry(registeryKey)
                linkmanager.Operations.Add(registeryKey, res)
            Else
                res = linkmanager.Operations.Item(registeryKey)
            End If
            res.Count += 1
            res.Solution = solution
            Return res
        End Function

        ''' <summary>
        ''' A general repair is only allowed when each pair of matching segments lies on one
        ''' unbranched chain with no other crossings in between (see IsPathUnique).
        ''' </summary>
        Private Function GeneralOneToOneOperable(ByRef couple1 As Couple, ByRef couple2 As Couple) As Boolean
            Return Me.IsPathUnique(couple1.Path, couple2.Path) AndAlso Me.IsPathUnique(couple1.DualPath, couple2.DualPath)
        End Function
        ''' <summary>
        ''' Walks from the deeper segment up to the shallower one. Every parent on the way must have
        ''' exactly one child, and every parent except the shallower segment itself must have no
        ''' crossing points. The loop stops only on reaching item2, so the shallower segment must be
        ''' an ancestor of the deeper one. Example: levels 5 and 2 check child counts at levels 4, 3
        ''' and 2, and crossings at levels 4 and 3.
        ''' </summary>
        Private Function IsPathUnique(ByVal path1 As LinkPath, ByVal path2 As LinkPath) As Boolean
            Dim item1 As LinkPath = path1
            Dim item2 As LinkPath = path2
            If path1.Level < path2.Level Then
                item1 = path2
                item2 = path1
            End If
            Do Until item1 Is item2
                If item1.Parent.NumberOfChildren <> 1 Then
                    Return False
                End If
                If item1.Parent IsNot item2 AndAlso item1.Parent.CrossingPoints.Count > 0 Then
                    Return False
                End If
                item1 = item1.Parent
            Loop
            Return True
        End Function
        ''' <summary>
        ''' For each couple, IsPathOperable is tried on its Path first and then on its DualPath, and
        ''' Index records which side passed. Both couples need an operable side; otherwise nothing
        ''' is changed and False is returned.
        ''' </summary>
        Private Function OperationTypeGeneralOneToOne(ByRef couple1 As Couple, ByRef couple2 As Couple) As Boolean
            If Not Me.GeneralOneToOneOperable(couple1, couple2) Then
                Return False
            End If
            Dim operations() As Operation = Me.GetGeneralOneToOneOperation(couple1, couple2)
            If Me.IsPathOperable(couple1.Path, couple1.DualPath, operations(0)) Then
                operations(0).Index = OperationOrder.Path
                If Me.IsPathOperable(couple2.Path, couple2.DualPath, operations(1)) Then
                    operations(1).Index = OperationOrder.Path
                ElseIf Me.IsPathOperable(couple2.DualPath, couple2.Path, operations(1)) Then
                    operations(1).Index = OperationOrder.DualPath
                Else
                    Return False
                End If
            ElseIf Me.IsPathOperable(couple1.DualPath, couple1.Path, operations(0)) Then
                operations(0).Index = OperationOrder.DualPath
                If Me.IsPathOperable(couple2.Path, couple2.DualPath, operations(1)) Then
                    operations(1).Index = OperationOrder.Path
                ElseIf Me.IsPathOperable(couple2.DualPath, couple2.Path, operations(1)) Then
                    operations(1).Index = OperationOrder.DualPath
                Else
                    Return False
                End If
            Else
                Return False
            End If
            Me.ExecuteGeneralOneToOne(couple1, couple2, operations)
            Return True
        End Function
        ''' <summary>
        ''' Splits each of the four segments at its couple's crossing point: a new piece from the
        ''' old start to the crossing is put above the segment, which then starts at the crossing.
        ''' For each pair, the deeper segment supplies Terminus or ExtremeChild, and the couple
        ''' field is redirected to the upper piece where needed. The stretches between the two
        ''' crossings are unregistered in both trees. Each manager's InsertPaths then receives the
        ''' other manager's split segments together with its own terminus and extreme child.
        ''' </summary>
        Private Sub ExecuteGeneralOneToOne(ByVal couple1 As Couple, ByVal couple2 As Couple, ByVal operation() As Operation)
            Dim newPath As New LinkPath(Me, couple1.Path.GetStartIndexByDirection, couple1.Point, False, couple1.Path.Direction)
            newPath.Level = couple1.Path.Level
            couple1.Path.SetPoints(couple1.Point, couple1.Path.GetEndIndexByDirection, False)
            newPath.Register(couple1.Path.Parent)
            couple1.Path.Register(newPath)
            If couple1.Path.Level > couple2.Path.Level Then
                operation(0).Terminus = couple1.Path
                ' The couple now refers to the new upper piece, so later steps see the segment
                ' that ends at the crossing.
                couple1.Path = newPath
            Else
                operation(0).Terminus = newPath
            End If

            newPath = New LinkPath(Me, couple2.Path.GetStartIndexByDirection, couple2.Point, False, couple2.Path.Direction)
            newPath.Level = couple2.Path.Level
            couple2.Path.SetPoints(couple2.Point, couple2.Path.GetEndIndexByDirection, False)
            newPath.Register(couple2.Path.Parent)
            couple2.Path.Register(newPath)
            If couple1.Path.Level < couple2.Path.Level Then
                operation(0).ExtremeChild = couple2.Path
                couple2.Path = newPath
            Else
                operation(0).ExtremeChild = newPath
            End If


            ' The dual segments belong to the other manager, so their new pieces are created in
            ' that manager.
            newPath = New LinkPath(couple1.DualPath.OutputLinkManager, couple1.DualPath.GetStartIndexByDirection, couple1.Point, False, couple1.DualPath.Direction)
            newPath.Level = couple1.DualPath.Level
            couple1.DualPath.SetPoints(couple1.Point, couple1.DualPath.GetEndIndexByDirection, False)
            newPath.Register(couple1.DualPath.Parent)
            couple1.DualPath.Register(newPath)
            If couple1.DualPath.Level > couple2.DualPath.Level Then
                operation(1).Terminus = couple1.DualPath
                couple1.DualPath = newPath
            Else
                operation(1).Terminus = newPath
            End If

            newPath = New LinkPath(couple1.DualPath.OutputLinkManager, couple2.DualPath.GetStartIndexByDirection, couple2.Point, False, couple2.DualPath.Direction)
            newPath.Level = couple2.DualPath.Level
            couple2.DualPath.SetPoints(couple2.Point, couple2.DualPath.GetEndIndexByDirection, False)
            newPath.Register(couple2.DualPath.Parent)
            couple2.DualPath.Register(newPath)
            If couple1.DualPath.Level < couple2.DualPath.Level Then
                operation(1).ExtremeChild = couple2.DualPath
                couple2.DualPath = newPath
            Else
                operation(1).ExtremeChild = newPath
            End If

            ' Unregistering first clears the stretch between the crossings in both trees before
            ' either tree is reconnected.
            Me.UnregisterPaths(operation(1).Terminus, operation(1).ExtremeChild)
            Me.UnregisterPaths(operation(0).Terminus, operation(0).ExtremeChild)
            couple1.DualPath.OutputLinkManager.InsertPaths(couple1.Path, couple2.Path, operation(1).Terminus, operation(1).ExtremeChild, operation(0).Index = OperationOrder.DualPath, operation(1).Index = OperationOrder.DualPath)
            Me.InsertPaths(couple1.DualPath, couple2.DualPath, operation(0).Terminus, operation(0).ExtremeChild, operation(0).Index = OperationOrder.Path, operation(1).Index = OperationOrder.Path)
        End Sub
        Private Sub InsertNeighborPaths(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByVal terminus1 As LinkPath, ByVal terminus2 As LinkPath)
            Dim exchange1 As Point = Me.GetExchangePoint(path1, terminus1)
            Dim exchange2 As Point = Me.GetExchangePoint(path2, terminus2)
            If path1.Contains(exchange2) Then
                If path2.Contains(exchange1) Then
                    Me.NeighborPathsCaseI(path1, path2, terminus1, terminus2)
                Else
                    Me.NeighborPathsCaseII(path1, path2, terminus1, terminus2, exchange1, exchange2)
                End If
            ElseIf path2.Contains(exchange1) Then
                Me.NeighborPathsCaseII(path2, path1, terminus2, terminus1, exchange2, exchange1)
            Else
                Me.NeighborPathsCaseIII(path1, path2, terminus1, terminus2, exchange1, exchange2)
            End If
        End Sub
        ''' <summary>
        ''' Links the terminus pair with an L-shaped two-segment route, from extremeChild's start to
        ''' the corner level with terminus's end and on to that end. Example: a horizontal
        ''' extremeChild starting at (2,3) and a terminus ending at (7,9) give the corner (2,9). The
        ''' roles swap when path2 hangs from path1.
        ''' </summary>
        Private Sub NeighborPathsCaseI(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByVal terminus1 As LinkPath, ByVal terminus2 As LinkPath)
            Dim terminus As LinkPath = terminus1
            Dim extremeChild As LinkPath = terminus2
            Dim parent As LinkPath = path1
            If path2.Parent Is parent Then
                terminus = terminus2
                extremeChild = terminus1
                parent = path2
            End If
            Dim origin As Point = extremeChild.GetStartIndexByDirection
            Dim destination As Point = terminus.GetEndIndexByDirection
            Dim between As Point
            If extremeChild.Type = PathType.Horizontal Then
                between = New Point(origin.X, destination.Y)
            Else
                between = New Point(destination.X, origin.Y)
            End If
            Me.AddSeries({origin, between, destination}, extremeChild, terminus)
        End Sub
        ''' <summary>
        ''' Builds the route between the two termini through the exchange points p1 and p2. The
        ''' preferred corner takes X from p1 and Y from p2 (swapped for a vertical terminus1). If
        ''' the stretch from that corner back toward p1 is not free, the other corner is used with a
        ''' five-point route through p1 and p2. The series is built from the terminus that is
        ''' path1's parent down to the other one.
        ''' </summary>
        Private Sub NeighborPathsCaseII(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByVal terminus1 As LinkPath, ByVal terminus2 As LinkPath, ByVal p1 As Point, ByVal p2 As Point)
            Dim mustAllocateNeighbor As Boolean = True
            Dim origin As Point = terminus1.GetStartIndexByDirection
            Dim destination As Point = terminus2.GetEndIndexByDirection
            Dim between As Point
            If terminus1.Type = PathType.Horizontal Then
                between = New Point(p1.X, p2.Y)
                origin.X = p1.X
                destination.Y = p2.Y
                ' Checks the column at the corner from the corner to one cell short of p1; for
                ' example, corner (4,9) and p1 (4,3) check Y from 9 down to 4.
                If Not Me.Fields.IsVerticalAvailable(between.X, between.Y, p1.Y + IIf(between.Y <= p1.Y, -1, 1)) Then
                    between = New Point(p2.X, p1.Y)
                    mustAllocateNeighbor = False
                End If
            Else
                between = New Point(p2.X, p1.Y)
                origin.Y = p1.Y
                destination.X = p2.X
                If Not Me.Fields.IsHorizontalAvailable(between.Y, between.X, p1.X + IIf(between.X <= p1.X, -1, 1)) Then
                    between = New Point(p1.X, p2.Y)
                    mustAllocateNeighbor = False
                End If
            End If
            If mustAllocateNeighbor Then
                If path1.Parent Is terminus1 Then
                    Me.AddSeries({origin, between, destination}, terminus1, terminus2)
                Else
                    Me.AddSeries({destination, between, origin}, terminus2, terminus1)
                End If
            Else
                If path1.Parent Is terminus1 Then
                    Me.AddSeries({origin, p1, between, p2, destination}, terminus1, terminus2)
                Else
                    Me.AddSeries({destination, p2, between, p1, origin}, terminus2, terminus1)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Turns a point list into a chain of consecutive segments and splices it in place of
        ''' child. Each segment is registered under the previous one and the first under parent's
        ''' parent. The last takes over child's children, child is removed, and Allocate and Extract
        ''' are applied at the joins. At least two points are needed; three points give two
        ''' segments.
        ''' </summary>
        Private Sub AddSeries(ByVal ps() As Point, ByVal parent As LinkPath, ByVal child As LinkPath)
            Dim newPaths(ps.Length - 2) As LinkPath
            Dim p1 As Point = ps(0)
            For i As Integer = 1 To ps.Length - 1
                Dim p2 As Point = ps(i)
                newPaths(i - 1) = New LinkPath(Me, p1, p2, False)
                p1 = p2
            Next
            Dim firstPath As LinkPath = newPaths(0)
            Dim lastPath As LinkPath = newPaths(0)
            For i As Integer = 1 To newPaths.Length - 1
                Dim newPath As LinkPath = newPaths(i)
                newPath.Register(firstPath)
                firstPath = newPath
            Next
            firstPath = newPaths(0)
            lastPath = newPaths(newPaths.Length - 1)
            firstPath.Register(parent.Parent)
            lastPath.Inherit(child)
            child.Remove()
            lastPath.Allocate(firstPath)
            lastPath.Extract()
            firstPath.Parent.Extract()
        End Sub
        ''' <summary>
        ''' Like case I, but the L-route is used only when the row at the corner's Y between pt1.X
        ''' and pt2.X and the column at its X between pt1.Y and pt2.Y are both free. Otherwise the
        ''' route runs from the origin through pt2, the end of extrem and pt1 to the destination.
        ''' All roles swap when path2 hangs from path1.
        ''' </summary>
        Private Sub NeighborPathsCaseIII(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByVal terminus1 As LinkPath, ByVal terminus2 As LinkPath, ByVal p1 As Point, ByVal p2 As Point)
            Dim terminus As LinkPath = terminus1
            Dim extremeChild As LinkPath = terminus2
            Dim parent As LinkPath = path1
            Dim extrem As LinkPath = path2
            Dim pt1 As Point = p1
            Dim pt2 As Point = p2

            If extrem.Parent Is parent Then
                terminus = terminus2
                extremeChild = terminus1
                parent = path2
                extrem = path1
                pt1 = p2
                pt2 = p1
            End If
            Dim origin As Point = extremeChild.GetStartIndexByDirection
            Dim destination As Point = terminus.GetEndIndexByDirection
            Dim between As Point
            If extremeChild.Type = PathType.Horizontal Then
                between = New Point(origin.X, destination.Y)
            Else
                between = New Point(destination.X, origin.Y)
            End If
            If Me.Fields.IsHorizontalAvailable(between.Y, pt1.X, pt2.X) AndAlso Me.Fields.IsVerticalAvailable(between.X, pt1.Y, pt2.Y) Then
                Me.AddSeries({origin, between, destination}, extremeChild, terminus)
            Else
                between = extrem.GetEndIndexByDirection
                Me.AddSeries({origin, pt2, between, pt1, destination}, extremeChild, terminus)
            End If

        End Sub
        ''' <summary>
        ''' Reconnects the deeper terminus below the shallower terminus's parent, going one level
        ''' higher when that shallower side was operated and its parent is not Root. When the deeper
        ''' side was operated, its first existing child takes its place. MakeChange is applied to
        ''' each operated side before Allocate joins terminus to parent.
        ''' </summary>
        Private Sub InsertGeneralPaths(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByVal terminus1 As LinkPath, ByVal terminus2 As LinkPath, ByVal isOperating1 As Boolean, ByVal isOperating2 As Boolean)
            Dim terminus As LinkPath
            Dim parent As LinkPath
            If terminus1.Level < terminus2.Level Then
                terminus = terminus2
                parent = terminus1.Parent
                If isOperating1 AndAlso parent IsNot Me.Root Then
                    parent = parent.Parent
                End If
                If isOperating2 Then
                    For Each child As LinkPath In terminus2.Children
                        If child IsNot Nothing Then
                            terminus = child
                            Exit For
                        End If
                    Next
                End If
            Else
                terminus = terminus1
                parent = terminus2.Parent
                If isOperating2 AndAlso parent IsNot Me.Root Then
                    parent = parent.Parent
                End If
                If isOperating1 Then
                    For Each child As LinkPath In terminus1.Children
                        If child IsNot Nothing Then
                            terminus = child
                            Exit For
                        End If
                    Next
                End If
            End If
            If isOperating1 Then
                Me.MakeChange(path1, terminus1)
            End If
            If isOperating2 Then
                Me.MakeChange(path2, terminus2)
            End If
            terminus.Allocate(parent)
        End Sub
        ''' <summary>
        ''' Entry point called by ExecuteGeneralOneToOne on each manager. Integration reattaches the
        ''' exchanged segments first. Neighbor paths operated on both sides then use the neighbor
        ''' routines, and every other combination uses the general one.
        ''' </summary>
        Public Sub InsertPaths(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByVal terminus1 As LinkPath, ByVal terminus2 As LinkPath, ByVal isOperating1 As Boolean, ByVal isOperating2 As Boolean)
            Me.Integration(path1, path2, terminus1, terminus2)
            If path1.IsNeighbor(path2) AndAlso isOperating1 AndAlso isOperating2 Then
                Me.InsertNeighborPaths(path1, path2, terminus1, terminus2)
            Else
                Me.InsertGeneralPaths(path1, path2, terminus1, terminus2, isOperating1, isOperating2)
            End If
        End Sub
        Private Function GetValidParent(ByVal path As LinkPath) As LinkPath
            Dim tmp As LinkPath = path
            Do While tmp.Registered
                Return tmp
            Loop
            Return path
        End Function
        ''' <summary>
        ''' Replaces pathA by a new segment from newparent's end to pathA's end that inherits
        ''' pathA's children. The value returned is the result of Extract on that new segment.
        ''' </summary>
        Private Function ChangeTypeN(ByVal pathA As LinkPath, ByVal pathB As LinkPath, ByVal newparent As LinkPath) As LinkPath
            Dim result As New LinkPath(Me, newparent.GetEndIndexByDirection, pathA.GetEndIndexByDirection, False)
            result.Register(newparent)
            result.Inherit(pathA)
            pathA.Remove()
            Return result.Extract()
        End Function
        ''' <summary>
        ''' Returns the point where the two lines meet. The arguments are ordered by the parent test
        ''' below. When child is horizontal, the point takes the X of child's start and the Y of
        ''' parent's end, and the other way round otherwise. Example: a horizontal child starting at
        ''' (4,1) and a parent ending at (9,6) give (4,6).
        ''' </summary>
        Private Function GetExchangePoint(ByVal path1 As LinkPath, ByVal path2 As LinkPath) As Point
            Dim parent As LinkPath = path1
            Dim child As LinkPath = path2

            If parent Is child.Parent Then
                parent = path2
                child = path1
            End If
            If child.Type = PathType.Horizontal Then
                Return New Point(child.GetStartIndexByDirection.X, parent.GetEndIndexByDirection.Y)
            End If
            Return New Point(parent.GetEndIndexByDirection.X, child.GetStartIndexByDirection.Y)
        End Function
        ''' <summary>
        ''' Rebuilds the corner between the two segments at the point GetExchangePoint would return.
        ''' If child's parent runs opposite to parent, that parent is cut at the corner, or skipped
        ''' at equal length, and parent is replaced under it by ChangeTypeN. If child's parent
        ''' already has a child in parent's direction, that child is cut at the corner and used
        ''' instead. If parent has a child opposite to child, a new piece from child's start to the
        ''' corner takes over a split part of it. Otherwise a new piece from child's start to the
        ''' corner is created.
        ''' </summary>
        Private Function MakeChange(ByVal path1 As LinkPath, ByVal path2 As LinkPath) As LinkPath
            Dim parent As LinkPath = path1
            Dim child As LinkPath = path2
            If parent Is child.Parent Then
                parent = path2
                child = path1
            End If
            Dim between As Point
            If child.Type = PathType.Horizontal Then
                between = New Point(child.GetStartIndexByDirection.X, parent.GetEndIndexByDirection.Y)
            Else
                between = New Point(parent.GetEndIndexByDirection.X, child.GetStartIndexByDirection.Y)
            End If
            Dim parentPath As LinkPath
            Dim newparent As LinkPath
            If child.Parent.Direction = parent.GetDualDirection Then
                parentPath = child.Parent
                ' At equal length the parent piece adds nothing: it is freed when this is its only
                ' child, and the join moves one level up.
                If parentPath.Length = parent.Length Then
                    If parentPath.NumberOfChildren = 1 Then
                        parentPath.Free()
                    End If
                    parentPath = parentPath.Parent
                Else
                    Dim oldparent As LinkPath = parentPath
                    parentPath = parentPath.Insert(New LinkPath(Me, parentPath.GetStartIndexByDirection, between, False), parentPath.Direction)
                    oldparent.Free()
                End If
                Return Me.ChangeTypeN(parent, child, parentPath)
            ElseIf child.Parent.HasChild(parent.Direction) Then
                newparent = child.Parent.Item(parent.Direction)
                If newparent.Length <> parent.Length Then
                    newparent = newparent.Insert(New LinkPath(Me, newparent.GetStartIndexByDirection, between, False), newparent.Direction)
                End If
                Return Me.ChangeTypeN(parent, child, newparent)
            ElseIf parent.HasChild(child.GetDualDirection) Then
                Dim desc As LinkPath = parent.Item(child.GetDualDirection)
                newparent = New LinkPath(Me, child.GetStartIndexByDirection, between, False)
                newparent.Register(child.Parent)
                Dim branch As LinkPath = desc.Insert(New LinkPath(Me, parent.GetEndIndexByDirection, between, False), desc.Direction)
                newparent.Inherit(branch)
                branch.Free()
                branch.Remove()
                Return newparent
            End If
            newparent = New LinkPath(Me, child.GetStartIndexByDirection, between, False)
            newparent.Register(child.Parent)
            Dim result As LinkPath = Me.ChangeTypeN(parent, child, newparent)
            newparent.Parent.Extract()
            Return result
        End Function
        ''' <summary>
        ''' Delegates to the segment, passing this manager as the tree it is removed from.
        ''' </summary>
        Public Sub Remove(ByVal path As LinkPath)
            path.RemoveFromTree(Me)
        End Sub
        ''' <summary>
        ''' Reattaches the exchanged segments. switched is True when the two termini and the two
        ''' paths are ordered by level in opposite ways. For example, termini at levels 3 and 5
        ''' (difference -2) and paths at levels 6 and 4 (difference 2) give -4 &lt; 0. In that case
        ''' SupperSwitch is used; otherwise Integration is used and the children are cleared. The
        ''' deeper path becomes child1, and the two pairs are then chained according to the
        ''' termini's levels, after clearing children.
        ''' </summary>
        Private Sub Integration(ByVal path1 As LinkPath, ByVal path2 As LinkPath, ByVal terminus1 As LinkPath, ByVal terminus2 As LinkPath)
            Dim terminus As LinkPath = terminus1
            Dim extremeChild As LinkPath = terminus2
            Dim child1 As LinkPath = path1
            Dim child2 As LinkPath = path2
            Dim switched As Boolean = (terminus1.Level - terminus2.Level) * (path1.Level - path2.Level) < 0
            If child1.Level < child2.Level Then
                child1 = path2
                child2 = path1
                terminus = terminus2
                extremeChild = terminus1
            End If
            If switched Then
                child1.SupperSwitch(child2, Me)
            Else
                child1.Integration(child2, Me)
                child1.ClearChilden()
            End If
            If terminus.Level < extremeChild.Level Then
                child2.ClearChilden()
                terminus.ClearChilden()
                child1.Register(terminus)
                extremeChild.Register(child2)
            Else
                extremeChild.ClearChilden()
                child1.ClearChilden()
                child2.Register(extremeChild)
                terminus.Register(child1)
            End If
        End Sub
        ''' <summary>
        ''' Calls Unregister on the deeper segment, with the shallower one as argument; at equal
        ''' levels path1 is the one called.
        ''' </summary>
        Private Sub UnregisterPaths(ByVal path1 As LinkPath, ByVal path2 As LinkPath)
            If path1.Level < path2.Level Then
                path2.Unregister(path1)
            Else
                path1.Unregister(path2)
            End If
        End Sub
        ''' <summary>
        ''' Collects the index points along the chain between two segments on one branch: the deeper
        ''' one's end, the start of each segment while climbing, and the shallower one's start.
        ''' Example: A with parent B gives A end, A start, B start. The list is reversed when path1
        ''' is the shallower one, so it always runs from path1 toward path2. The shallower segment
        ''' must be an ancestor of the deeper one.
        ''' </summary>
        Private Function GetPaths(ByVal path1 As LinkPath, ByVal path2 As LinkPath) As Point()
            Dim items As New List(Of Point)
            Dim p1 As LinkPath = path1
            Dim p2 As LinkPath = path2
            If path1.Level < path2.Level Then
                p1 = path2
                p2 = path1
            End If
            items.Add(p1.GetEndIndexByDirection)
            Do Until p1 Is p2
                items.Add(p1.GetStartIndexByDirection)
                p1 = p1.Parent
            Loop
            items.Add(p2.GetStartIndexByDirection)
            If path1.Level < path2.Level Then
                Dim its() As Point = items.ToArray
                Array.Reverse(its)
                Return its
            Else
                Return items.ToArray
            End If
        End Function

        ''' <summary>
        ''' Dispatches by orientation: the operation direction matching the segment is passed as its
        ''' own index and the other as the reference index. Diagonal and other types are never
        ''' operable.
        ''' </summary>
        Private Function IsPathOperable(ByVal path As LinkPath, ByVal reference As LinkPath, ByVal operation As Operation) As Boolean
            Select Case path.Type
                Case PathType.Horizontal
                    Return Me.IsPathOperable(path, reference, operation.DirectionHorizontal, operation.DirectionVertical)
                Case PathType.Vertical
                    Return Me.IsPathOperable(path, reference, operation.DirectionVertical, operation.DirectionHorizontal)
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Checks whether a vertical segment and its reference can be moved to exchange positions.
        ''' Points 1 and 3 come from the reference side and points 0 and 2 from the path side,
        ''' depending on whether each segment runs in the operation's directions. When an exchange
        ''' point equals its base point, the connecting leg must be free in Fields. Otherwise the
        ''' existing neighbor must reach at least as far as the leg would.
        ''' </summary>
        Private Function IsVerticalPathOperable(ByVal path As LinkPath, ByVal reference As LinkPath, ByVal operation As Operation) As Boolean
            Dim tps(3) As Point 'The points include:
            '     0 = Start point of the path
            '     1 = End point of the reference path
            '     2 = The Exchange point of the path
            '     3 = The Exchange point of the reference path
            If operation.DirectionHorizontal = reference.Direction Then
                tps(1) = reference.GetEndIndexByDirection
                tps(3) = tps(1)
                If reference.HasChild(reference.Direction) Then
                    Return False
                ElseIf reference.HasChild(LinkPath.GetDualDirection(operation.DirectionVertical)) Then
                    tps(3) = reference.Item(LinkPath.GetDualDirection(operation.DirectionVertical)).GetEndIndexByDirection
                End If
            Else
                tps(1) = reference.GetStartIndexByDirection
                tps(3) = tps(1)
                If reference.Parent.Type <> PathType.Vertical Then
                    Return False
                ElseIf reference.Parent.Direction = operation.DirectionVertical Then
                    tps(3) = reference.Parent.GetStartIndexByDirection
                End If
            End If
            If operation.DirectionVertical = path.Direction Then
                If path.Parent Is Me.Root Then
                    Return False
                End If
                tps(0) = path.GetStartIndexByDirection
                tps(2) = tps(0)
                If path.Parent.Direction = LinkPath.GetDualDirection(operation.DirectionHorizontal) Then
                    tps(2) = path.Parent.GetStartIndexByDirection
                ElseIf path.Parent.HasChild(operation.DirectionHorizontal) Then
                    tps(2) = path.Parent.Item(operation.DirectionHorizontal).GetEndIndexByDirection
                End If
            Else
                If Not (path.HasChild(Sides.Top) AndAlso path.HasChild(Sides.Bottom)) Then
                    Return False
                End If
                tps(0) = path.GetEndIndexByDirection
                tps(2) = tps(0)
                If path.HasChild(operation.DirectionHorizontal) Then
                    tps(2) = path.Item(operation.DirectionHorizontal).GetEndIndexByDirection
                End If
            End If
            Dim isPath As Boolean = True
            If tps(0).Equals(tps(2)) Then
                isPath = isPath And Me.Fields.IsHorizontalAvailable(tps(0).Y, tps(0).X + IIf(tps(0).X <= tps(1).X, 1, -1), tps(1).X)
            Else
                ' A neighbor that stops short of the needed leg rejects the move; for example, a
                ' neighbor reaching 2 cells where the leg needs 3 returns False.
                If Math.Abs(tps(2).X - tps(0).X) < Math.Abs(tps(0).X - tps(1).X) Then
                    Return False
                End If
            End If
            If Not isPath Then
                Return False
            End If
            If tps(1).Equals(tps(3)) Then
                isPath = isPath And Me.Fields.IsVerticalAvailable(tps(1).X, tps(0).Y, tps(1).Y + IIf(tps(0).Y <= tps(1).Y, -1, 1))
            Else
                If Math.Abs(tps(1).Y - tps(3).Y) < Math.Abs(tps(0).Y - tps(1).Y) Then
                    Return False
                End If
            End If
            Return isPath
        End Function
        ''' <summary>
        ''' Checks whether path can be moved so that it joins reference at the corner tps(2), the
        ''' point on reference's line level with path's relevant end. tps(0) is path's start when
        ''' path runs in indexPath and its end otherwise; tps(1) is reference's end when reference
        ''' runs in indexReference and its start otherwise. Neighboring segments set flags that
        ''' shorten or skip the two Fields checks: one for the leg from tps(0) to the corner and one
        ''' for the leg from tps(1) to the corner.
        ''' </summary>
        Private Function IsPathOperable(ByVal path As LinkPath, ByVal reference As LinkPath, ByVal indexPath As Sides, ByVal indexReference As Sides) As Boolean
            Dim pHorizontal As Boolean = False
            Dim pCouple As Boolean = False
            Dim p1Exceptional As Boolean = False
            Dim p2Exceptional As Boolean = False
            Dim isNotNeighbor As Boolean = False
            Dim tps(2) As Point
            Dim distances(1) As Integer
            If path.Direction = indexPath Then
                tps(0) = path.GetStartIndexByDirection
            Else
                tps(0) = path.GetEndIndexByDirection
            End If
            If reference.Direction = indexReference Then
                tps(1) = reference.GetEndIndexByDirection
            Else
                tps(1) = reference.GetStartIndexByDirection
            End If
            ' Example: a horizontal path with tps(0) (4,2) and tps(1) (9,7) gives the corner
            ' (4,7), distances(0) = 5 along the reference, and distances(1) = 5 for the connecting
            ' leg.
            If path.Type = PathType.Horizontal Then
                tps(2) = New Point(tps(0).X, tps(1).Y)
            Else
                tps(2) = New Point(tps(1).X, tps(0).Y)
            End If
            distances(0) = Math.Abs(tps(1).X - tps(2).X) + Math.Abs(tps(1).Y - tps(2).Y)
            distances(1) = Math.Abs(tps(0).X - tps(2).X) + Math.Abs(tps(0).Y - tps(2).Y)
            If path.Direction = indexPath Then
                If path.Parent Is Me.Root Then
                    Return False
                End If
                ' Here the parent turns toward the reference and lies along the connecting leg. A
                ' parent shorter than the leg rejects the move. At equal length the grandparent
                ' arrangement is checked, and pCouple marks that the corner cell is taken.
                ' pHorizontal means the leg is not checked in Fields.
                If path.Parent.Direction = LinkPath.GetDualDirection(indexReference) Then
                    Select Case path.Parent.Length
                        Case Is < distances(1)
                            Return False
                        Case distances(1)
                            Select Case path.Parent.Parent.Direction
                                Case path.GetDualDirection
                                    Return False
                                Case path.Direction
                                    If path.Parent.Parent.HasChild(path.Direction) Then
                                        Return False
                                    End If
                                    pCouple = True
                                Case Else
                                    If path.Parent.Parent.HasChild(path.Direction) Then
                                        Return False
                                    End If
                                    pCouple = path.Parent.Parent.NumberOfChildren > 1
                            End Select
                    End Select
                    pHorizontal = True
                ElseIf path.Parent.HasChild(indexReference) Then
                    Dim r As LinkPath = path.Parent.Item(indexReference)
                    Select Case r.Length
                        Case Is < distances(1)
                            Return False
                        Case distances(1)
                            If r.HasChild(path.Direction) Then
                                Return False
                            End If
                            pCouple = r.HasChild(path.GetDualDirection)
                    End Select
                    pHorizontal = True
                Else
                    ' isNotNeighbor means the leg's start cell is already used, either by a
                    ' perpendicular parent or by a sibling opposite to the reference direction, so
                    ' the Fields check starts one cell further.
                    isNotNeighbor = path.Parent.Type <> path.Type OrElse path.Parent.HasChild(LinkPath.GetDualDirection(indexReference))
                End If
            Else
                If Not path.HasChild() Then
                    Return False
                End If
                If path.HasChild(indexReference) Then
                    Dim r As LinkPath = path.Item(indexReference)
                    Select Case r.Length
                        Case Is < distances(1)
                            Return False
                        Case distances(1)
                            If r.HasChild(indexPath) Then
                                Return False
                            End If
                    End Select
                    pHorizontal = True
                Else
                    isNotNeighbor = path.HasChild(LinkPath.GetDualDirection(indexReference))
                End If
            End If
            ' On the reference side, a neighboring child or parent lying along the reference leg
            ' must be longer than distances(0), and it then makes that leg's check unnecessary
            ' (p1Exceptional). A piece continuing in indexPath means the first cell is taken
            ' (p2Exceptional).
            If reference.Direction = indexReference Then
                If Not reference.HasChild() Then
                    Return False
                End If

                If reference.HasChild(LinkPath.GetDualDirection(indexPath)) Then
                    If pHorizontal OrElse reference.Item(LinkPath.GetDualDirection(indexPath)).Length <= distances(0) Then
                        Return False
                    End If
                    p1Exceptional = True
                Else
                    p2Exceptional = reference.HasChild(indexPath)
                End If
            Else
                Select Case reference.Parent.Direction
                    Case path.GetDualDirection
                        If pHorizontal OrElse reference.Parent.Length <= distances(0) Then
                            Return False
                        End If
                        p1Exceptional = True
                    Case path.Direction
                        If reference.Parent.HasChild(LinkPath.GetDualDirection(indexPath)) Then
                            If reference.Parent.Item(LinkPath.GetDualDirection(indexPath)).Length <= distances(0) Then
                                Return False
                            End If
                            p1Exceptional = True
                        End If
                        p2Exceptional = True
                    Case Else
                        If reference.Parent.HasChild(LinkPath.GetDualDirection(indexPath)) Then
                            If reference.Parent.Item(LinkPath.GetDualDirection(indexPath)).Length <= distances(0) Then
                                Return False
                            End If
                            p1Exceptional = True
                        End If
                        p2Exceptional = reference.Parent.HasChild(indexPath)
                End Select
            End If
            ' The Fields checks come last. The connecting leg is checked unless pHorizontal is
            ' set, trimmed at its start by isNotNeighbor and at the corner by pCouple. Then the
            ' leg from tps(1) to the corner is checked, trimmed by p2Exceptional and skipped when
            ' p1Exceptional is set.
            Dim roundDistance As Integer
            If path.Type = PathType.Horizontal Then
                If Not pHorizontal Then

                    roundDistance = IIf(tps(0).Y <= tps(2).Y, 1, -1)
                    If Not Me.Fields.IsVerticalAvailable(tps(0).X, tps(0).Y + IIf(isNotNeighbor, roundDistance, 0), tps(2).Y - IIf(pCouple, roundDistance, 0)) Then
                        Return False
                    End If
                End If
                roundDistance = IIf(tps(1).X <= tps(2).X, 1, -1)
                Return p1Exceptional OrElse Me.Fields.IsHorizontalAvailable(tps(1).Y, tps(1).X + IIf(p2Exceptional, roundDistance, 0), tps(2).X)
            Else
                If Not pHorizontal Then
                    roundDistance = IIf(tps(0).X <= tps(2).X, 1, -1)
                    If Not Me.Fields.IsHorizontalAvailable(tps(0).Y, tps(0).X + IIf(isNotNeighbor, roundDistance, 0), tps(2).X - IIf(pCouple, roundDistance, 0)) Then
                        Return False
                    End If
                End If
                roundDistance = IIf(tps(1).Y <= tps(2).Y, 1, -1)
                Return p1Exceptional OrElse Me.Fields.IsVerticalAvailable(tps(1).X, tps(1).Y + IIf(p2Exceptional, roundDistance, 0), tps(2).Y)
            End If
        End Function
        ''' <summary>
        ''' Horizontal counterpart of IsVerticalPathOperable, with the roles of X and Y and of the
        ''' two directions exchanged.
        ''' </summary>
        Private Function IsHorizontalPathOperable(ByVal path As LinkPath, ByVal reference As LinkPath, ByVal operation As Operation) As Boolean
            Dim tps(3) As Point 'The points include:
            '     0 = Start point of the path
            '     1 = End point of the reference path
            '     2 = The Exchange point of the path
            '     3 = The Exchange point of the reference path
            If operation.DirectionVertical = reference.Direction Then
                tps(1) = reference.GetEndIndexByDirection
                tps(3) = tps(1)
                If reference.HasChild(reference.Direction) Then
                    Return False
                ElseIf reference.HasChild(LinkPath.GetDualDirection(operation.DirectionHorizontal)) Then
                    tps(3) = reference.Item(LinkPath.GetDualDirection(operation.DirectionHorizontal)).GetEndIndexByDirection
                End If
            Else
                tps(1) = reference.GetStartIndexByDirection
                tps(3) = tps(1)
                If reference.Parent.Type <> PathType.Horizontal Then
                    Return False
                ElseIf reference.Parent.Direction = operation.DirectionHorizontal Then
                    tps(3) = reference.Parent.GetStartIndexByDirection
                End If
            End If
            If operation.DirectionHorizontal = path.Direction Then
                If path.Parent Is Me.Root Then
                    Return False
                End If
                tps(0) = path.GetStartIndexByDirection
                tps(2) = tps(0)
                If path.Parent.Direction = LinkPath.GetDualDirection(operation.DirectionVertical) Then
                    tps(2) = path.Parent.GetStartIndexByDirection
                ElseIf path.Parent.HasChild(operation.DirectionVertical) Then
                    tps(2) = path.Parent.Item(operation.DirectionVertical).GetEndIndexByDirection
                End If
            Else
                If Not (path.HasChild(Sides.Top) AndAlso path.HasChild(Sides.Bottom)) Then
                    Return False
                End If
                tps(0) = path.GetEndIndexByDirection
                tps(2) = tps(0)
                If path.HasChild(operation.DirectionVertical) Then
                    tps(2) = path.Item(operation.DirectionVertical).GetEndIndexByDirection
                End If
            End If
            Dim isPath As Boolean = True
            If tps(0).Equals(tps(2)) Then
                isPath = isPath And Me.Fields.IsVerticalAvailable(tps(0).X, tps(0).Y + IIf(tps(0).Y <= tps(1).Y, 1, -1), tps(1).Y)
            Else
                If Math.Abs(tps(2).Y - tps(0).Y) < Math.Abs(tps(0).Y - tps(1).Y) Then
                    Return False
                End If
            End If
            If Not isPath Then
                Return False
            End If
            If tps(1).Equals(tps(3)) Then
                isPath = isPath And Me.Fields.IsHorizontalAvailable(tps(1).Y, tps(0).X, tps(1).X + IIf(tps(0).X <= tps(1).X, -1, 1))
            Else
                If Math.Abs(tps(1).X - tps(3).X) < Math.Abs(tps(0).X - tps(1).X) Then
                    Return False
                End If
            End If
            Return isPath
        End Function
        ''' <summary>
        ''' Builds the direction-only operations for a general one-to-one repair, one per couple.
        ''' </summary>
        Private Function GetGeneralOneToOneOperation(ByVal couple1 As Couple, ByVal couple2 As Couple) As Operation()
            Return {New Operation(couple1, couple2), New Operation(couple1, couple2, True)}
        End Function
        ''' <summary>
        ''' Builds one corner operation from the two Path segments and one from the two DualPath
        ''' segments, then swaps their corner points Point(1), so each operation carries the corner
        ''' it is to move to.
        ''' </summary>
        Private Function GetOperation(ByVal couple1 As Couple, ByVal couple2 As Couple) As Operation()
            Dim res() As Operation = {New Operation(couple1.Path, couple2.Path), New Operation(couple2.DualPath, couple1.DualPath)}
            Dim p As Point = res(0).Point(1)
            res(0).Point(1) = res(1).Point(1)
            res(1).Point(1) = p
            Return res
        End Function
        ''' <summary>
        ''' Builds the main and dual operations for a Triple and swaps their point arrays: the main
        ''' operation ends up holding the endpoints of the dual operation's segment (the middle
        ''' piece's parent or the crossed path), and the dual operation those of the main path. Both
        ''' directions of the main operation are set opposite to the crossed segment that hangs from
        ''' the middle piece.
        ''' </summary>
        Private Function GetOperation(ByVal triple As Triple) As OperationTriple()
            Dim res() As OperationTriple = {New OperationTriple(triple, False), New OperationTriple(triple, True)}
            Dim ps() As Point = res(0).Point
            res(0).Point = res(1).Point
            If triple.FirstPathParentAtMiddle Then
                res(0).DirectionHorizontal = LinkPath.GetDualDirection(triple.DualPath.Direction)
                res(0).DirectionVertical = res(0).DirectionHorizontal
            Else
                res(0).DirectionHorizontal = LinkPath.GetDualDirection(triple.DualPath2.Direction)
                res(0).DirectionVertical = res(0).DirectionHorizontal
            End If
            res(1).Point = ps
            Return res
        End Function
        ''' <summary>
        ''' Chooses the repair of an N-shaped crossing pair by horizontal moves, in the same order
        ''' as the neighbor selector. Exchange applies if the main path can move horizontally, Solo1
        ''' if operation(0) reports SoloChangeable after that test, and Solo2 if the middle piece
        ''' can move inside. Unseen keys are taken at once; otherwise seen keys are reused while
        ''' their Count is below 4.
        ''' </summary>
        Private Function GetTwoInSameLineSolutionTypeHorizontal(ByVal linkmanager As LinkManager, ByVal triple As Triple, ByVal operation() As OperationTriple, ByVal path As LinkPath) As SolutionType
            Dim registerkeys() As String = OutputLinkManager.OperationRegistry.GetRegisterKeys(triple.Path.OutputLinkManager.OccupiedValue, triple.DualPath.OutputLinkManager.OccupiedValue, OperationType.TwoInSameLine, PathType.Horizontal, {triple.Point, triple.Point2})
            Dim registry(2) As OutputLinkManager.OperationRegistry

            If triple.Path.CanMoveTypeNHorizontally(operation(0)) Then
                If linkmanager.Operations.ContainsKey(registerkeys(2)) Then
                    registry(2) = linkmanager.Operations.Item(registerkeys(2))
                Else
                    Return Me.RegisterSolution(linkmanager, registerkeys(2), SolutionType.Exchange)
                End If
            End If
            If operation(0).SoloChangeable Then
                If linkmanager.Operations.ContainsKey(registerkeys(0)) Then
                    registry(0) = linkmanager.Operations.Item(registerkeys(0))
                Else
                    Return Me.RegisterSolution(linkmanager, registerkeys(0), SolutionType.Solo1)
                End If
            End If
            If path.CanMoveTypeNInside(operation(1)) Then
                If linkmanager.Operations.ContainsKey(registerkeys(1)) Then
                    registry(1) = linkmanager.Operations.Item(registerkeys(1))
                Else
                    Return Me.RegisterSolution(linkmanager, registerkeys(1), SolutionType.Solo2)
                End If
            End If
            If registry(2) IsNot Nothing AndAlso registry(2).Count < 4 Then
                Return Me.RegisterSolution(linkmanager, registerkeys(2), SolutionType.Exchange)
            End If
            If registry(0) IsNot Nothing AndAlso registry(0).Count < 4 Then
                Return Me.RegisterSolution(linkmanager, registerkeys(0), SolutionType.Solo1)
            End If
            If registry(1) IsNot Nothing AndAlso registry(1).Count < 4 Then
                Return Me.RegisterSolution(linkmanager, registerkeys(1), SolutionType.Solo2)
            End If
            Return SolutionType.None
        End Function
        ''' <summary>
        ''' Same choice, with the axis taken from the middle piece: a horizontal middle piece gives
        ''' a vertical move and a vertical one a horizontal move, while any other type gives None.
        ''' The registry key carries the axis actually used.
        ''' </summary>
        Private Function GetTwoInSameLineSolutionTypeVertical(ByVal linkmanager As LinkManager, ByVal triple As Triple, ByVal operation() As OperationTriple, ByVal path As LinkPath) As SolutionType
            Dim registerkeys() As String
            Dim registry(2) As OutputLinkManager.OperationRegistry
            Select Case path.Type
                Case PathType.Horizontal
                    registerkeys = OutputLinkManager.OperationRegistry.GetRegisterKeys(triple.Path.OutputLinkManager.OccupiedValue, triple.DualPath.OutputLinkManager.OccupiedValue, OperationType.TwoInSameLine, PathType.Vertical, {triple.Point, triple.Point2})
                    If triple.Path.CanMoveTypeNVertically(operation(0)) Then
                        If linkmanager.Operations.ContainsKey(registerkeys(2)) Then
                            registry(2) = linkmanager.Operations.Item(registerkeys(2))
                        Else
                            Return Me.RegisterSolution(linkmanager, registerkeys(2), SolutionType.Exchange)
                        End If
                    End If

                Case PathType.Vertical
                    registerkeys = OutputLinkManager.OperationRegistry.GetRegisterKeys(triple.Path.OutputLinkManager.OccupiedValue, triple.DualPath.OutputLinkManager.OccupiedValue, OperationType.TwoInSameLine, PathType.Horizontal, {triple.Point, triple.Point2})
                    If triple.Path.CanMoveTypeNHorizontally(operation(0)) Then
                        If linkmanager.Operations.ContainsKey(registerkeys(2)) Then
                            registry(2) = linkmanager.Operations.Item(registerkeys(2))
                        Else
                            Return Me.RegisterSolution(linkmanager, registerkeys(2), SolutionType.Exchange)
                        End If
                    End If
                Case Else
                    Return SolutionType.None
            End Select
            If operation(0).SoloChangeable Then
                If linkmanager.Operations.ContainsKey(registerkeys(0)) Then
                    registry(0) = linkmanager.Operations.Item(registerkeys(0))
                Else
                    Return Me.RegisterSolution(linkmanager, registerkeys(0), SolutionType.Solo1)
                End If
            End If
            If path.CanMoveTypeNInside(operation(1)) Then
                If linkmanager.Operations.ContainsKey(registerkeys(1)) Then
                    registry(1) = linkmanager.Operations.Item(registerkeys(1))
                Else
                    Return Me.RegisterSolution(linkmanager, registerkeys(1), SolutionType.Solo2)
                End If
            End If
            If registry(2) IsNot Nothing AndAlso registry(2).Count < 4 Then
                Return Me.RegisterSolution(linkmanager, registerkeys(2), SolutionType.Exchange)
            End If
            If registry(0) IsNot Nothing AndAlso registry(0).Count < 4 Then
                Return Me.RegisterSolution(linkmanager, registerkeys(0), SolutionType.Solo1)
            End If
            If registry(1) IsNot Nothing AndAlso registry(1).Count < 4 Then
                Return Me.RegisterSolution(linkmanager, registerkeys(1), SolutionType.Solo2)
            End If
            Return SolutionType.None
        End Function

        ''' <summary>
        ''' Value identifying this manager in registry keys: the port's OccupiedValue, or 1 without
        ''' a port.
        ''' </summary>
        Public Function OccupiedValue() As Integer
            If OutputPort IsNot Nothing Then
                Return OutputPort.OccupiedValue
            Else
                Return 1
            End If
        End Function
        ''' <summary>
        ''' Repairs an N-shaped crossing pair, with path being the middle piece, the parent of the
        ''' dual operation's Terminus. On Exchange, each operation's solution is the coordinate of
        ''' its first point on the moving axis. The middle piece is then moved inside, the main path
        ''' is moved, and neighbors are reallocated. Solo1 moves only the main path by its solo
        ''' solution, and Solo2 only the middle piece.
        ''' </summary>
        Private Function OperationTypeTwoInSameLine(ByVal linkmanager As LinkManager, ByVal triple As Triple) As Boolean
            Dim operation() As OperationTriple = Me.GetOperation(triple)
            Dim path As LinkPath = operation(1).Terminus.Parent
            Select Case Me.GetTwoInSameLineSolutionTypeVertical(linkmanager, triple, operation, path)
                Case SolutionType.Exchange
                    If path.Type = PathType.Horizontal Then
                        operation(0).Solution = operation(0).Point(0).Y
                        operation(1).Solution = operation(1).Point(0).Y
                        path.MoveTypeNInside(operation(1))
                        triple.Path.MoveTypeNVertically(operation(0))
                    Else
                        operation(0).Solution = operation(0).Point(0).X
                        operation(1).Solution = operation(1).Point(0).X
                        path.MoveTypeNInside(operation(1))
                        triple.Path.MoveTypeNHorizontally(operation(0))
                    End If

                    path.AllocateNeighbors()
                    Return True
                Case SolutionType.Solo2
                    operation(1).Solution = operation(1).SoloSolution
                    Return path.MoveTypeNInside(operation(1))
                Case SolutionType.Solo1
                    operation(0).Solution = operation(0).SoloSolution
                    If triple.Path.Type = PathType.Horizontal Then
                        Return triple.Path.MoveTypeNVertically(operation(0))
                    End If
                    Return triple.Path.MoveTypeNHorizontally(operation(0))
                Case Else
                    Return False
            End Select
        End Function
        ''' <summary>
        ''' Releases the route of one link through its leaf in Items, found by the first index point
        ''' of the link's input port. Returns False when there is no index path or no such leaf.
        ''' </summary>
        Public Function FreeLink(ByVal link As Link) As Boolean
            If link.InputPort.IndexPath IsNot Nothing AndAlso Me.Items.ContainsKey(link.InputPort.IndexPath(0)) Then
                Me.Items.Item(link.InputPort.IndexPath(0)).RemoveLink()
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Port location rounded to whole pixels, or Location for a manager without a port.
        ''' </summary>
        Public Function PortLocation() As Point
            If OutputPort IsNot Nothing Then
                Return Point.Round(OutputPort.PortLocation)
            Else
                Return Me.Location
            End If
        End Function
        ''' <summary>
        ''' Asks the couple's path whether a dual couple exists; the one found comes back through
        ''' dualCouple.
        ''' </summary>
        Private Function IsDualCouple(ByVal couple As Couple, ByRef dualCouple As Couple) As Boolean
            Return couple.Path.DualCoupleExists(couple, dualCouple)
        End Function
        ''' <summary>
        ''' Draws the tree for inspection: horizontal segments in black and vertical ones in red,
        ''' each as a rectangle spanning its two index points converted to drawing coordinates
        ''' through Fields.GetValuePoint.
        ''' </summary>
        Public Sub Print(ByVal g As System.Drawing.Graphics)
            For Each path As LinkPath In Me.Paths(PathIndex.Horizontal).Values
                g.DrawRectangle(Pens.Black, Rectangle.Round(PointManager.ConvertRectangleFFromLine(Me.Fields.GetValuePoint(path.Index(0)), Me.Fields.GetValuePoint(path.Index(1)))))
            Next
            For Each path As LinkPath In Me.Paths(PathIndex.Vertical).Values
                g.DrawRectangle(Pens.Red, Rectangle.Round(PointManager.ConvertRectangleFFromLine(Me.Fields.GetValuePoint(path.Index(0)), Me.Fields.GetValuePoint(path.Index(1)))))
            Next
        End Sub
        ''' <summary>
        ''' Delegates to the root; CreateTree calls it right after Clear and before the links' index
        ''' paths are read.
        ''' </summary>
        Public Sub UpdateIndexPath()
            Me.Root.UpdateIndexPath()
        End Sub
    End Class
End Namespace
