' Holds one right-angled link route: per-position arrays of value coordinates, grid indexes and
' directions, plus a path type that decides how many points the route has and how its corners are
' derived. Writing through the Point or PointIndex properties converts the coordinate with the
' manager's Fields lookups and fills the other array, so both stay in step. GetPoints,
' GetIndexPoints, GetPathLength and the log methods then read the arrays back according to the
' type. The RegionPathManager given to the constructor must be present for every point write and
' length query, and Dispose clears it along with the region and Next links.
Imports NLog

Namespace Edit.Links.Regions
Public Class RegionPath
    Implements IDisposable

    Protected Property Logger As Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Link)

    ''' <summary>
    ''' Each array gets one slot per PointPositions name, since a VB array bound is the upper index;
    ''' indexing by the enum value therefore needs its members numbered from zero without gaps.
    ''' </summary>
    Private m_Direction([Enum].GetNames(GetType(Enums.PointPositions)).Length - 1) As Enums.Sides
    ''' <summary>
    ''' Value coordinates, while m_PointIndex holds the matching grid indexes; only the Point and
    ''' PointIndex setters keep the two in step, so a direct write to either array leaves the other
    ''' stale.
    ''' </summary>
    Private m_Points([Enum].GetNames(GetType(Enums.PointPositions)).Length - 1) As Point
    Private m_PointIndex([Enum].GetNames(GetType(Enums.PointPositions)).Length - 1) As Point
    Private m_TypeIndex As Enums.RegionPathTypes

    Private m_Region As RegionRectangle
    Private m_Manager As RegionPathManager
    Private m_Next As RegionPath
    Private m_Interval As Point
    ''' <summary>
    ''' Set to True by AddSupperUTurnPath; nothing else in this class reads it.
    ''' </summary>
    Private m_IsSupperlink As Boolean = False

    Friend Property IsSupperlink As Boolean
        Get
            Return m_IsSupperlink
        End Get
        Set(ByVal value As Boolean)
            m_IsSupperlink = value
        End Set
    End Property

    Friend Property Interval As Point
        Get
            Return m_Interval
        End Get
        Set(ByVal value As Point)
            m_Interval = value
        End Set
    End Property

    ''' <summary>
    ''' Reference to a following path for chaining; this class only stores it, and Dispose clears
    ''' it.
    ''' </summary>
    Public Property [Next] As RegionPath
        Get
            Return m_Next
        End Get
        Set(ByVal value As RegionPath)
            m_Next = value
        End Set
    End Property

    ''' <summary>
    ''' Current path type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TypeIndex As Enums.RegionPathTypes
        Get
            Return m_TypeIndex
        End Get
        Set(ByVal value As Enums.RegionPathTypes)
            m_TypeIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Returns path points count
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PathSize As Integer
        Get
            ' These counts match the array lengths GetPoints and GetIndexPoints build for each
            ' type; NoPathFound and any other type give 0.
            Select Case m_TypeIndex
                Case Enums.RegionPathTypes.Turned
                    Return 3
                Case Enums.RegionPathTypes.UTurn, Enums.RegionPathTypes.VerticalWithTurn, Enums.RegionPathTypes.HorizontalWithTurn
                    Return 4
                Case Enums.RegionPathTypes.Vertical, Enums.RegionPathTypes.Horizontal
                    Return 2
                Case Enums.RegionPathTypes.ThreeTurns
                    Return 5
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Get or set value point
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property [Point](ByVal index As Enums.PointPositions) As Point
        Get
            Return m_Points(index)
        End Get
        Set(ByVal value As Point)
            ' Storing a value also recomputes its grid index, X through the width lookup and Y
            ' through the height lookup, so m_Manager must be set before any point is written.
            m_Points(index) = value
            m_PointIndex(index) = New Point(m_Manager.GlobalManager.Fields.GetIndexByValueWidth(value.X), m_Manager.GlobalManager.Fields.GetIndexByValueHeight(value.Y))
        End Set
    End Property

    ''' <summary>
    ''' Get or set index point
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PointIndex(ByVal index As Enums.PointPositions) As Point
        Get
            Return m_PointIndex(index)
        End Get
        Set(ByVal value As Point)
            ' The reverse of the Point setter: the index is stored and the value coordinate is
            ' rebuilt from it, so Point then returns whatever the Fields lookups give for that
            ' index.
            m_PointIndex(index) = value
            m_Points(index) = New Point(m_Manager.GlobalManager.Fields.GetValueByIndexWidth(value.X), m_Manager.GlobalManager.Fields.GetValueByIndexHeight(value.Y))
        End Set
    End Property

    ''' <summary>
    ''' Get or set direction
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Direction(ByVal index As Enums.PointPositions) As Enums.Sides
        Get
            Return m_Direction(index)
        End Get
        Set(ByVal value As Enums.Sides)
            ' Directions are stored as given, with no conversion and no check against the points.
            m_Direction(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Reset all fields
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Only the references are dropped; the point arrays and path type remain, but point writes
        ' and GetPathLength afterwards fail because they go through m_Manager.
        m_Region = Nothing
        m_Next = Nothing
        m_Manager = Nothing
    End Sub

    ''' <summary>
    ''' Returns length of path
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPathLength() As Integer
        ' Each corner costs the Width of the manager's TurnWeight size, added to distances taken
        ' from the value points, not the indexes.
        Dim TurnWeight As Integer = m_Manager.GlobalManager.Size(Enums.Sizes.TurnWeight).Width
        Select Case TypeIndex
            ' One corner plus the Manhattan distance: From (0,0), To (30,40) and a weight of 10
            ' give 10 + 30 + 40 = 80.
            Case Enums.RegionPathTypes.Turned, Enums.RegionPathTypes.VerticalWithTurn
                Return TurnWeight + Math.Abs(Point(Enums.PointPositions.From).X - Point(Enums.PointPositions.To).X) + Math.Abs(Point(Enums.PointPositions.From).Y - Point(Enums.PointPositions.To).Y)
            ' Both vertical legs are counted as From.Y to Turn.Y, each with a corner: From
            ' (0,100), To (60,100), Turn.Y 40 and weight 10 give 60 + 2 * (10 + 60) = 200.
            Case Enums.RegionPathTypes.UTurn
                Return Math.Abs(Point(Enums.PointPositions.From).X - Point(Enums.PointPositions.To).X) + 2 * (TurnWeight + Math.Abs(Point(Enums.PointPositions.From).Y - Point(Enums.PointPositions.Turn).Y))
            Case Enums.RegionPathTypes.Vertical
                ' Only the Y distance counts, with no corner, matching GetPoints moving To onto
                ' From's X.
                Return Math.Abs(Point(Enums.PointPositions.From).Y - Point(Enums.PointPositions.To).Y)
            Case Enums.RegionPathTypes.ThreeTurns
                ' Three corners plus the Manhattan distance; the detour below is added only when
                ' Turn.Y lies strictly outside the Y span of From and To.
                Dim result As Integer = TurnWeight * 3 + Math.Abs(Point(Enums.PointPositions.From).X - Point(Enums.PointPositions.To).X) + Math.Abs(Point(Enums.PointPositions.From).Y - Point(Enums.PointPositions.To).Y)
                ' The signs match only when Turn.Y is beyond both ends: From.Y 0, To.Y 50 and
                ' Turn.Y 80 add 2 * min(80, 30) = 60, while Turn.Y 20 gives signs +1 and -1 and
                ' adds nothing.
                If (Math.Sign(Point(Enums.PointPositions.Turn).Y - Point(Enums.PointPositions.From).Y) * Math.Sign(Point(Enums.PointPositions.Turn).Y - Point(Enums.PointPositions.To).Y)) > 0 Then
                    result += Math.Min(Math.Abs(Point(Enums.PointPositions.Turn).Y - Point(Enums.PointPositions.From).Y), Math.Abs(Point(Enums.PointPositions.Turn).Y - Point(Enums.PointPositions.To).Y)) * 2
                End If
                Return result
            ' A large fixed length, so any comparison by length puts a failed path after paths of
            ' ordinary size.
            Case Enums.RegionPathTypes.NoPathFound
                Return 50000000
            ' Horizontal, HorizontalWithTurn and any other type get the plain Manhattan distance
            ' without a turn weight.
            Case Else
                Return Math.Abs(Point(Enums.PointPositions.From).X - Point(Enums.PointPositions.To).X) + Math.Abs(Point(Enums.PointPositions.From).Y - Point(Enums.PointPositions.To).Y)
        End Select

    End Function

    ''' <summary>
    ''' Get index points 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetIndexPoints() As Point()
        ' Points run from To back to From; corners are rebuilt from the stored ends, so a type
        ' ignores whatever parts of Turn it does not use (UTurn and VerticalWithTurn read only
        ' Turn.Y).
        Select Case TypeIndex

            Case Enums.RegionPathTypes.Turned
                Dim result As Point() = New Point(2) {}
                result(0) = PointIndex(Enums.PointPositions.To)
                result(2) = PointIndex(Enums.PointPositions.From)
                result(1) = PointIndex(Enums.PointPositions.Turn)
                Return result
            Case Enums.RegionPathTypes.UTurn, Enums.RegionPathTypes.VerticalWithTurn
                Dim result As Point() = New Point(3) {}
                result(0) = PointIndex(Enums.PointPositions.To)
                result(3) = PointIndex(Enums.PointPositions.From)
                ' Both corners sit on the Turn row: To (10,0), Turn.Y 30 and From (50,60) give
                ' (10,0), (10,30), (50,30), (50,60).
                result(1).X = result(0).X
                result(1).Y = PointIndex(Enums.PointPositions.Turn).Y
                result(2).Y = result(1).Y
                result(2).X = result(3).X
                Return result
            Case Enums.RegionPathTypes.Vertical
                Dim result As Point() = New Point(1) {}
                result(0) = PointIndex(Enums.PointPositions.To)
                result(1) = PointIndex(Enums.PointPositions.From)
                ' To is moved onto From's column so the two-point segment is exactly vertical.
                result(0).X = result(1).X
                Return result
            Case Enums.RegionPathTypes.HorizontalWithTurn
                Dim result As Point() = New Point(3) {}
                result(0) = PointIndex(Enums.PointPositions.To)
                result(3) = PointIndex(Enums.PointPositions.From)
                ' Both corners take To's row, the first at Turn.X and the second at From.X.
                result(1).Y = result(0).Y
                result(1).X = PointIndex(Enums.PointPositions.Turn).X
                result(2).Y = result(1).Y
                result(2).X = result(3).X
                Return result
            Case Enums.RegionPathTypes.Horizontal
                Dim result As Point() = New Point(1) {}
                result(0) = PointIndex(Enums.PointPositions.To)
                result(1) = PointIndex(Enums.PointPositions.From)
                ' To is moved onto From's row so the segment is exactly horizontal.
                result(0).Y = result(1).Y
                Return result
            Case Enums.RegionPathTypes.ThreeTurns
                Dim result As Point() = New Point(4) {}
                result(0) = PointIndex(Enums.PointPositions.To)
                result(4) = PointIndex(Enums.PointPositions.From)
                result(3) = PointIndex(Enums.PointPositions.Turn)
                ' Point is a structure, so this copies Turn and the change to result(3).Y next
                ' leaves result(2) at Turn: To (10,0), Turn (50,30), From (90,60) give (10,0),
                ' (10,30), (50,30), (50,60), (90,60).
                result(2) = result(3)
                result(3).Y = result(4).Y
                result(1).X = result(0).X
                result(1).Y = result(2).Y
                Return result
            Case Else
                ' Other types, NoPathFound included, yield one default point rather than an empty
                ' array.
                Return New Point(0) {}
        End Select
    End Function

    ''' <summary>
    ''' Set To and Turn point indexes
    ''' </summary>
    ''' <param name="p">points</param>
    ''' <remarks></remarks>
    Public Sub ResetIndexPoint(ByVal p As Point())
        ' Needs at least two elements, and From is left as it is; fed with GetIndexPoints output,
        ' p(1) is Turn for Turned but a corner sharing Turn.Y for UTurn and VerticalWithTurn,
        ' which is all those types read.
        PointIndex(Enums.PointPositions.To) = p(0)
        PointIndex(Enums.PointPositions.Turn) = p(1)
    End Sub

    ''' <summary>
    ''' Get current path points
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPoints() As Point()
        ' Mirrors GetIndexPoints on value coordinates in the same To-to-From order; the two must
        ' change together whenever a type's shape changes.
        Select Case TypeIndex

            Case Enums.RegionPathTypes.Turned
                Dim result As Point() = New Point(2) {}
                result(0) = Point(Enums.PointPositions.To)
                result(2) = Point(Enums.PointPositions.From)
                result(1) = Point(Enums.PointPositions.Turn)
                Return result
            Case Enums.RegionPathTypes.UTurn, Enums.RegionPathTypes.VerticalWithTurn
                Dim result As Point() = New Point(3) {}
                result(0) = Point(Enums.PointPositions.To)
                result(3) = Point(Enums.PointPositions.From)
                result(1).X = result(0).X
                result(1).Y = Point(Enums.PointPositions.Turn).Y
                result(2).Y = result(1).Y
                result(2).X = result(3).X
                Return result
            Case Enums.RegionPathTypes.Vertical
                Dim result As Point() = New Point(1) {}
                result(0) = Point(Enums.PointPositions.To)
                result(1) = Point(Enums.PointPositions.From)
                result(0).X = result(1).X
                Return result
            Case Enums.RegionPathTypes.HorizontalWithTurn
                Dim result As Point() = New Point(3) {}
                result(0) = Point(Enums.PointPositions.To)
                result(3) = Point(Enums.PointPositions.From)
                result(1).Y = result(0).Y
                result(1).X = Point(Enums.PointPositions.Turn).X
                result(2).Y = result(1).Y
                result(2).X = result(3).X
                Return result
            Case Enums.RegionPathTypes.Horizontal
                Dim result As Point() = New Point(1) {}
                result(0) = Point(Enums.PointPositions.To)
                result(1) = Point(Enums.PointPositions.From)
                result(0).Y = result(1).Y
                Return result
            Case Enums.RegionPathTypes.ThreeTurns
                Dim result As Point() = New Point(4) {}
                result(0) = Point(Enums.PointPositions.To)
                result(4) = Point(Enums.PointPositions.From)
                result(3) = Point(Enums.PointPositions.Turn)
                result(2) = result(3)
                result(3).Y = result(4).Y
                result(1).X = result(0).X
                result(1).Y = result(2).Y
                Return result
            Case Else
                Return New Point(0) {}
        End Select
    End Function

    Public Function GetPointsNew() As Point()
        ' Builds Turned, UTurn, VerticalWithTurn and Vertical exactly as GetPoints does;
        ' Horizontal, HorizontalWithTurn and ThreeTurns fall through to a single default point
        ' here.
        Select Case TypeIndex

            Case Enums.RegionPathTypes.Turned
                Dim result As Point() = New Point(2) {}
                result(0) = Point(Enums.PointPositions.To)
                result(2) = Point(Enums.PointPositions.From)
                result(1) = Point(Enums.PointPositions.Turn)
                Return result
            Case Enums.RegionPathTypes.UTurn, Enums.RegionPathTypes.VerticalWithTurn
                Dim result As Point() = New Point(3) {}
                result(0) = Point(Enums.PointPositions.To)
                result(3) = Point(Enums.PointPositions.From)
                result(1).X = result(0).X
                result(1).Y = Point(Enums.PointPositions.Turn).Y
                result(2).Y = result(1).Y
                result(2).X = result(3).X
                Return result
            Case Enums.RegionPathTypes.Vertical
                Dim result As Point() = New Point(1) {}
                result(0) = Point(Enums.PointPositions.To)
                result(1) = Point(Enums.PointPositions.From)
                result(0).X = result(1).X
                Return result
            Case Else
                Return New Point(0) {}
        End Select
    End Function


    ''' <summary>
    ''' Add path as U shape between supper links
    ''' </summary>
    ''' <param name="sPoint"></param>
    ''' <param name="mPoint"></param>
    ''' <param name="ePoint"></param>
    ''' <param name="direction"></param>
    ''' <remarks></remarks>
    Public Sub AddSupperUTurnPath(ByVal sPoint As Point, ByVal mPoint As Point, ByVal ePoint As Point, ByVal direction As Enums.Sides)
        ' Points are written by index, so their values come from the Fields lookups; as in
        ' GetIndexPoints for UTurn, only mPoint.Y shapes the corners.
        TypeIndex = Enums.RegionPathTypes.UTurn
        IsSupperlink = True
        PointIndex(Enums.PointPositions.From) = sPoint
        PointIndex(Enums.PointPositions.To) = ePoint
        PointIndex(Enums.PointPositions.Turn) = mPoint
        ' Both ends take the same side.
        Me.Direction(Enums.PointPositions.From) = direction
        Me.Direction(Enums.PointPositions.To) = direction
    End Sub

    Public Sub PrintPath()
        ' Logs in From-to-To order, the reverse of GetPoints; Horizontal, HorizontalWithTurn and
        ' ThreeTurns log nothing.
        Select Case m_TypeIndex

            Case Enums.RegionPathTypes.Turned
                ' The corner logged here is (To.X, From.Y), built from the two ends rather than
                ' read from the stored Turn point.
                Dim p3 As New Point()
                p3.X = Point(Enums.PointPositions.To).X
                p3.Y = Point(Enums.PointPositions.From).Y
                Logger.Debug("Turned path with 3 points: " & Point(Enums.PointPositions.From).ToString + ", " + p3.ToString + ", " + Point(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.UTurn
                Dim p2 As New Point()
                Dim p3 As New Point()
                p2.X = Point(Enums.PointPositions.From).X
                p2.Y = Point(Enums.PointPositions.Turn).Y
                p3.X = Point(Enums.PointPositions.To).X
                p3.Y = Point(Enums.PointPositions.Turn).Y
                Logger.Debug("U trun path with 4 points: " & Point(Enums.PointPositions.From).ToString + ", " + p2.ToString + ", " + p3.ToString + ", " + Point(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.Vertical
                Logger.Debug("vertical path with 2 points: " & Point(Enums.PointPositions.From).ToString + ", " + Point(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.VerticalWithTurn
                Dim p2 As New Point()
                Dim p3 As New Point()
                p2.Y = Point(Enums.PointPositions.Turn).Y
                p2.X = Point(Enums.PointPositions.From).X
                p3.X = Point(Enums.PointPositions.To).X
                p3.Y = Point(Enums.PointPositions.Turn).Y
                Logger.Debug("Vertical path with 4 points: " & Point(Enums.PointPositions.From).ToString + ", " + p2.ToString + ", " + p3.ToString + ", " + Point(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.NoPathFound
                Logger.Debug("Path was not found!")
        End Select

    End Sub

    Public Sub PrintPathIndex()
        ' Same output as PrintPath but on grid indexes, with the same types covered.
        Select Case m_TypeIndex

            Case Enums.RegionPathTypes.Turned
                Dim p3 As New Point()
                p3.X = PointIndex(Enums.PointPositions.To).X
                p3.Y = PointIndex(Enums.PointPositions.From).Y
                Logger.Debug("Turned path with 3 points: " & PointIndex(Enums.PointPositions.From).ToString + ", " + p3.ToString + ", " + PointIndex(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.UTurn
                Dim p2 As New Point()
                Dim p3 As New Point()
                p2.X = PointIndex(Enums.PointPositions.From).X
                p2.Y = PointIndex(Enums.PointPositions.Turn).Y
                p3.X = PointIndex(Enums.PointPositions.To).X
                p3.Y = PointIndex(Enums.PointPositions.Turn).Y
                Logger.Debug("U trun path with 4 points: " & PointIndex(Enums.PointPositions.From).ToString + ", " + p2.ToString + ", " + p3.ToString + ", " + PointIndex(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.Vertical
                Logger.Debug("vertical path with 2 points: " & PointIndex(Enums.PointPositions.From).ToString + ", " + PointIndex(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.VerticalWithTurn
                Dim p2 As New Point()
                Dim p3 As New Point()
                p2.Y = PointIndex(Enums.PointPositions.Turn).Y
                p2.X = PointIndex(Enums.PointPositions.From).X
                p3.X = PointIndex(Enums.PointPositions.To).X
                p3.Y = PointIndex(Enums.PointPositions.Turn).Y
                Logger.Debug("Vertical path with 4 points: " & PointIndex(Enums.PointPositions.From).ToString + ", " + p2.ToString + ", " + p3.ToString + ", " + PointIndex(Enums.PointPositions.To).ToString)
            Case Enums.RegionPathTypes.NoPathFound
                Logger.Debug("Path was not found!")
        End Select
    End Sub

    ''' <summary>
    ''' Change shape type if point position was changed
    ''' </summary>
    ''' <param name="index">position index</param>
    ''' <param name="X">position value</param>
    ''' <param name="DualIndex">second position index</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ChangePathTypeByValue(ByVal Index As Enums.PointPositions, ByVal X As Integer, ByVal DualIndex As Enums.PointPositions) As Boolean
        ' Only X is compared and changed; an unchanged X returns False with nothing touched.
        If m_Points(Index).X <> X Then
            ' Written through Point so the grid index is refreshed before the manager is asked
            ' below.
            Point(Index) = New Point(X, m_Points(Index).Y)
            Select Case m_TypeIndex
                Case Enums.RegionPathTypes.Vertical
                    m_TypeIndex = Enums.RegionPathTypes.VerticalWithTurn
                    ' A vertical path whose end moved sideways gains a turn, which the manager
                    ' picks from the column indexes of the two ends, Index's already updated.
                    Dim p As Point = m_Manager.GetAvailableIndexVertical(m_PointIndex(DualIndex).X, m_PointIndex(Index).X)
                    PointIndex(Enums.PointPositions.Turn) = p
                Case Enums.RegionPathTypes.VerticalWithTurn
                    ' Compares value coordinates after the move: an X of 102 against 100 differs
                    ' by 2, under 4, so the path goes back to Vertical while the Turn point is
                    ' left as it was.
                    If Math.Abs(m_Points(Index).X - m_Points(DualIndex).X) < 4 Then
                        m_TypeIndex = Enums.RegionPathTypes.Vertical
                    End If
            End Select
            ' Other types keep their type, but the moved point still counts as a change.
            Return True


        End If
        Return False
    End Function

    Public Sub New(ByVal region As RegionRectangle, ByVal pathManager As RegionPathManager)
        ' Neither argument is checked; the manager must be non-null for point writes,
        ' GetPathLength and ChangePathTypeByValue, while the region is only stored here and
        ' cleared by Dispose.
        m_Region = region
        m_Manager = pathManager
    End Sub
End Class
End Namespace
