' Routes link segments through one rectangular region of a grid, working in cell indices obtained
' by dividing the region's bounds, shifted into the fields' coordinate space, by the link-path
' cell size. The public entry points pick a route shape from the sides a link enters and leaves by
' (straight, turned, Z, U, three-turn or vertical with a turn). They return a RegionPath holding
' From, Turn and To indices plus a type flag, and GetHorizontalPath also builds pixel polylines
' between two ports. The searches query the shared m_Fields grid for available runs, take the
' first Unoccupied position and keep the first ContourOccupied one as a fallback. The constructor
' must run before any search, since it fixes the bound indices the searches default to; Dispose
' only drops references.
Imports NLog

Imports Braretix.Gpl.Model.Definitions
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Utils

Namespace Edit.Links.Regions
    Public Class RegionPathManager
        Implements IDisposable

#Region "Properties"

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Link)

        Private VerticalBound As Integer = 0
        Private HorizontalBound As Integer = 1

        ''' <summary>
        ''' Edge length of one path cell in pixels, taken in the constructor from the width of the
        ''' PointManager link-path size. Every conversion of m_Bounds to indices divides by it with
        ''' integer division, so rows and columns share this step, and a zero width would make
        ''' InitializeAvailability throw DivideByZeroException.
        ''' </summary>
        Private m_Modulo As Integer = 1
        Private m_Region As RegionRectangle

        ''' <summary>
        ''' Region bounds translated so that the fields grid's location becomes the origin;
        ''' InitializeAvailability derives the four bound indices from this rectangle rather than
        ''' from m_Region.Bounds.
        ''' </summary>
        Private m_Bounds As Rectangle
        ''' <summary>
        ''' The four bound indices are read-only to callers and are written through their backing
        ''' fields by InitializeAvailability. GetTurnedPathDefinition, the six-argument
        ''' GetPathDefinition and the region-wide index searches use them as the default row and
        ''' column limits of the region.
        ''' </summary>
        Public Property VerticalLowerBoundIndex As Integer
            Get
                Return m_VerticalLowerBoundIndex
            End Get
            Private Set(ByVal value As Integer)
                m_VerticalLowerBoundIndex = value
            End Set
        End Property
        Public Property VerticalUpperBoundIndex As Integer
            Get
                Return m_VerticalUpperBoundIndex
            End Get
            Private Set(ByVal value As Integer)
                m_VerticalUpperBoundIndex = value
            End Set
        End Property
        Public Property HorizontalLowerBoundIndex As Integer
            Get
                Return m_HorizontalLowerBoundIndex
            End Get
            Private Set(ByVal value As Integer)
                m_HorizontalLowerBoundIndex = value
            End Set
        End Property
        Public Property HorizontalUpperBoundIndex As Integer
            Get
                Return m_HorizontalUpperBoundIndex
            End Get
            Private Set(ByVal value As Integer)
                m_HorizontalUpperBoundIndex = value
            End Set
        End Property
        Private m_Fields As Fields
        Private m_VerticalLowerBoundIndex As Integer
        Private m_VerticalUpperBoundIndex As Integer
        Private m_HorizontalLowerBoundIndex As Integer
        Private m_HorizontalUpperBoundIndex As Integer
        Private m_GlobalManager As GlobalManager


        ''' <summary>
        ''' Releases only the references to the fields grid and the region; the global manager
        ''' reference is kept, and any later call that reaches m_Fields or m_Region raises
        ''' NullReferenceException.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            m_Fields = Nothing
            m_Region = Nothing
        End Sub

        Public ReadOnly Property GlobalManager As GlobalManager
            Get
                Return m_GlobalManager
            End Get
        End Property

#End Region

#Region "Public Methodes"
        ''' <summary>
        ''' Order matters here: m_Bounds and m_Modulo must both be set before
        ''' InitializeAvailability, which divides the first by the second.
        ''' </summary>
        Public Sub New(ByVal region As RegionRectangle, ByVal gManager As GlobalManager)
            m_Fields = gManager.Fields
            m_Region = region
            m_Bounds = region.Bounds
            ' Converts the bounds to coordinates relative to the fields' location: region bounds
            ' (120, 48, 96, 72) with a fields location of (24, 0) become (96, 48, 96, 72).
            m_Bounds.Location -= gManager.Fields.Location
            m_GlobalManager = gManager
            m_Modulo = m_GlobalManager.PointManager.Size(Sizes.LinkPath).Width
            InitializeAvailability()
        End Sub

        ''' <summary>
        ''' Converts the shifted bounds to cell indices with integer division. Continuing the
        ''' example with a cell size of 24: vertical lower 48 \ 24 = 2, vertical upper (48 + 72) \
        ''' 24 = 5, horizontal lower 96 \ 24 = 4, horizontal upper (96 + 96) \ 24 = 8. The upper
        ''' index is the cell holding the far edge, so a bound lying exactly on a cell boundary
        ''' yields the next cell; negative coordinates truncate toward zero.
        ''' </summary>
        Friend Sub InitializeAvailability()
            m_VerticalUpperBoundIndex = ((m_Bounds.Y + m_Bounds.Height) \ m_Modulo)
            m_HorizontalUpperBoundIndex = ((m_Bounds.X + m_Bounds.Width) \ m_Modulo)
            m_VerticalLowerBoundIndex = (m_Bounds.Y \ m_Modulo)
            m_HorizontalLowerBoundIndex = (m_Bounds.X \ m_Modulo)
        End Sub

#Region "Get Turned Path"


        ''' <summary>
        ''' Looks for a column between startIndex and endIndex, walking from startIndex, whose
        ''' vertical run is available from the source row (indexFrom after
        ''' LinkManager.GetValidIntervalValue against the two row indices) to the row on the
        ''' destination side. The result comes from the five-argument GetAvailableIndexHorizontal: X
        ''' is 1 when a column was found and 0 otherwise, Y is that column, or startIndex on
        ''' failure.
        ''' </summary>
        Private Function GetTurnPathIndex(ByVal indexFrom As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal startHeightIndex As Integer,
                                          ByVal endHeightIndex As Integer, ByVal directionTo As Sides) As Point

            Dim horizontalPoint As Integer = LinkManager.GetValidIntervalValue(indexFrom, startHeightIndex, endHeightIndex)
            Dim verticalPoint As Integer
            Select Case directionTo
                ' Top targets startHeightIndex and Bottom endHeightIndex; for any other side
                ' verticalPoint keeps its default of 0, so the run is tested against row 0.
                Case Sides.Top : verticalPoint = startHeightIndex
                Case Sides.Bottom : verticalPoint = endHeightIndex
            End Select
            ' The step sign follows the order of the two columns, so the search runs from
            ' startIndex toward endIndex whichever is larger; the row pair becomes the start and
            ' end heights of the vertical test.
            Return GetAvailableIndexHorizontal(startIndex, endIndex, IIf(startIndex <= endIndex, 1, -1),
                                               horizontalPoint, verticalPoint)
        End Function

        ''' <summary>
        ''' Searches for a turn between two vertical runs: the source column indexFrom runs from the
        ''' entry-side row bound to a turn row, a horizontal segment crosses to a candidate column,
        ''' and that column continues toward the far bound. Returns (row, column) of the first turn
        ''' whose horizontal segment IsHorizontalAvailable accepts, or (-1, -1); the callers check
        ''' the coordinates before using them.
        ''' </summary>
        Private Function GetVPathWithTurn(ByVal indexFrom As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal startVIndex As Integer,
                                          ByVal endVIndex As Integer, ByVal directionFrom As Sides) As Point

            ' Normalizes the row pair so that startVIndex is the entry-side bound: with Top it
            ' becomes the smaller row, with Bottom the larger. For Top with (8, 2) the values are
            ' swapped to (2, 8); other sides keep the order given.
            Select Case directionFrom
                Case Sides.Top
                    If startVIndex > endVIndex Then
                        Dim tmp As Integer = endVIndex
                        endVIndex = startVIndex
                        startVIndex = tmp
                    End If
                Case Sides.Bottom
                    If startVIndex < endVIndex Then
                        Dim tmp As Integer = endVIndex
                        endVIndex = startVIndex
                        startVIndex = tmp
                    End If
            End Select

            ' Limit row that GetMaxIndexVertical reports for the source column scanned from the
            ' entry bound toward the far bound; a negative value means the source column has no
            ' usable run, and the search stops at once.
            Dim vertical As Integer = m_Fields.GetMaxIndexVertical(indexFrom, startVIndex, endVIndex)
            If vertical < 0 Then Return New Point(-1, -1)
            ' Rows accepted for a candidate column's own limit form the band between the entry
            ' bound and the source limit, written low-to-high because Select Case X To Y only
            ' matches when X <= Y. With Top, startVIndex 2 and source limit 6, the band is 2 To 6;
            ' if the two values come out in the other order no column matches and (-1, -1) is
            ' returned.
            Dim VIndexEndAutorized As Integer = IIf(directionFrom = Sides.Bottom, startVIndex, vertical)
            Dim VIndexStartAutorized As Integer = IIf(directionFrom = Sides.Bottom, vertical, startVIndex)

            ' Each candidate column is measured from the far bound back toward the entry bound,
            ' the opposite direction to the source column, so vPos is how far that column stays
            ' free when seen from the exit side. Only columns whose vPos lies in the band are
            ' tried, and the first that also admits a horizontal segment wins, so columns nearer
            ' startIndex take precedence.
            For horizontal As Integer = startIndex To endIndex Step IIf(endIndex > startIndex, 1, -1)
                Dim vPos As Integer = m_Fields.GetMaxIndexVertical(horizontal, endVIndex, startVIndex)
                Select Case vPos
                    Case VIndexStartAutorized To VIndexEndAutorized
                        ' Walks the turn row from the candidate's limit toward the source limit
                        ' and takes the first row where the horizontal run between the candidate
                        ' column and indexFrom is available; with vPos 4 and source limit 6 the
                        ' rows tried are 4, 5 and 6.
                        For height As Integer = vPos To vertical Step IIf(vertical >= vPos, 1, -1)
                            If Not m_Fields.IsHorizontalAvailable(height, horizontal, indexFrom) Then Continue For
                            Return New Point(height, horizontal)
                        Next
                End Select
            Next
            ' Returned when no column in the range yields a turn, including when every candidate's
            ' limit falls outside the band.
            Return New Point(-1, -1)
        End Function

        ''' <summary>
        ''' Both ends of the U lie on the From side. The column span is converted to pixels as
        ''' (left, right). If the columns map to pixels 72 and 24, the span is (24, 72). The region
        ''' is asked for its maximum extension over that span on the side given by
        ''' RegionRectangle.GetDualIndex, and the result is converted back to a row. Returns (row,
        ''' column), or (-1, -1).
        ''' </summary>
        Private Function GetUPath(ByVal indexFrom As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal startVIndex As Integer,
                                  ByVal endVIndex As Integer, ByVal directionFrom As Sides) As Point

            Dim sHorizontalIndex As Integer = m_GlobalManager.Fields.GetValueByIndexWidth(startIndex)
            Dim eHorizontalIndex As Integer = m_GlobalManager.Fields.GetValueByIndexWidth(endIndex)

            Dim verticalFilled As Integer = m_GlobalManager.Fields.GetIndexByValueHeight(
                                            m_Region.GetMaxIndexExtension(RegionRectangle.GetDualIndex(directionFrom),
                                                                          New Point(IIf(sHorizontalIndex <= eHorizontalIndex,
                                                                                        sHorizontalIndex, eHorizontalIndex),
                                                                                    Math.Max(sHorizontalIndex, eHorizontalIndex))))
            ' The pixel span is no longer needed once verticalFilled is computed, so
            ' sHorizontalIndex serves as the swap temporary. After the swap Top leaves startVIndex
            ' as the smaller row and Bottom as the larger, as in GetVPathWithTurn.
            Select Case directionFrom
                Case Sides.Top
                    If startVIndex > endVIndex Then
                        sHorizontalIndex = endVIndex
                        endVIndex = startVIndex
                        startVIndex = sHorizontalIndex
                    End If
                    ' Pushes the far bound out to at least the region's filled extent so the U can
                    ' pass beyond it: for Top, startVIndex 0, endVIndex 8 and verticalFilled 10
                    ' give an end of 10; for Bottom the smaller of the two is kept instead.
                    endVIndex = IIf(verticalFilled > endVIndex, verticalFilled, endVIndex)
                Case Sides.Bottom
                    If startVIndex < endVIndex Then
                        sHorizontalIndex = endVIndex
                        endVIndex = startVIndex
                        startVIndex = sHorizontalIndex
                    End If
                    endVIndex = IIf(verticalFilled < endVIndex, verticalFilled, endVIndex)
            End Select

            ' Limit row of the source column from the entry bound toward the widened far bound; a
            ' negative value means the source column is blocked at once and no U is attempted.
            Dim vertical As Integer = m_Fields.GetMaxIndexVertical(indexFrom, startVIndex, endVIndex)
            If vertical < 0 Then Return New Point(-1, -1)
            For horizontal As Integer = startIndex To endIndex Step IIf(endIndex > startIndex, 1, -1)
                'Chercher le vs.
                Dim vs As Integer = m_Fields.GetMaxIndexVertical(horizontal, startVIndex, endVIndex)
                ' A negative vs means this column has no run from the entry bound and it is
                ' skipped. Otherwise ve, stored in verticalFilled, is the shallower of the two
                ' limits seen from the entry side: the smaller for Top, the larger for Bottom.
                ' With Top, source limit 7 and vs 5, ve is 5, so rows 0 to 5 are tried when
                ' startVIndex is 0.
                If vs >= 0 Then
                    'Trouver ve.
                    If directionFrom = Sides.Bottom Then
                        verticalFilled = IIf(vertical >= vs, vertical, vs)
                    Else
                        verticalFilled = IIf(vertical >= vs, vs, vertical)
                    End If
                    'Position dans le chemin.
                    For width As Integer = startVIndex To verticalFilled Step IIf(startVIndex <= verticalFilled, 1, -1)
                        ' Takes the first row, walking from the entry bound toward ve, where the
                        ' connecting horizontal segment between this column and indexFrom is
                        ' available; the result is (row, column).
                        If m_Fields.IsHorizontalAvailable(width, horizontal, indexFrom) Then
                            Return New Point(width, horizontal)
                        End If
                    Next
                End If
            Next
            ' Reached when no column in the span has a usable turn row; GetPathDefinition then
            ' reports NoPathFound.
            Return New Point(-1, -1)
        End Function

        ''' <summary>
        ''' Turn search for a vertical path: the source column and each candidate are measured
        ''' between minVertical and maxVertical, and a candidate must also have the single cell just
        ''' beyond maxVertical available. Returns (row, column) of the first acceptable turn, or
        ''' (-1, -1).
        ''' </summary>
        Private Function GetVerticalPathIndex(ByVal indexFrom As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal startVIndex As Integer,
                                          ByVal endVIndex As Integer, ByVal directionTo As Sides) As Point

            ' With Top the roles are swapped, so minVertical takes endVIndex and maxVertical takes
            ' startVIndex; for any other side they stay as given.
            Dim minVertical As Integer = IIf(directionTo = Sides.Top, endVIndex, startVIndex)
            Dim maxVertical As Integer = IIf(directionTo = Sides.Top, startVIndex, endVIndex)

            Dim vertical As Integer = m_Fields.GetMaxIndexVertical(indexFrom, minVertical, maxVertical)
            If vertical < 0 Then Return New Point(-1, -1)

            ' The search band covers the rows between minVertical and the source limit in
            ' ascending order, as the Select Case range below requires. stepIndex is +1 when
            ' minVertical <= maxVertical and -1 otherwise, so maxVertical + stepIndex is the row
            ' just past maxVertical.
            Dim minIndexSearch As Integer = IIf(minVertical <= vertical, minVertical, vertical)
            Dim maxIndexSearch As Integer = IIf(minVertical <= vertical, vertical, minVertical)
            Dim stepIndex As Integer = IIf(minVertical <= maxVertical, 1, -1)
            For horizontal As Integer = startIndex To endIndex Step IIf(endIndex > startIndex, 1, -1)
                ' Each candidate's limit is measured from maxVertical back toward minVertical,
                ' opposite to the source column.
                Dim vPos As Integer = m_Fields.GetMaxIndexVertical(horizontal, maxVertical, minVertical)
                Select Case vPos
                    Case minIndexSearch To maxIndexSearch
                        ' Passing the same row twice tests only the cell at maxVertical +
                        ' stepIndex in this column; with maxVertical 9 and stepIndex 1 that is row
                        ' 10. Columns whose next cell is taken are skipped before any row is
                        ' tried.
                        If Not m_Fields.IsVerticalAvailable((horizontal), maxVertical + stepIndex, maxVertical + stepIndex) Then Continue For
                        ' Rows are walked from the source limit toward the candidate's limit, and
                        ' the first row with an available horizontal run to indexFrom is returned.
                        For height As Integer = vertical To vPos Step IIf(vertical <= vPos, 1, -1)
                            If Not m_Fields.IsHorizontalAvailable(height, horizontal, indexFrom) Then Continue For

                            Return New Point(height, horizontal)

                        Next
                End Select
            Next
            Return New Point(-1, -1)
        End Function
#End Region

#Region "Get Vertical Path"
        ''' <summary>
        ''' Entry point taking pixel values: Interval.X is the left edge and Interval.Y the width of
        ''' the horizontal span, both turned into column indices. Left and Right entries go to
        ''' GetTurnedPathDefinition; Top, Bottom and other sides go to the vertical overload with
        ''' the input column as its setpoint.
        ''' </summary>
        Public Function GetPathDefinition(ByVal inputPoint As Point, ByVal Interval As Point, ByVal directionFrom As Sides, ByVal directionTo As Sides) As RegionPath
            'converting value for indexing
            Dim minIndex As Integer = m_Fields.GetIndexByValueWidth(Interval.X)
            ' The span end is Interval.X + Interval.Y, so X 48 and Y 96 yield the column indices
            ' for pixels 48 and 144.
            Dim maxIndex As Integer = m_Fields.GetIndexByValueWidth(Interval.X + Interval.Y)

            Select Case directionFrom
                Case Sides.Left
                    Return GetTurnedPathDefinition(inputPoint, minIndex, maxIndex, directionFrom, directionTo)
                Case Sides.Right
                    ' GetTurnedPathDefinition sets From only on its branches that find a path;
                    ' assigning it here makes From hold the input point for a Right entry even
                    ' when the result is NoPathFound, which the Left branch does not do.
                    Dim result As RegionPath = GetTurnedPathDefinition(inputPoint, minIndex, maxIndex, directionFrom, directionTo)
                    result(PointPositions.From) = inputPoint
                    Return result
                Case Else
                    ' For vertical entries the source column doubles as the setpoint, so the
                    ' vertical overload compares the input column itself with the span to choose
                    ' between a straight vertical path and a turned one.
                    Dim indexFrom As Integer = m_Fields.GetIndexByValueWidth(inputPoint.X)
                    Dim setpoint As Integer = indexFrom
                    Dim result As RegionPath = GetPathDefinition(indexFrom, minIndex, maxIndex, setpoint, directionFrom, directionTo)
                    result(PointPositions.From) = inputPoint
                    Return result
            End Select

        End Function

        ''' <summary>
        ''' Chooses the route shape from the entry and exit sides, in index space: Left uses an L
        ''' path (to Bottom, or to Top for any other exit), Top uses a Z path to Bottom or a U path
        ''' at the top, Bottom uses a U path at the bottom or a Z path to the top. The shape
        ''' functions fill pts(1) and pts(2), and From is taken from input.Left and input.Top.
        ''' </summary>
        Public Function GetRegionPath(ByRef output As LinkManager.OutputRegion,
                                       ByVal input As LinkManager.InputRegion, ByVal directionFrom As Sides, ByVal directionTo As Sides) As RegionPath

            ' Three slots, 0 to 2: the shape functions leave slot 0 alone, put the turn in slot 1
            ' and the exit in slot 2. The array is passed ByRef and the vertical Z functions can
            ' replace it with another array, so pts must only be read after the call.
            Dim pts As Point() = New Point(2) {}
            Dim hPath As New RegionPath(m_Region, Me)
            Select Case directionFrom
                Case Sides.Left
                    Select Case directionTo
                        Case Sides.Bottom
                            hPath.TypeIndex = GetLPathLeftToBottom(output, input, pts)
                        Case Else
                            hPath.TypeIndex = GetLPathLeftToTop(output, input, pts)

                    End Select
                Case Sides.Top
                    Select Case directionTo
                        Case Sides.Bottom
                            hPath.TypeIndex = GetZPathTopToBottom(output, input, pts)
                        Case Else
                            hPath.TypeIndex = GetUPathAtTop(output, input, pts)
                    End Select
                Case Sides.Bottom
                    Select Case directionTo
                        Case Sides.Bottom
                            hPath.TypeIndex = GetUPathAtBottom(output, input, pts)
                        Case Else
                            hPath.TypeIndex = GetZPathBottomToTop(output, input, pts)

                    End Select
                ' A Right entry falls here as well, so this method only routes Left, Top and
                ' Bottom entries.
                Case Else : hPath.TypeIndex = RegionPathTypes.NoPathFound
            End Select
            ' Points are assigned only for a found path, so a failed search returns the RegionPath
            ' with the NoPathFound type and no points set here.
            If hPath.TypeIndex <> RegionPathTypes.NoPathFound Then
                hPath.PointIndex(PointPositions.From) = New Point(input.Left, input.Top)
                hPath.PointIndex(PointPositions.Turn) = pts(1)
                hPath.PointIndex(PointPositions.To) = pts(2)
            End If
            Return hPath
        End Function
        ''' <summary>
        ''' Builds a route for a link entering through a left or right side that must leave through
        ''' the top or bottom. It trims the column span to what the input row can reach, compares
        ''' the span with the region's preference column, and searches for a column with an
        ''' available vertical run to the exit row. Result types are Turned, ThreeTurns when the
        ''' input row is blocked and a short jog is needed, or NoPathFound.
        ''' </summary>
        Public Function GetTurnedPathDefinition(ByVal inputPoint As Point, ByVal startIndex As Integer,
                                          ByVal endIndex As Integer, ByVal directionFrom As Sides, ByVal directionTo As Sides) As RegionPath

            Dim verticalLowerBound As Integer = m_VerticalLowerBoundIndex
            Dim verticalUpperBound As Integer = m_VerticalUpperBoundIndex
            Dim setpoint As Integer
            Dim pathType As RegionPathTypes = RegionPathTypes.Turned
            ' Column index of the region's preference value; it decides whether the search runs
            ' one way from an end of the span or outward from the preference column in both
            ' directions.
            Dim hPreferenceIndex As Integer = m_Fields.GetIndexByValueWidth(m_Region.PreferenceValue.X)

            'Contruire le path.
            Dim hPath As New RegionPath(m_Region, Me)

            'Enregistrer les directions.
            hPath.Direction(PointPositions.From) = directionFrom
            hPath.Direction(PointPositions.To) = directionTo

            'chain que l'on peut parcourir horizontalement
            Me.SetInterval(hPath, startIndex, endIndex)

            Dim vRef As Integer = m_Fields.GetIndexByValueHeight(inputPoint.Y)
            ' Trims the far end of the span to the limit reachable along the input row from the
            ' nearer end. With input column 10 and span 2 to 12, end 12 is nearer (distance 2
            ' against 8), so startIndex becomes the limit GetMaxIndexHorizontal reports on row
            ' vRef from 12 toward 2.
            Dim hInput As Integer = m_Fields.GetIndexByValueWidth(inputPoint.X)
            'Validation des extrémitées horizontales de points dans l'axe vertical.
            If Math.Abs(endIndex - hInput) < Math.Abs(startIndex - hInput) Then
                startIndex = m_Fields.GetMaxIndexHorizontal(vRef, endIndex, startIndex)
            Else
                endIndex = m_Fields.GetMaxIndexHorizontal(vRef, startIndex, endIndex)
            End If
            ' A negative limit means the input row offers no run from the near end; the path is
            ' returned as NoPathFound with only its directions and interval set.
            If startIndex < 0 OrElse endIndex < 0 Then
                hPath.TypeIndex = RegionPathTypes.NoPathFound
                Return hPath
            Else
                'Si l'index est entre les deux.
                Dim minIndex As Integer
                Dim maxIndex As Integer

                ' Orders the span by where the preference column falls: at or left of startIndex
                ' the search runs start to end, at or right of endIndex it runs end to start, and
                ' strictly inside the span the two-way search is used. With span 4 to 12,
                ' preference 2 gives 4 to 12, preference 15 gives 12 to 4, and preference 8
                ' selects the two-way search.
                Dim pValue As Integer = hPreferenceIndex
                'Déterminer que l'entrée se trouve à gauche ou a droite de "Preference Value".
                Select Case pValue
                    Case Is <= startIndex
                        minIndex = startIndex
                        maxIndex = endIndex
                    Case Is >= endIndex
                        minIndex = endIndex
                        maxIndex = startIndex
                    Case Else
                        pathType = RegionPathTypes.Vertical
                End Select
                ' Exit row: the upper bound index for a Bottom exit and the lower bound index for
                ' any other exit; Turn and To are both placed on this row in the single-turn case.
                setpoint = IIf(directionTo = Sides.Bottom, m_VerticalUpperBoundIndex, m_VerticalLowerBoundIndex)
                Dim hResult As Point
                'Chemin Vertical.
                If pathType = RegionPathTypes.Vertical Then
                    'Si le chemin est comme un >>>><<<<, une valeur ambigüe est trouvée.
                    'Il est alors nécessaire de vérifier autour de celui-ci.
                    hResult = GetTurnPathIndex(vRef, hPreferenceIndex, startIndex, verticalLowerBound, verticalUpperBound, directionTo)
                    ' Both searches start at the preference column, one toward each end of the
                    ' span; GetValidNearestValue keeps the found column nearer the preference, and
                    ' X becomes the number of searches that succeeded, 0, 1 or 2. With preference
                    ' 8 and hits at 6 and 11, the distances are 2 and 3, so column 6 is used.
                    Dim hEnd As Point = GetTurnPathIndex(vRef, hPreferenceIndex, endIndex, verticalLowerBound, verticalUpperBound, directionTo)
                    hResult.Y = GetValidNearestValue(hResult, hEnd, hPreferenceIndex)
                    hResult.X += hEnd.X
                Else
                    'Chercher à partir du point d'entrée.
                    hResult = GetTurnPathIndex(vRef, minIndex, maxIndex, verticalLowerBound, verticalUpperBound, directionTo)

                    ' The found column is used directly only when the input row is free from the
                    ' input column to the start of the search. Otherwise the code looks for a
                    ' three-turn path that leaves the input row, shifts a few rows and returns to
                    ' the input row at the found column.
                    If hResult.X > 0 AndAlso Not m_Fields.IsHorizontalAvailable(vRef, hInput, minIndex) Then
                        'hDirection détermine la direction du premier turn.
                        'Il se peut que celui-ci soit dans le mauvais sens. À la prochaine ligne
                        'une vérification sera efectuée pour savoir si une autre ligne peut etre utilisée.

                        Dim maxFirstTurnIndex As Integer
                        ' These receive the limit column, its availability and a further
                        ' horizontal value from the six-argument GetMaxIndexHorizontal overload;
                        ' the loop below starts at maxFirstTurnIndex, and a negative value skips
                        ' the three-turn search.
                        Dim firstTurnAvailability As Fields.Availability
                        Dim maxHorizontalValue As Integer

                        'Il est possible qu'un premier turn dans la mauvaise direction soit possible.
                        If m_Fields.GetMaxIndexHorizontal(vRef, hInput, minIndex, maxFirstTurnIndex, firstTurnAvailability, maxHorizontalValue) AndAlso maxFirstTurnIndex >= 0 Then
                            'Une rangée peut être trouvée.
                            For horizontal As Integer = maxFirstTurnIndex To hInput Step IIf(maxFirstTurnIndex <= hInput, 1, -1)
                                ' Four points, each written (column, row): P0 on the input row at
                                ' the candidate column, P1 and P2 on a shifted row, P3 back on the
                                ' input row at the found column; IsPathIndexValid judges the whole
                                ' polyline.
                                Dim validatingPoints(0 To 3) As Point
                                'Point d'entrée.
                                validatingPoints(0).X = horizontal
                                validatingPoints(0).Y = vRef
                                validatingPoints(1) = validatingPoints(0)
                                validatingPoints(3) = New Point(hResult.Y, vRef)
                                validatingPoints(2) = validatingPoints(3)
                                'Trouver un changement vertical positif pour respecter la distance minimale.
                                Dim isVerifyPathValid As Boolean = False
                                ' Offsets are tried in the order +1, -1, +2, -2, +3, -3, so the
                                ' smallest shift wins and the positive one is tried first at each
                                ' distance. With vRef 5, candidate column 3 and found column c,
                                ' the first test is (3, 5), (3, 6), (c, 6), (c, 5).
                                For i As Integer = 1 To 3
                                    validatingPoints(1).Y = validatingPoints(0).Y + i
                                    validatingPoints(2).Y = validatingPoints(1).Y
                                    If m_Fields.IsPathIndexValid(validatingPoints) Then
                                        isVerifyPathValid = True
                                        Exit For
                                    Else
                                        'Trouver un changement vertical negatif.
                                        validatingPoints(1).Y = validatingPoints(0).Y - i
                                        validatingPoints(2).Y = validatingPoints(1).Y
                                        If m_Fields.IsPathIndexValid(validatingPoints) Then
                                            isVerifyPathValid = True
                                            Exit For
                                        End If
                                    End If
                                Next
                                ' The first valid shift ends the search: Turn is the corner P1, To
                                ' lies on the exit row at the found column, and the type is
                                ' ThreeTurns.
                                If isVerifyPathValid Then
                                    'Enregistrer les données.
                                    hPath.PointIndex(PointPositions.Turn) = validatingPoints(1)
                                    hPath.PointIndex(PointPositions.To) = New Point(hResult.Y, setpoint)
                                    hPath(PointPositions.From) = inputPoint
                                    hPath.TypeIndex = RegionPathTypes.ThreeTurns
                                    Return hPath
                                End If
                            Next
                        End If
                        ' Clearing X marks the single-turn result as unusable, so NoPathFound is
                        ' reported below when no shift worked.
                        hResult.X = 0
                    End If
                End If
                ' X counts successful searches, so 0 means neither the one-way nor the two-way
                ' search found a column.
                If hResult.X = 0 Then
                    hPath.TypeIndex = RegionPathTypes.NoPathFound
                    Return hPath
                End If

                'Enregistrer les données.
                hPath.PointIndex(PointPositions.Turn) = New Point(hResult.Y, setpoint)
                ' In the single-turn case Turn and To coincide at the found column on the exit
                ' row, and the type is Turned even when the two-way search produced the column.
                hPath.PointIndex(PointPositions.To) = New Point(hResult.Y, setpoint)
                hPath(PointPositions.From) = inputPoint
                hPath.TypeIndex = RegionPathTypes.Turned

                Return hPath
            End If
        End Function
        ''' <summary>
        ''' Stores the span ordered low to high, so Interval.X &lt;= Interval.Y whatever order the
        ''' caller passes.
        ''' </summary>
        Private Sub SetInterval(ByVal regionPath As RegionPath, ByVal startIndex As Integer, ByVal endIndex As Integer)
            If startIndex <= endIndex Then
                regionPath.Interval = New Point(startIndex, endIndex)
            Else
                regionPath.Interval = New Point(endIndex, startIndex)
            End If
        End Sub
        ''' <summary>
        ''' Builds a path for a link entering through the top or bottom, with row bounds passed in.
        ''' When setpoint lies strictly inside the span the link goes straight along its own column,
        ''' adding one turn if blocked; otherwise it looks for a U path (same entry and exit side)
        ''' or a turn path (opposite sides) across the span. Points are (column, row), and the type
        ''' is Vertical, VerticalWithTurn, UTurn or NoPathFound.
        ''' </summary>
        Public Function GetPathDefinition(ByVal indexFrom As Integer, ByVal startIndex As Integer,
                                          ByVal endIndex As Integer, ByVal setpoint As Integer, ByVal verticalLowerBound As Integer,
                                          ByVal verticalUpperBound As Integer,
                                          ByVal directionFrom As Sides, ByVal directionTo As Sides) As RegionPath


            Dim minHorizontalPoint As Integer
            Dim maxHorizontalPoint As Integer
            Dim verticalStart As Integer
            Dim verticalEnd As Integer
            Dim pathType As RegionPathTypes = RegionPathTypes.Turned

            'Contruire le path.
            Dim vPath As New RegionPath(m_Region, Me)

            'Enregistrer les directions.
            vPath.Direction(PointPositions.From) = directionFrom
            vPath.Direction(PointPositions.To) = directionTo

            'chain que l'on peut parcourir horizontalement
            Me.SetInterval(vPath, startIndex, endIndex)

            ' The span is oriented by the setpoint: at or left of startIndex the search runs start
            ' to end, at or right of endIndex it runs end to start. With span 3 to 9, setpoint 1
            ' gives 3 to 9, setpoint 12 gives 9 to 3, and setpoint 6 selects the vertical branch.
            Select Case setpoint
                Case Is <= startIndex
                    minHorizontalPoint = startIndex
                    maxHorizontalPoint = endIndex
                Case Is >= endIndex
                    minHorizontalPoint = endIndex
                    maxHorizontalPoint = startIndex
                Case Else
                    pathType = RegionPathTypes.Vertical
            End Select

            If pathType = RegionPathTypes.Vertical Then
                ' The entry row is the upper bound for a Bottom entry and the lower bound
                ' otherwise; the exit row follows the same rule for directionTo.
                verticalStart = IIf(directionFrom = Sides.Bottom, verticalUpperBound, verticalLowerBound)
                verticalEnd = IIf(directionTo = Sides.Bottom, verticalUpperBound, verticalLowerBound)
                vPath.PointIndex(PointPositions.From) = New Point(indexFrom, verticalStart)

                ' Limit row of the input column from the entry row toward the exit row; reaching
                ' exactly verticalEnd gives a straight run, and any other non-negative value is
                ' where the sideways turn search begins.
                Dim turnHeight As Integer = m_Fields.GetMaxIndexVertical(indexFrom, verticalStart, verticalEnd)

                If turnHeight >= 0 Then
                    If turnHeight = verticalEnd Then
                        vPath.PointIndex(PointPositions.To) = New Point(indexFrom, verticalEnd)
                    Else
                        ' GetTurnPointForVerticalPath returns (column, row), unlike the turn
                        ' searches in the other branch, which return (row, column); Turn is stored
                        ' as given and To drops from that column to the exit row.
                        Dim p As Point = GetTurnPointForVerticalPath(verticalStart, turnHeight, verticalEnd, startIndex, endIndex, indexFrom)
                        ' Both coordinates must be strictly positive, so a result in column 0 or
                        ' row 0 counts as not found along with the (-1, -1) failure value.
                        If p.X > 0 AndAlso p.Y > 0 Then
                            pathType = RegionPathTypes.VerticalWithTurn
                            vPath.PointIndex(PointPositions.Turn) = New Point(p.X, p.Y)
                            vPath.PointIndex(PointPositions.To) = New Point(p.X, verticalEnd)
                        Else
                            pathType = RegionPathTypes.NoPathFound
                        End If
                    End If
                Else
                    pathType = RegionPathTypes.NoPathFound
                End If

            Else
                verticalStart = IIf(directionFrom = Sides.Bottom, verticalUpperBound, verticalLowerBound)
                verticalEnd = IIf(directionTo = Sides.Bottom, verticalUpperBound, verticalLowerBound)
                'Trouver un passage
                Dim p As Point
                ' The row bounds are passed low-then-high; GetUPath and GetVPathWithTurn reorder
                ' them for the entry side themselves.
                If directionFrom = directionTo Then
                    p = GetUPath(indexFrom, minHorizontalPoint, maxHorizontalPoint, verticalLowerBound, verticalUpperBound, directionFrom)
                Else
                    p = GetVPathWithTurn(indexFrom, minHorizontalPoint, maxHorizontalPoint, verticalLowerBound, verticalUpperBound, directionFrom)
                End If
                ' p is (row, column): Turn goes on the input column at row p.X and To drops from
                ' column p.Y to the exit row. Here zero coordinates are accepted and only negative
                ' ones fail.
                If p.X >= 0 AndAlso p.Y >= 0 Then
                    vPath.PointIndex(PointPositions.From) = New Point(indexFrom, verticalStart)
                    vPath.PointIndex(PointPositions.Turn) = New Point(indexFrom, p.X)
                    vPath.PointIndex(PointPositions.To) = New Point(p.Y, verticalEnd)
                    pathType = IIf(directionFrom = directionTo, RegionPathTypes.UTurn, RegionPathTypes.VerticalWithTurn)

                Else
                    pathType = RegionPathTypes.NoPathFound
                End If
            End If
            vPath.TypeIndex = pathType
            Return vPath

        End Function
        ''' <summary>
        ''' Uses the region's own row bounds as set by InitializeAvailability.
        ''' </summary>
        Public Function GetPathDefinition(ByVal indexFrom As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal setpoint As Integer,
        ByVal directionFrom As Sides, ByVal directionTo As Sides) As RegionPath
            Return GetPathDefinition(indexFrom, startIndex, endIndex, setpoint, m_VerticalLowerBoundIndex, m_VerticalUpperBoundIndex, directionFrom, directionTo)
        End Function

        ''' <summary>
        ''' Finds where a blocked vertical run can step sideways: walking rows from the blocking row
        ''' back toward the entry row, it looks left of the setpoint column and then right of it for
        ''' a column whose vertical run from that row to outVerticalIndex is available. Returns
        ''' (column, row) of the first hit, or (-1, -1).
        ''' </summary>
        Private Function GetTurnPointForVerticalPath(ByVal startVerticalIndex As Integer, ByVal endVerticalIndex As Integer, ByVal outVerticalIndex As Integer,
                                              ByVal startHorizontalIndex As Integer, ByVal endHorizontalIndex As Integer, ByVal setpoint As Integer) As Point
            Dim iBefore As Integer = setpoint - 1
            Dim iAfter As Integer = setpoint + 1

            If startHorizontalIndex > endHorizontalIndex Then
                Dim tmp As Integer = startHorizontalIndex
                startHorizontalIndex = endHorizontalIndex
                endHorizontalIndex = tmp
            End If
            ' Rows are visited from endVerticalIndex, where the input column stops, toward
            ' startVerticalIndex, so turns closest to the blockage are tried first.
            For vertical As Integer = endVerticalIndex To startVerticalIndex Step IIf(endVerticalIndex <= startVerticalIndex, 1, -1)
                If iBefore >= startHorizontalIndex Then
                    'Prendre l'index maximal pour le vertical exploré.
                    Dim hLeft As Integer = m_Fields.GetMaxIndexHorizontal(vertical, setpoint, startHorizontalIndex)
                    ' hLeft is the limit reachable leftward along this row from the setpoint;
                    ' columns from iBefore down to hLeft are tested, nearest the setpoint first.
                    ' With setpoint 5 and hLeft 2, columns 4, 3 and 2 are tested.
                    If hLeft >= 0 AndAlso hLeft <= iBefore Then
                        For i As Integer = iBefore To hLeft Step -1
                            If m_Fields.IsVerticalAvailable(i, vertical, outVerticalIndex) Then
                                Return New Point(i, vertical)
                            End If
                        Next
                        ' Moving iBefore past hLeft means later rows only test columns beyond
                        ' those already tried; with hLeft 2 the next row starts at column 1, and
                        ' once iBefore drops below startHorizontalIndex the left side is no longer
                        ' searched.
                        iBefore = hLeft - 1
                    End If
                End If

                If iAfter <= endHorizontalIndex Then
                    'Prendre l'index maximal pour le vertical exploré.
                    Dim hRight As Integer = m_Fields.GetMaxIndexHorizontal(vertical, setpoint, endHorizontalIndex)
                    ' Mirror of the left search: columns from iAfter up to hRight are tested, then
                    ' iAfter moves to hRight + 1 so later rows continue beyond them.
                    If hRight >= iAfter Then
                        For i As Integer = iAfter To hRight Step 1
                            If m_Fields.IsVerticalAvailable(i, vertical, outVerticalIndex) Then
                                Return New Point(i, vertical)
                            End If
                        Next
                        iAfter = hRight + 1
                    End If
                End If
            Next
            Return New Point(-1, -1)
        End Function

        ''' <summary>
        ''' Walks rows from inIndex toward each of two rows for the first row whose horizontal run
        ''' spans the region's full column range, then keeps the one nearer inIndex. X counts how
        ''' many directions found a row (0, 1 or 2); when neither does, both Points keep their
        ''' default (0, 0), so Y is 0.
        ''' </summary>
        Private Function GetOutIndexForVerticalPath(ByVal inIndex As Integer, ByVal outStartIndex As Integer, ByVal outEndIndex As Integer) As Point
            Dim availableIndexStart As Point
            For i As Integer = inIndex To outStartIndex Step IIf(inIndex <= outStartIndex, 1, -1)
                If m_Fields.IsVerticalAvailable(i, m_HorizontalLowerBoundIndex, m_HorizontalUpperBoundIndex) Then
                    availableIndexStart.X = 1
                    availableIndexStart.Y = i
                    Exit For
                End If
            Next

            Dim availableIndexEnd As Point
            For i As Integer = inIndex To outEndIndex Step IIf(inIndex <= outEndIndex, 1, -1)
                If m_Fields.IsVerticalAvailable(i, m_HorizontalLowerBoundIndex, m_HorizontalUpperBoundIndex) Then
                    availableIndexEnd.X = 1
                    availableIndexEnd.Y = i
                    Exit For
                End If
            Next

            availableIndexStart.Y = GetValidNearestValue(availableIndexStart, availableIndexEnd, inIndex)
            availableIndexStart.X += availableIndexEnd.X
            Return availableIndexStart
        End Function

        ''' <summary>
        ''' Merges two search results of the form (found flag, index). When both were found it
        ''' returns the index nearer the setpoint, preferring p1 on a tie; when only p1 was found it
        ''' returns p1.Y; otherwise it returns p2.Y, the failed search's fallback index if neither
        ''' succeeded. With setpoint 5, p1.Y 3 and p2.Y 8 the distances are 2 and 3, giving 3.
        ''' </summary>
        Public Function GetValidNearestValue(ByVal p1 As Point, ByVal p2 As Point, setpoint As Integer) As Integer
            If p1.X > 0 AndAlso p2.X > 0 Then
                'Prendre le plus proche.
                If Math.Abs(setpoint - p1.Y) <= Math.Abs(setpoint - p2.Y) Then
                    Return p1.Y
                Else
                    Return p2.Y
                End If
            ElseIf p1.X > 0 Then
                Return p1.Y
            Else
                Return p2.Y
            End If
        End Function

        ''' <summary>
        ''' Uses the region's full column range, so the search is centred on the region's middle
        ''' column.
        ''' </summary>
        Friend Function GetAvailableIndexHorizontal(ByVal startHeightIndex As Integer, ByVal endHeightIndex As Integer) As Point
            Return GetAvailableIndexHorizontal(startHeightIndex, endHeightIndex,
                                               m_HorizontalLowerBoundIndex, m_HorizontalUpperBoundIndex)
        End Function

        ''' <summary>
        ''' Searches the columns between startWidthIndex and endWidthIndex for one whose vertical
        ''' run between the two heights is available, starting from the middle column and favouring
        ''' the nearest hit; the result is (number of directions that succeeded, column).
        ''' </summary>
        Friend Function GetAvailableIndexHorizontal(ByVal startHeightIndex As Integer, ByVal endHeightIndex As Integer, ByVal startWidthIndex As Integer, ByVal endWidthIndex As Integer) As Point
            ' Midpoint by integer division: columns 4 to 10 give 4 + 6 \ 2 = 7.
            Dim setpoint As Integer = startWidthIndex + ((endWidthIndex - startWidthIndex) \ 2)
            Select Case setpoint
                Case Is <= startWidthIndex
                    ' The midpoint lands on an end when the ends are equal or adjacent, or when
                    ' startWidthIndex > endWidthIndex; a single ascending scan is then made, which
                    ' for a reversed range tests no column and returns (0, startWidthIndex).
                    Return GetAvailableIndexHorizontal(startWidthIndex, endWidthIndex, 1, startHeightIndex, endHeightIndex)
                Case Is >= endWidthIndex
                    Return GetAvailableIndexHorizontal(startWidthIndex, endWidthIndex, 1, startHeightIndex, endHeightIndex)
                Case Else
                    ' The midpoint column is tested by both scans. With columns 4 to 10, hits at 6
                    ' on the left and 9 on the right lie 1 and 2 from the midpoint 7, so column 6
                    ' is returned with X = 2.
                    Dim left As Point = GetAvailableIndexHorizontal(setpoint, startWidthIndex, -1, startHeightIndex, endHeightIndex)
                    Dim right As Point = GetAvailableIndexHorizontal(setpoint, endWidthIndex, 1, startHeightIndex, endHeightIndex)

                    left.Y = GetValidNearestValue(left, right, setpoint)
                    left.X += right.X

                    Return left
            End Select
        End Function

        ''' <summary>
        ''' Row counterpart of the five-argument column scan: walks rows with the given step and
        ''' returns (1, row) for the first row whose horizontal run between the two columns is
        ''' available, or (0, startHeightIndex).
        ''' </summary>
        Friend Function GetAvailableIndexVertical(ByVal startWidthIndex As Integer, ByVal endWidthIndex As Integer, ByVal stepWidthvalue As Integer, ByVal startHeightIndex As Integer, ByVal endHeightIndex As Integer, ByVal stepHeightValue As Integer) As Point
            For i As Integer = startHeightIndex To endHeightIndex Step stepHeightValue
                If IsHorizontalAvailable(i, startWidthIndex, endWidthIndex) Then
                    Return New Point(1, i)
                End If
            Next
            Return New Point(0, startHeightIndex)
        End Function

        ''' <summary>
        ''' Searches the region's rows outward from the middle row for a row with an available
        ''' horizontal run between the two columns, merging the two directions with the same rules
        ''' as the column search.
        ''' </summary>
        Friend Function GetAvailableIndexVertical(ByVal startWidthIndex As Integer, ByVal endWidthIndex As Integer) As Point

            Dim verticalLowerBound As Integer = m_VerticalLowerBoundIndex
            Dim verticalUpperBound As Integer = m_VerticalUpperBoundIndex

            Dim directionHorizontalIndex As Integer = IIf(startWidthIndex <= endWidthIndex, 1, -1)

            ' With row bounds 2 and 5 the midpoint is 2 + 3 \ 2 = 3, so rows 3, 2 and then 3, 4, 5
            ' are scanned.
            Dim setpoint As Integer = verticalLowerBound + ((verticalUpperBound - verticalLowerBound) \ 2)
            Select Case setpoint
                Case Is <= verticalLowerBound
                    Return GetAvailableIndexVertical(startWidthIndex, endWidthIndex, directionHorizontalIndex, verticalLowerBound, verticalUpperBound, 1)
                Case Is >= verticalUpperBound
                    Return GetAvailableIndexVertical(startWidthIndex, endWidthIndex, directionHorizontalIndex, verticalLowerBound, verticalUpperBound, 1)
                Case Else
                    Dim top As Point = GetAvailableIndexVertical(startWidthIndex, endWidthIndex, directionHorizontalIndex, setpoint, verticalLowerBound, -1)
                    Dim bottom As Point = GetAvailableIndexVertical(startWidthIndex, endWidthIndex, directionHorizontalIndex, setpoint, verticalUpperBound, 1)

                    top.Y = GetValidNearestValue(top, bottom, setpoint)
                    top.X += bottom.X
                    Return top
            End Select
        End Function

        ''' <summary>
        ''' Walks columns with the given step and returns (1, column) for the first one whose
        ''' vertical run between the two rows is available, or (0, startWidthIndex); a step whose
        ''' sign opposes the range tests no column.
        ''' </summary>
        Friend Function GetAvailableIndexHorizontal(ByVal startWidthIndex As Integer, ByVal endWidthIndex As Integer, ByVal stepWidthValue As Integer, ByVal startHeightIndex As Integer, ByVal endHeightIndex As Integer) As Point
            For i As Integer = startWidthIndex To endWidthIndex Step stepWidthValue
                If IsVerticalAvailable(i, startHeightIndex, endHeightIndex) Then
                    Return New Point(1, i)
                End If
            Next
            Return New Point(0, startWidthIndex)
        End Function

        ''' <summary>
        ''' These forward to m_Fields with the argument order (fixed index, run start, run end).
        ''' </summary>
        Private Function IsHorizontalAvailable(ByVal index As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Boolean
            Return m_Fields.IsHorizontalAvailable(index, startIndex, endIndex)
        End Function

        Private Function IsVerticalAvailable(ByVal index As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Boolean
            Return m_Fields.IsVerticalAvailable(index, startIndex, endIndex)
        End Function

        ''' <summary>
        ''' Builds a turned path from two points without consulting the grid: the turn takes From's
        ''' X and To's Y. Values go through the RegionPath default indexer rather than PointIndex.
        ''' </summary>
        Friend Function GetTurnPathByData(ByVal pointFrom As Point, ByVal pointTo As Point) As RegionPath
            Dim path As New RegionPath(m_Region, Me)
            path(PointPositions.From) = pointFrom      'Point d'entrée.
            path(PointPositions.To) = pointTo          'Point de sortie.
            path(PointPositions.Turn) = New Point(pointFrom.X, pointTo.Y)
            path.TypeIndex = RegionPathTypes.Turned
            Return path
        End Function
#End Region

        ''' <summary>
        ''' Builds a horizontal path between two points, adding one turn when their Y values differ
        ''' by 4 or more.
        ''' </summary>
        Public Function GetHorizontalPath(ByVal pointFrom As Point, ByVal pointTo As Point) As RegionPath
            Dim path As New RegionPath(m_Region, Me)
            path(PointPositions.From) = pointFrom      'Point d'entrée.
            path(PointPositions.To) = pointTo          'Point de sortie.
            'Ligne droite si Abs(pointFrom.Y - pointTo.Y) < 4
            If Math.Abs(pointFrom.Y - pointTo.Y) < 4 Then
                path.TypeIndex = RegionPathTypes.Horizontal
            Else
                'Dans le cas contraire, un turn est nécessaire, déterminer à quel index dans le region Path.
                Dim indexWay As Point = GetAvailableIndexHorizontal(path.PointIndex(PointPositions.From).Y, path.PointIndex(PointPositions.To).Y)
                ' The row indices read back from PointIndex bound the vertical segment, and the
                ' column is searched across the whole region from its middle; X greater than 0
                ' means at least one direction found a column.
                If indexWay.X > 0 Then
                    ' Both coordinates of the turn receive the found column, so X no longer
                    ' carries the found count after this line.
                    indexWay.X = indexWay.Y
                    path.PointIndex(PointPositions.Turn) = indexWay
                    path.TypeIndex = RegionPathTypes.HorizontalWithTurn
                Else
                    path.TypeIndex = RegionPathTypes.NoPathFound
                End If
            End If
            Return path
        End Function
        ''' <summary>
        ''' Builds a pixel polyline between the output and input ports, listed from the input end:
        ''' two points when the ports are within 4 pixels vertically, four points with one vertical
        ''' jog when a free column lies between the ports' used areas, or six points with two jogs
        ''' otherwise. If every search fails, the one-element array created first is returned.
        ''' </summary>
        Public Function GetHorizontalPath(ByVal iPort As InputPort, ByVal oPort As OutputPort) As PointF()
            Dim path(0) As PointF
            Dim start As Point = oPort.LocationForLink
            Dim arrival As Point = iPort.LocationForLink

            ' This test uses <= 4 while the RegionPath overload uses < 4, so a difference of
            ' exactly 4 pixels gives a straight segment here.
            If Math.Abs(start.Y - arrival.Y) <= 4 Then
                Return {iPort.LocationForLink, oPort.LocationForLink}
            End If

            'Trouver un index horizontal à partir du point de départ au point d'arrivée.
            Dim limitedRegion As Rectangle = New Rectangle(start.X,
                                    IIf(start.Y <= arrival.Y, start.Y, arrival.Y),
                                    Math.Abs(start.X - arrival.X),
                                    Math.Abs(start.Y - arrival.Y))

            ' Search window: from the output port's X across the horizontal distance to the input
            ' port, and vertically between the ports widened by 24 pixels on each side. Output at
            ' (100, 40) and input at (300, 200) give (100, 40, 200, 160), then (100, 16, 200, 208)
            ' before conversion to indices.
            limitedRegion.Y -= 24
            limitedRegion.Height += 48
            limitedRegion = m_GlobalManager.Fields.GetIndexRectangle(limitedRegion)

            'Trouver l'index à expandre si démarrage a droite ou vers la gauche.
            start = m_GlobalManager.Fields.GetIndexPoint(start)
            arrival = m_GlobalManager.Fields.GetIndexPoint(arrival)
            ' RightMax is the limit of the output row toward the window's right edge, starting
            ' just past the columns the output port already uses; it is raised to start.X +
            ' MaxUsedIndex when the limit is lower.
            Dim RightMax As Integer = m_GlobalManager.Fields.GetMaxIndexHorizontal(start.Y, start.X + oPort.MaxUsedIndex + 1,
                                                                      limitedRegion.X + limitedRegion.Width)

            If RightMax < start.X + oPort.MaxUsedIndex Then RightMax = start.X + oPort.MaxUsedIndex

            ' LeftMax is the matching limit on the input row, toward the window's left edge from
            ' just before the input port's used columns.
            Dim LeftMax As Integer = m_GlobalManager.Fields.GetMaxIndexHorizontal(arrival.Y, arrival.X - iPort.MaxUsedIndex - 1,
                                                                      limitedRegion.X)
            ' A negative limit means the input row has no run, and LeftMax falls back to arrival.X
            ' - MaxUsedIndex.
            If LeftMax < 0 Then
                LeftMax = arrival.X - iPort.MaxUsedIndex
            End If

            ' When the two ranges overlap, a single vertical jog is searched in [LeftMax,
            ' RightMax] from its middle outward, between the two port rows.
            If LeftMax <= RightMax Then
                Dim i As Point = GetAvailableIndexHorizontal(start.Y, arrival.Y, LeftMax, RightMax)
                If i.X > 0 Then
                    ' Points are input, (column, input Y), (column, output Y), output; only the
                    ' column is converted back to pixels.
                    path = New PointF(3) {}
                    path(0) = iPort.LocationForLink
                    path(3) = oPort.LocationForLink
                    path(1).X = m_GlobalManager.Fields.GetValueByIndexWidth(i.Y)
                    path(1).Y = path(0).Y
                    path(2).X = path(1).X
                    path(2).Y = path(3).Y
                    Return path
                End If

            End If
            ' Otherwise two jogs are tried with GetVPathWithTurn inside the window: the entry side
            ' is Top when the output row index is smaller and Bottom otherwise, with the window's
            ' near and far rows as start and end.
            Dim newDirection As Sides = IIf(start.Y < arrival.Y, Sides.Top, Sides.Bottom)
            Dim newStartVIndex As Integer = IIf(newDirection = Sides.Top, limitedRegion.Y, limitedRegion.Y + limitedRegion.Height)
            Dim newEndVIndex As Integer = IIf(newDirection = Sides.Bottom, limitedRegion.Y, limitedRegion.Y + limitedRegion.Height)
            'Start Horizontalement.
            For i As Integer = start.X To RightMax
                ' Each column from the output port to RightMax is tried as the leg leaving the
                ' output row; GetVPathWithTurn returns (row, column) of the crossing segment
                ' toward the input side.
                Dim pathIndex As Point = GetVPathWithTurn(i, LeftMax, arrival.X, newStartVIndex, newEndVIndex, newDirection)
                ' A zero row or column counts as failure here along with (-1, -1); And evaluates
                ' both comparisons.
                If pathIndex.X > 0 And pathIndex.Y > 0 Then
                    ' Six points from the input end: input, (crossing column, input Y), (crossing
                    ' column, crossing row), (column i, crossing row), (column i, output Y),
                    ' output, with each index converted back to pixels.
                    path = New PointF(5) {}
                    path(0) = iPort.LocationForLink
                    path(5) = oPort.LocationForLink
                    path(4).X = m_GlobalManager.Fields.GetValueByIndexWidth(i)
                    path(4).Y = path(5).Y
                    path(3).X = path(4).X
                    path(3).Y = m_GlobalManager.Fields.GetValueByIndexHeight(pathIndex.X)
                    path(2).X = m_GlobalManager.Fields.GetValueByIndexWidth(pathIndex.Y)
                    path(2).Y = path(3).Y
                    path(1).X = path(2).X
                    path(1).Y = path(0).Y
                    Return path
                End If
            Next
            ' Reached when no column works; path is still the one-element array created first,
            ' holding a default point.
            Return path
        End Function

#End Region
#Region "Cases possibles"

#Region "GetPathUTurn"
        ''' <summary>
        ''' Picks the U-path variant by which side of output.Left the input column lies, then clears
        ''' the Unoccupied and ContourOccupied flags so only the shape type reaches GetRegionPath.
        ''' </summary>
        Private Function GetUPathAtTop(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes
            If input.Left < output.Left Then
                Return GetUPathAtTopFromLeftToRight(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
            Else
                Return GetUPathAtTopFromRightToLeft(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
            End If
        End Function

        Private Function GetUPathAtBottom(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes
            If input.Left < output.Left Then
                Return GetUPathAtBottomFromLeftToRight(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
            Else
                Return GetUPathAtBottomFromRightToLeft(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
            End If
        End Function

        ''' <summary>
        ''' U path at the top for an input column at or right of output.Left. Three searches run in
        ''' turn, each returning at the first Unoccupied position and otherwise keeping the first
        ''' ContourOccupied one: turn rows between the input bounds crossing toward the output span,
        ''' then rows along the output's right column, then rows along its left column. Points are
        ''' (column, row), with result(2) on output.Top.
        ''' </summary>
        Private Function GetUPathAtTopFromRightToLeft(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim IndexAvailableForUPath As Integer       'Si une colonne complète existe (sans interruption de contour) le port d'entré et un fork entraine utilisé.

            ' IndexAvailableForUPath receives the limit of the input column from input.LowerBound
            ' toward input.SupperBound; it caps the rows of every later search in this method.
            Dim vAvailability As Fields.Availability = Fields.Availability.Unoccupied
            Dim rightTurn As Integer                   'Index recherché a partir de droite et de gauche.
            Dim rightResult As Point                  'Résultat recherché a partir de droite et de gauche.
            Dim rightHorizontal As Integer
            Dim leftHorizontal As Integer
            'Déterminer si une ligne complète est disponible entre le port d'entrée et les boundes suppérieur et inférieur de la région de sortie.

            If Not m_Fields.GetMaxIndexVertical(input.Left, input.LowerBound, input.SupperBound, IndexAvailableForUPath, vAvailability) Then
                Return RegionPathTypes.NoPathFound
            End If

            Dim useRightHorizontal As Boolean = False                  'Marque si le port inférieur à pu être utilisé à doite


            ' Turn rows come from PointManager.GetIndexArray over input.LowerBound to
            ' IndexAvailableForUPath. For each row, rightTurn is the limit of the run from the
            ' input column toward output.Left + 1; a limit at or above output.Right leaves no
            ' column inside the span, and the row is skipped.
            For Each uTurn As Integer In PointManager.GetIndexArray(input.LowerBound, IndexAvailableForUPath, True, False)
                If m_Fields.GetMaxIndexHorizontal(uTurn, input.Left, output.Left + 1, rightTurn, vAvailability, rightHorizontal) Then
                    If rightTurn >= output.Right Then Continue For

                    'Trouver différentes limites verticals acceptables pour ce Uturn.
                    Dim maxIndex As Integer = CInt(IIf(Math.Abs(rightTurn - m_Fields.HorizontalLowerBound) < 3, output.Right, (output.Right - 1 + rightTurn) / 2.0))

                    ' maxIndex bounds the candidate columns: when rightTurn lies within 3 of the
                    ' grid's lower horizontal bound the span up to output.Right is allowed,
                    ' otherwise the midpoint (output.Right - 1 + rightTurn) / 2 rounded by CInt,
                    ' which rounds halves to even. With output.Right 13, rightTurn 4 gives 8 and
                    ' rightTurn 5 gives 8.5, rounded to 8.
                    For Each vTurn As Integer In PointManager.GetIndexArray(rightTurn, output.Right - 1, maxIndex)

                        ' Tests the vertical leg from the turn row to output.Top in column vTurn:
                        ' Unoccupied returns at once, ContourOccupied is kept only when no
                        ' fallback exists yet, and Occupied is passed over.
                        Dim upState As Fields.Availability = m_Fields.GetVerticalAvailability(vTurn, uTurn, output.Top)
                        Select Case upState
                            Case Fields.Availability.Unoccupied
                                'Une position libre a été trouvée.
                                result(1) = New Point(vTurn, uTurn)
                                result(2) = New Point(vTurn, output.Top)
                                Return RegionPathTypes.UTurn
                            Case Fields.Availability.ContourOccupied
                                'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                                'La première trouvée guarantie la distance la plus courte.
                                If Not useRightHorizontal Then
                                    useRightHorizontal = True
                                    rightResult = New Point(vTurn, uTurn)
                                End If
                        End Select

                    Next
                End If
            Next
            'Use contour position.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult  'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Top)   'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher sur le côté droit.
            If Not m_Fields.GetMaxIndexVertical(output.Right, output.Top, output.Bottom, rightHorizontal, vAvailability) Then
                rightHorizontal = -1
            Else
                ' Rows descend from the smaller of the right column's limit and the input limit to
                ' output.Top, testing the run between output.Right and the input column. Reaching
                ' this point means no fallback has been kept, so the first ContourOccupied row
                ' here becomes it.
                For vR As Integer = Math.Min(rightHorizontal, IndexAvailableForUPath) To output.Top Step -1
                    Dim horizontalstate As Fields.Availability = m_Fields.GetHorizontalAvailability(vR, output.Right, input.Left)
                    Select Case horizontalstate
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Right, vR)
                            result(2) = New Point(output.Right, output.Top)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Right, vR)
                            End If
                    End Select
                Next
            End If
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult             'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Top)     'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher vers la gauche.
            If m_Fields.GetMaxIndexVertical(output.Left, output.Top, output.Bottom, leftHorizontal, vAvailability) Then
                ' The left column search stops at rightHorizontal + 1 when the right search ran,
                ' or at output.Top when it did not (rightHorizontal is -1), so it only covers rows
                ' above the right column's limit.
                For vL As Integer = Math.Min(leftHorizontal, IndexAvailableForUPath) To IIf(rightHorizontal = -1, output.Top, rightHorizontal + 1) Step -1
                    Select Case m_Fields.GetHorizontalAvailability(vL, output.Left, input.Left)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Left, vL)
                            result(2) = New Point(output.Left, output.Top)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Left, vL)
                            End If
                    End Select
                Next
            End If
            ' Dernière position utilisée possible.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult             'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Top)   'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            Return RegionPathTypes.NoPathFound
        End Function
        ''' <summary>
        ''' Mirror of the right-to-left variant for an input column left of output.Left: runs head
        ''' toward output.Right - 1, a limit at or below output.Left skips the row, candidate
        ''' columns lie between output.Left + 1 and leftTurn, and the output's left column is
        ''' searched before its right one.
        ''' </summary>
        Private Function GetUPathAtTopFromLeftToRight(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim IndexAvailableForUPath As Integer       'Si une colonne complète existe (sans interruption de contour) le port d'entré et un fork entraine utilisé.

            Dim vAvailability As Fields.Availability = Fields.Availability.Unoccupied
            Dim leftTurn As Integer                   'Index recherché a partir de droite et de gauche.
            Dim rightResult As Point                  'Résultat recherché a partir de droite et de gauche.
            Dim rightHorizontal As Integer
            Dim leftHorizontal As Integer
            'Déterminer si une ligne complète est disponible entre le port d'entrée et les boundes suppérieur et inférieur de la région de sortie.

            If Not m_Fields.GetMaxIndexVertical(input.Left, input.LowerBound, input.SupperBound, IndexAvailableForUPath, vAvailability) Then
                Return RegionPathTypes.NoPathFound
            End If

            Dim useRightHorizontal As Boolean = False                  'Marque si le port inférieur à pu être utilisé à doite


            For Each uTurn As Integer In PointManager.GetIndexArray(input.LowerBound, IndexAvailableForUPath, True, False)
                If m_Fields.GetMaxIndexHorizontal(uTurn, input.Left, output.Right - 1, leftTurn, vAvailability, leftHorizontal) Then
                    If leftTurn <= output.Left Then Continue For
                    'Trouver différentes limites verticals acceptables pour ce Uturn.
                    Dim maxIndex As Integer = CInt(IIf(Math.Abs(leftTurn - m_Fields.HorizontalUpperBound) < 3, output.Left, (output.Left + 1 + leftTurn) / 2.0))

                    ' Here the near-edge test uses the grid's upper horizontal bound and the
                    ' midpoint (output.Left + 1 + leftTurn) / 2; with output.Left 3 and leftTurn
                    ' 14 that is 9.
                    For Each vTurn As Integer In PointManager.GetIndexArray(output.Left + 1, leftTurn, maxIndex)

                        Dim upState As Fields.Availability = m_Fields.GetVerticalAvailability(vTurn, uTurn, output.Top)
                        Select Case upState
                            Case Fields.Availability.Unoccupied
                                'Une position libre a été trouvée.
                                result(1) = New Point(vTurn, uTurn)
                                result(2) = New Point(vTurn, output.Top)
                                Return RegionPathTypes.UTurn
                            Case Fields.Availability.ContourOccupied
                                'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                                'La première trouvée guarantie la distance la plus courte.
                                If Not useRightHorizontal Then
                                    useRightHorizontal = True
                                    rightResult = New Point(vTurn, uTurn)
                                End If
                        End Select

                    Next
                End If
            Next
            'Use contour position.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult  'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Top)   'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher sur le côté gauche.
            If Not m_Fields.GetMaxIndexVertical(output.Left, output.Top, output.Bottom, leftHorizontal, vAvailability) Then
                leftHorizontal = -1
            Else
                ' Left column rows descend from the smaller of its limit and the input limit to
                ' output.Top, testing the run between the input column and output.Left.
                For vL As Integer = Math.Min(leftHorizontal, IndexAvailableForUPath) To output.Top Step -1
                    Dim horizontalstate As Fields.Availability = m_Fields.GetHorizontalAvailability(vL, input.Left, output.Left)
                    Select Case horizontalstate
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Left, vL)
                            result(2) = New Point(output.Left, output.Top)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Left, vL)
                            End If
                    End Select
                Next
            End If
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult             'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Top)     'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher vers la droite.
            If m_Fields.GetMaxIndexVertical(output.Right, output.Top, output.Bottom, rightHorizontal, vAvailability) Then
                ' The right column search stops at leftHorizontal + 1, or at output.Top when the
                ' left search did not run.
                For vR As Integer = Math.Min(rightHorizontal, IndexAvailableForUPath) To If(leftHorizontal = -1, output.Top, leftHorizontal + 1) Step -1
                    Select Case m_Fields.GetHorizontalAvailability(vR, input.Left, output.Right)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Right, vR)
                            result(2) = New Point(output.Right, output.Top)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Right, vR)
                            End If
                    End Select
                Next
            End If
            ' Dernière position utilisée possible.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult             'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Top)    'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            Return RegionPathTypes.NoPathFound
        End Function
        ''' <summary>
        ''' Bottom counterpart of the top right-to-left U path: the input column is measured from
        ''' input.SupperBound toward input.LowerBound, the vertical legs end on output.Bottom, and
        ''' the side searches walk rows in ascending order from the larger of the column limit and
        ''' the input limit toward output.Bottom.
        ''' </summary>
        Private Function GetUPathAtBottomFromRightToLeft(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim IndexAvailableForUPath As Integer       'Si une colonne complète existe (sans interruption de contour) le port d'entré et un fork entraine utilisé.

            Dim vAvailability As Fields.Availability = Fields.Availability.Unoccupied
            Dim rightTurn As Integer                   'Index recherché a partir de droite et de gauche.
            Dim rightResult As Point                  'Résultat recherché a partir de droite et de gauche.
            Dim rightHorizontal As Integer

            Dim leftHorizontal As Integer
            'Déterminer si une ligne complète est disponible entre le port d'entrée et les boundes suppérieur et inférieur de la région de sortie.

            If Not m_Fields.GetMaxIndexVertical(input.Left, input.SupperBound, input.LowerBound, IndexAvailableForUPath, vAvailability) Then
                Return RegionPathTypes.NoPathFound
            End If

            Dim useRightHorizontal As Boolean = False                  'Marque si le port inférieur à pu être utilisé à doite


            ' Turn rows span IndexAvailableForUPath to input.SupperBound with the GetIndexArray
            ' flags reversed from the top variant; the sixth argument here is leftHorizontal,
            ' which the left column search assigns again later.
            For Each uTurn As Integer In PointManager.GetIndexArray(IndexAvailableForUPath, input.SupperBound, False, True)
                If m_Fields.GetMaxIndexHorizontal(uTurn, input.Left, output.Left + 1, rightTurn, vAvailability, leftHorizontal) Then
                    If rightTurn >= output.Right Then Continue For

                    'Trouver différentes limites verticals acceptables pour ce Uturn.
                    Dim maxIndex As Integer = CInt(IIf(Math.Abs(rightTurn - m_Fields.HorizontalLowerBound) < 3, output.Right, (output.Right - 1 + rightTurn) / 2.0))

                    For Each vTurn As Integer In PointManager.GetIndexArray(rightTurn, output.Right - 1, maxIndex)
                        Dim upState As Fields.Availability = m_Fields.GetVerticalAvailability(vTurn, uTurn, output.Bottom)
                        Select Case upState
                            Case Fields.Availability.Unoccupied
                                'Une position libre a été trouvée.
                                result(1) = New Point(vTurn, uTurn)
                                result(2) = New Point(vTurn, output.Bottom)
                                Return RegionPathTypes.UTurn
                            Case Fields.Availability.ContourOccupied
                                'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                                'La première trouvée guarantie la distance la plus courte.
                                If Not useRightHorizontal Then
                                    useRightHorizontal = True
                                    rightResult = New Point(vTurn, uTurn)
                                End If
                        End Select

                    Next
                End If
            Next
            'Use contour position.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult  'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Bottom)   'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher sur le côté droit.
            If Not m_Fields.GetMaxIndexVertical(output.Right, output.Bottom, output.Top, rightHorizontal, vAvailability) Then
                rightHorizontal = -1
            Else
                ' Rows ascend from the larger of the right column's limit and the input limit to
                ' output.Bottom, testing the run between output.Right and the input column.
                For vR As Integer = Math.Max(rightHorizontal, IndexAvailableForUPath) To output.Bottom
                    Dim horizontalstate As Fields.Availability = m_Fields.GetHorizontalAvailability(vR, output.Right, input.Left)
                    Select Case horizontalstate
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Right, vR)
                            result(2) = New Point(output.Right, output.Bottom)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Right, vR)
                            End If
                    End Select
                Next
            End If
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult             'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Bottom)   'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher vers la gauche.
            If m_Fields.GetMaxIndexVertical(output.Left, output.Bottom, output.Top, leftHorizontal, vAvailability) Then
                ' Left column rows stop at rightHorizontal - 1, or at output.Bottom when the right
                ' search did not run.
                For vL As Integer = Math.Max(leftHorizontal, IndexAvailableForUPath) To If(rightHorizontal = -1, output.Bottom, rightHorizontal - 1)
                    Select Case m_Fields.GetHorizontalAvailability(vL, output.Left, input.Left)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Left, vL)
                            result(2) = New Point(output.Left, output.Bottom)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Left, vL)
                            End If
                    End Select
                Next
            End If
            ' Dernière position utilisée possible.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult             'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Bottom)  'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            Return RegionPathTypes.NoPathFound
        End Function
        ''' <summary>
        ''' Bottom counterpart of the top left-to-right U path: legs end on output.Bottom, the side
        ''' searches ascend from the larger limit toward output.Bottom, and the left column comes
        ''' first.
        ''' </summary>
        Private Function GetUPathAtBottomFromLeftToRight(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim IndexAvailableForUPath As Integer       'Si une colonne complète existe (sans interruption de contour) le port d'entré et un fork entraine utilisé.

            Dim vAvailability As Fields.Availability = Fields.Availability.Unoccupied
            Dim leftTurn As Integer                   'Index recherché a partir de droite et de gauche.
            Dim rightResult As Point                  'Résultat recherché a partir de droite et de gauche.
            Dim rightHorizontal As Integer
            Dim leftHorizontal As Integer
            'Déterminer si une ligne complète est disponible entre le port d'entrée et les boundes suppérieur et inférieur de la région de sortie.

            If Not m_Fields.GetMaxIndexVertical(input.Left, input.SupperBound, input.LowerBound, IndexAvailableForUPath, vAvailability) Then
                Return RegionPathTypes.NoPathFound
            End If

            Dim useRightHorizontal As Boolean = False                  'Marque si le port inférieur à pu être utilisé à doite


            ' Turn rows span IndexAvailableForUPath to input.SupperBound, and each run heads
            ' toward output.Right - 1 as in the top left-to-right variant.
            For Each uTurn As Integer In PointManager.GetIndexArray(IndexAvailableForUPath, input.SupperBound, False, True)
                If m_Fields.GetMaxIndexHorizontal(uTurn, input.Left, output.Right - 1, leftTurn, vAvailability, leftHorizontal) Then
                    If leftTurn <= output.Left Then Continue For

                    'Trouver différentes limites verticals acceptables pour ce Uturn.
                    Dim maxIndex As Integer = CInt(IIf(Math.Abs(leftTurn - m_Fields.HorizontalUpperBound) < 3, output.Left, (output.Left + 1 + leftTurn) / 2.0))

                    For Each vTurn As Integer In PointManager.GetIndexArray(output.Left + 1, leftTurn, maxIndex)

                        Dim upState As Fields.Availability = m_Fields.GetVerticalAvailability(vTurn, uTurn, output.Bottom)
                        Select Case upState
                            Case Fields.Availability.Unoccupied
                                'Une position libre a été trouvée.
                                result(1) = New Point(vTurn, uTurn)
                                result(2) = New Point(vTurn, output.Bottom)
                                Return RegionPathTypes.UTurn
                            Case Fields.Availability.ContourOccupied
                                'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                                'La première trouvée guarantie la distance la plus courte.
                                If Not useRightHorizontal Then
                                    useRightHorizontal = True
                                    rightResult = New Point(vTurn, uTurn)
                                End If
                        End Select

                    Next
                End If
            Next
            'Use contour position.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult  'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Bottom)   'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher sur le côté gauche.
            If Not m_Fields.GetMaxIndexVertical(output.Left, output.Bottom, output.Top, leftHorizontal, vAvailability) Then
                leftHorizontal = -1
            Else
                ' Left column rows ascend from the larger of its limit and the input limit to
                ' output.Bottom.
                For vL As Integer = Math.Max(leftHorizontal, IndexAvailableForUPath) To output.Bottom
                    Dim horizontalstate As Fields.Availability = m_Fields.GetHorizontalAvailability(vL, input.Left, output.Left)
                    Select Case horizontalstate
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Left, vL)
                            result(2) = New Point(output.Left, output.Bottom)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Left, vL)
                            End If
                    End Select
                Next
            End If
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult  'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Bottom)  'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            'Chercher vers la droite.
            If m_Fields.GetMaxIndexVertical(output.Right, output.Bottom, output.Top, rightHorizontal, vAvailability) Then

                ' Right column rows stop at leftHorizontal - 1, or at output.Bottom when the left
                ' search did not run.
                For vR As Integer = Math.Max(rightHorizontal, IndexAvailableForUPath) To If(leftHorizontal = -1, output.Bottom, leftHorizontal - 1)
                    Select Case m_Fields.GetHorizontalAvailability(vR, input.Left, output.Right)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Right, vR)
                            result(2) = New Point(output.Right, output.Bottom)
                            Return RegionPathTypes.UTurn
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useRightHorizontal Then
                                useRightHorizontal = True
                                rightResult = New Point(output.Right, vR)
                            End If
                    End Select
                Next
            End If
            ' Dernière position utilisée possible.
            If useRightHorizontal Then
                'Aucune position n'est laissée libre.
                result(1) = rightResult             'Point de départ et de sortie pour le 2ème tour du Utrun.
                result(2) = New Point(rightResult.X, output.Bottom)   'Point de sortie.
                Return RegionPathTypes.UTurn
            End If
            Return RegionPathTypes.NoPathFound
        End Function
#End Region

#Region "GetLPath"
        ''' <summary>
        ''' Dispatches the L path by exit side; any side other than Top or Bottom gives NoPathFound.
        ''' </summary>
        Private Function GetLPath(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point(), ByVal direction As Sides) As RegionPathTypes
            Select Case direction
                Case Sides.Top
                    Return GetLPathLeftToTop(output, input, result)
                Case Sides.Bottom
                    Return GetLPathLeftToBottom(output, input, result)
            End Select
            Return RegionPathTypes.NoPathFound
        End Function
        ''' <summary>
        ''' L path from a left entry to the top: the input row is followed from input.Left toward
        ''' output.Right, and a column between output.Left and the run's limit is chosen where the
        ''' vertical leg between output.Top and input.Top is available. A limit left of output.Left
        ''' means the row cannot reach the output span.
        ''' </summary>
        Private Function GetLPathLeftToTop(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim OutVertical As Integer                   'Path vertical de sortie.
            Dim OutHorizontal As Integer                 'Path horizontal de sortie.

            Dim availabilityOut As Fields.Availability = Fields.Availability.Unoccupied
            Dim path As Point                               'Index du point sélectionné pour le tur 
            Dim ContourOccupied As Boolean = False          'Indique que le chemin sélétionner n'est pas libre.

            'Trouver le chemin vers out.
            If Not m_Fields.GetMaxIndexHorizontal(input.Top, input.Left, output.Right, OutHorizontal, availabilityOut, OutVertical) _
                 OrElse OutHorizontal < output.Left Then
                Return RegionPathTypes.NoPathFound
            End If
            ' Candidate columns come from PointManager.GetIndexArray(output.Left, OutHorizontal,
            ' True, False); the first Unoccupied leg returns at once, otherwise the first
            ' ContourOccupied column is kept as the fallback turn.
            Dim indexArray As Integer() = PointManager.GetIndexArray(output.Left, OutHorizontal, True, False)
            For Each horizontalTurn As Integer In indexArray
                Select Case m_Fields.GetVerticalAvailability(horizontalTurn, output.Top, input.Top)
                    Case Fields.Availability.Unoccupied
                        'Une position libre a été trouvée.
                        result(1) = New Point(horizontalTurn, input.Top)
                        result(2) = New Point(horizontalTurn, output.Top)
                        Return RegionPathTypes.Turned
                    Case Fields.Availability.ContourOccupied
                        'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                        'La première trouvée guarantie la distance la plus courte.
                        If Not ContourOccupied Then
                            path = New Point(horizontalTurn, input.Top)
                            ContourOccupied = True
                        End If
                End Select
            Next
            If ContourOccupied Then
                ' Aucune position n'est laissée libre.
                result(1) = path
                result(2) = New Point(path.X, output.Top)
                Return RegionPathTypes.Turned
            End If
            Return RegionPathTypes.NoPathFound
        End Function
        ''' <summary>
        ''' Same as the top variant, with the vertical leg tested from input.Top to output.Bottom
        ''' and result(2) on output.Bottom.
        ''' </summary>
        Private Function GetLPathLeftToBottom(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim OutVertical As Integer                   'Path vertical de sortie.
            Dim OutHorizontal As Integer                 'Path horizontal de sortie.

            Dim availabilityOut As Fields.Availability = Fields.Availability.Unoccupied
            Dim path As Point                               'Index du point sélectionné pour le tur 
            Dim ContourOccupied As Boolean = False          'Indique que le chemin sélétionner n'est pas libre.

            'Trouver le chemin vers out.
            If Not m_Fields.GetMaxIndexHorizontal(input.Top, input.Left, output.Right, OutHorizontal, availabilityOut, OutVertical) _
        OrElse OutHorizontal < output.Left Then
                Return RegionPathTypes.NoPathFound
            End If
            Dim indexArray As Integer() = PointManager.GetIndexArray(output.Left, OutHorizontal, True, False)
            For Each horizontalTurn As Integer In indexArray
                Select Case m_Fields.GetVerticalAvailability(horizontalTurn, input.Top, output.Bottom)
                    ' The empty Occupied case keeps those columns out of Case Else, so the
                    ' fallback takes ContourOccupied and any other availability value.
                    Case Fields.Availability.Occupied
                    Case Fields.Availability.Unoccupied
                        'Une position libre a été trouvée.
                        result(1) = New Point(horizontalTurn, input.Top)
                        result(2) = New Point(horizontalTurn, output.Bottom)
                        Return RegionPathTypes.Turned
                    Case Else
                        'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                        'La première trouvée guarantie la distance la plus courte.
                        If Not ContourOccupied Then
                            path = New Point(horizontalTurn, input.Top)
                            ContourOccupied = True
                        End If
                End Select
            Next
            'Aucune position n'est laissée libre.
            If ContourOccupied Then
                ' Aucune position n'est laissée libre.
                result(1) = path
                result(2) = New Point(path.X, output.Bottom)
                Return RegionPathTypes.Turned
            End If
            Return RegionPathTypes.NoPathFound
        End Function
#End Region

#Region "GetZPath"
        ''' <summary>
        ''' Picks the Z variant by where the input column lies against the output span: left of it,
        ''' right of it, or within it inclusive; the availability flags are stripped before
        ''' returning.
        ''' </summary>
        Private Function GetZPathTopToBottom(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes
            Select Case input.Left
                Case Is < output.Left
                    'Trajet potentiel vers l'index horizontal       
                    Return GetZPathTopToBottomLeftToRight(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case Is > output.Right
                    Return GetZPathTopToBottomRightToLeft(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case Else
                    Return GetZPathTopToBottomVertical(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
            End Select
        End Function
        ''' <summary>
        ''' Bottom-to-top counterpart with the same three-way split and flag stripping.
        ''' </summary>
        Private Function GetZPathBottomToTop(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes
            Select Case input.Left
                Case Is < output.Left
                    'Trajet potentiel vers l'index horizontal       
                    Return GetZPathBottomToTopLeftToRight(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case Is > output.Right
                    Return GetZPathBottomToTopRightToLeft(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case Else
                    Return GetZPathBottomToTopVertical(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
            End Select
        End Function

        ''' <summary>
        ''' Z path from a top entry to a bottom exit when the input column is right of the output
        ''' span. It tries, in order, turn rows crossing from the input column with a vertical leg
        ''' to output.Bottom, then rows along the output's right column, then rows along its left
        ''' column, returning VerticalWithTurn combined with Unoccupied for a free leg or
        ''' ContourOccupied for the kept fallback.
        ''' </summary>
        Private Function GetZPathTopToBottomRightToLeft(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim leftAvailable As Integer
            Dim leftHorizontal As Integer

            Dim rightHorizontal As Integer

            Dim rightVerticalEndFree As Integer              'Signal que la collonne est libre jusq'au bas 
            Dim verticalPath As Integer
            Dim zPath As Integer
            Dim verticalAvailable As Fields.Availability = Fields.Availability.Unoccupied

            'Trouver œ premier point de sortie de droite.
            If Not m_Fields.GetMaxIndexVertical(input.Left, input.LowerBound, input.SupperBound, rightVerticalEndFree, verticalAvailable) Then
                Return RegionPathTypes.NoPathFound
            End If

            Dim useContourAvailable As Boolean = False
            Dim ContourAvailable As Point

            ' isSide is True when input.LowerBound is greater than the grid's reference row; it
            ' and its negation are the two GetIndexArray flags, so the arguments change with which
            ' side of the reference row the input lies.
            Dim isSide As Boolean = input.LowerBound > m_Fields.ReferencePoint.Y
            For Each zTurn As Integer In PointManager.GetIndexArray(input.LowerBound, rightVerticalEndFree, isSide, Not isSide)
                ' A row qualifies when the run from the input column toward output.Left + 1 stops
                ' at or before output.Right, that is inside the output span; candidate columns
                ' then run from that limit with maxIndex computed as in the U paths.
                If m_Fields.GetMaxIndexHorizontal(zTurn, input.Left, output.Left + 1, leftHorizontal, verticalAvailable, rightHorizontal) _
                    AndAlso leftHorizontal <= output.Right Then
                    Dim maxIndex As Integer = CInt(IIf(Math.Abs(leftHorizontal - m_Fields.HorizontalLowerBound) < 3, output.Right, (output.Right - 1 + leftHorizontal) / 2.0))
                    For Each horizontalturn As Integer In PointManager.GetIndexArray(leftHorizontal, output.Right, maxIndex)
                        ' The vertical leg runs from the turn row to output.Bottom in the
                        ' candidate column.
                        Select Case m_Fields.GetVerticalAvailability(horizontalturn, zTurn, output.Bottom)
                            Case Fields.Availability.Unoccupied
                                result(1) = New Point(horizontalturn, zTurn)
                                result(2) = New Point(horizontalturn, output.Bottom)
                                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                            Case Fields.Availability.ContourOccupied
                                If Not useContourAvailable Then
                                    ContourAvailable = New Point(horizontalturn, zTurn)
                                    useContourAvailable = True
                                End If
                        End Select
                    Next
                End If
            Next

            If useContourAvailable Then
                'Ce Zpath ne peut pas se rendre à out sans couper un contour libre.
                result(1) = ContourAvailable
                result(2) = New Point(ContourAvailable.X, output.Bottom)
                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
            End If


            ' Right column fallback: its limit measured from output.Bottom toward output.Top must
            ' not exceed the input column's limit, so that rows from verticalPath to
            ' rightVerticalEndFree exist; each row's run between output.Right and the input column
            ' is tested.
            If m_Fields.GetMaxIndexVertical(output.Right, output.Bottom, output.Top, verticalPath, verticalAvailable) AndAlso verticalPath <= rightVerticalEndFree Then
                For horizontal As Integer = verticalPath To rightVerticalEndFree
                    Select Case m_Fields.GetHorizontalAvailability(horizontal, output.Right, input.Left)
                        Case Fields.Availability.Unoccupied
                            result(1) = New Point(output.Right, horizontal)
                            result(2) = New Point(output.Right, output.Bottom)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Mémoriser une première position si une position libre ne peut pas être utilisée.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Right, horizontal)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    'Ce Zpath ne peut pas se rendre à out sans couper un contour libre.
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Bottom)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            Else
                verticalPath = -1
            End If

            ' A one-column output has no separate left column to try.
            If output.Right = output.Left Then Return RegionPathTypes.NoPathFound

            ' The left column search stops one row before the right column's limit, or at the
            ' input limit when the right search did not run; with verticalPath 7 the last row
            ' tried is 6.
            zPath = IIf(verticalPath = -1, rightVerticalEndFree, verticalPath - 1)
            'Chercher sur le côté gauche.
            If m_Fields.GetMaxIndexVertical(output.Left, output.Bottom, output.Top, leftAvailable, verticalAvailable) Then
                For vR As Integer = leftAvailable To zPath
                    Select Case m_Fields.GetHorizontalAvailability(vR, output.Left, input.Left)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Left, vR)
                            result(2) = New Point(output.Left, output.Bottom)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Left, vR)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    'Ce Zpath ne peut pas se rendre à out sans couper un contour libre.
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Bottom)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            End If

            Return RegionPathTypes.NoPathFound
        End Function


        ''' <summary>
        ''' Left-to-right counterpart: runs head toward output.Right - 1 and must stop at or after
        ''' output.Left, the output's left column is searched before its right one, and both
        ''' GetIndexArray flags receive isSide.
        ''' </summary>
        Private Function GetZPathTopToBottomLeftToRight(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim leftHorizontal As Integer

            Dim rightHorizontal As Integer

            Dim rightVerticalEndFree As Integer              'Signal que la collonne est libre jusq'au bas 
            Dim verticalPath As Integer
            Dim zPath As Integer
            Dim verticalAvailable As Fields.Availability = Fields.Availability.Unoccupied

            'Trouver œ premier point de sortie de droite.
            If Not m_Fields.GetMaxIndexVertical(input.Left, input.LowerBound, input.SupperBound, rightVerticalEndFree, verticalAvailable) Then
                Return RegionPathTypes.NoPathFound
            End If

            Dim useContourAvailable As Boolean = False

            Dim ContourAvailable As Point

            Dim isSide As Boolean = input.LowerBound > m_Fields.ReferencePoint.Y
            For Each zTurn As Integer In PointManager.GetIndexArray(input.LowerBound, rightVerticalEndFree, isSide, isSide)
                If m_Fields.GetMaxIndexHorizontal(zTurn, input.Left, output.Right - 1, leftHorizontal, verticalAvailable, rightHorizontal) _
                    AndAlso leftHorizontal >= output.Left Then

                    ' Candidate columns run from output.Left toward leftHorizontal with
                    ' (output.Left + 1 + leftHorizontal) / 2 as the third argument, without the
                    ' near-edge rule of the other variants; the Double is converted implicitly
                    ' with the same half-to-even rounding.
                    For Each horizontalturn As Integer In PointManager.GetIndexArray(output.Left, leftHorizontal, (output.Left + 1 + leftHorizontal) / 2)
                        Select Case m_Fields.GetVerticalAvailability(horizontalturn, zTurn, output.Bottom)
                            Case Fields.Availability.Unoccupied
                                result(1) = New Point(horizontalturn, zTurn)
                                result(2) = New Point(horizontalturn, output.Bottom)
                                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                            Case Fields.Availability.ContourOccupied
                                If Not useContourAvailable Then
                                    ContourAvailable = New Point(horizontalturn, zTurn)
                                    useContourAvailable = True
                                End If
                        End Select
                    Next
                End If
            Next

            If useContourAvailable Then
                'Ce Zpath ne peut pas se rendre à out sans couper un contour libre.
                result(1) = ContourAvailable
                result(2) = New Point(ContourAvailable.X, output.Bottom)
                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
            End If


            ' Left column fallback: its limit from output.Bottom toward output.Top must not exceed
            ' the input limit, and rows from that limit to the input limit are tested for a run
            ' between the input column and output.Left.
            If m_Fields.GetMaxIndexVertical(output.Left, output.Bottom, output.Top, verticalPath, verticalAvailable) AndAlso verticalPath <= rightVerticalEndFree Then
                For horizontal As Integer = verticalPath To rightVerticalEndFree
                    Select Case m_Fields.GetHorizontalAvailability(horizontal, input.Left, output.Left)
                        Case Fields.Availability.Unoccupied
                            result(1) = New Point(output.Left, horizontal)
                            result(2) = New Point(output.Left, output.Bottom)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Mémoriser une première position si une position libre ne peut pas être utilisée.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Left, horizontal)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    'Ce Zpath ne peut pas se rendre à out sans couper un contour libre.
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Bottom)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            Else
                verticalPath = -1
            End If

            If output.Right = output.Left Then Return RegionPathTypes.NoPathFound

            ' Right column rows stop one before the left column's limit, or at the input limit
            ' when the left search did not run.
            zPath = IIf(verticalPath = -1, rightVerticalEndFree, verticalPath - 1)
            'Chercher sur le côté droit.
            If m_Fields.GetMaxIndexVertical(output.Right, output.Bottom, output.Top, rightHorizontal, verticalAvailable) Then
                For vR As Integer = rightHorizontal To zPath
                    Select Case m_Fields.GetHorizontalAvailability(vR, input.Left, output.Right)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Right, vR)
                            result(2) = New Point(output.Right, output.Bottom)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Right, vR)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    'Ce Zpath ne peut pas se rendre à out sans couper un contour libre.
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Bottom)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            End If

            Return RegionPathTypes.NoPathFound
        End Function
        ''' <summary>
        ''' Z path from a bottom entry to a top exit with the input right of the output span: the
        ''' input column is measured from input.SupperBound toward input.LowerBound, vertical legs
        ''' run between output.Top and the turn row, and the output's right column is searched
        ''' before its left one.
        ''' </summary>
        Private Function GetZPathBottomToTopRightToLeft(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim horizontalPath As Integer
            Dim zPath As Integer
            Dim verticalAvailable As Fields.Availability = Fields.Availability.Unoccupied

            'Trouver œ premier point de sortie de droite.
            If Not m_Fields.GetMaxIndexVertical(input.Left, input.SupperBound, input.LowerBound, horizontalPath, verticalAvailable) Then
                Return RegionPathTypes.NoPathFound
            End If
            Dim leftAvailable As Integer
            Dim leftHorizontal As Integer
            Dim rightHorizontal As Integer
            Dim rightVerticalUsedFree As Integer
            Dim useContourAvailable As Boolean = False
            Dim ContourAvailable As Point

            Dim isSide As Boolean = input.LowerBound > m_Fields.ReferencePoint.Y
            ' Turn rows come from GetIndexArray(horizontalPath, input.SupperBound) with isSide for
            ' both flags.
            For Each zTurn As Integer In PointManager.GetIndexArray(horizontalPath, input.SupperBound, isSide, isSide)
                If m_Fields.GetMaxIndexHorizontal(zTurn, input.Left, output.Left + 1, leftHorizontal, verticalAvailable, rightHorizontal) _
                    AndAlso leftHorizontal <= output.Right Then

                    Dim maxIndex As Integer = CInt(IIf(Math.Abs(leftHorizontal - m_Fields.HorizontalLowerBound) < 3, output.Right, (output.Right - 1 + leftHorizontal) / 2.0))
                    For Each horizontalturn As Integer In PointManager.GetIndexArray(leftHorizontal, output.Right, maxIndex)
                        Select Case m_Fields.GetVerticalAvailability(horizontalturn, output.Top, zTurn)
                            Case Fields.Availability.Unoccupied
                                result(1) = New Point(horizontalturn, zTurn)
                                result(2) = New Point(horizontalturn, output.Top)
                                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                            Case Fields.Availability.ContourOccupied
                                If Not useContourAvailable Then
                                    ContourAvailable = New Point(horizontalturn, zTurn)
                                    useContourAvailable = True
                                End If
                        End Select
                    Next
                End If
            Next
            If useContourAvailable Then
                result(1) = ContourAvailable
                result(2) = New Point(ContourAvailable.X, output.Top)
                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
            End If
            ' Right column fallback: its limit from output.Top toward output.Bottom must be at
            ' least the input limit, and rows from horizontalPath to that limit are tested.
            If m_Fields.GetMaxIndexVertical(output.Right, output.Top, output.Bottom, rightVerticalUsedFree, verticalAvailable) AndAlso rightVerticalUsedFree >= horizontalPath Then
                For i As Integer = horizontalPath To rightVerticalUsedFree
                    Select Case m_Fields.GetHorizontalAvailability(i, output.Right, input.Left)
                        Case Fields.Availability.Unoccupied
                            result(1) = New Point(output.Right, i)
                            result(2) = New Point(output.Right, output.Top)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Right, i)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Top)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            Else
                rightVerticalUsedFree = -1
            End If

            If output.Right = output.Left Then Return RegionPathTypes.NoPathFound

            ' Left column rows start one past the right column's limit, or at the input limit when
            ' the right search did not run, and ascend to the left column's own limit; with
            ' rightVerticalUsedFree 6 the first row is 7.
            zPath = IIf(rightVerticalUsedFree = -1, horizontalPath, rightVerticalUsedFree + 1)
            'Chercher sur le côté gauche.
            If m_Fields.GetMaxIndexVertical(output.Left, output.Bottom, output.Top, leftAvailable, verticalAvailable) Then
                For vL As Integer = zPath To leftAvailable
                    Select Case m_Fields.GetHorizontalAvailability(vL, output.Left, input.Left)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Left, vL)
                            result(2) = New Point(output.Left, output.Top)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Left, vL)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Top)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            End If
            Return RegionPathTypes.NoPathFound
        End Function

        ''' <summary>
        ''' Left-to-right counterpart of the bottom-to-top Z path; the left column is searched
        ''' before the right one.
        ''' </summary>
        Private Function GetZPathBottomToTopLeftToRight(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim horizontalPath As Integer
            Dim zPath As Integer
            Dim verticalAvailable As Fields.Availability = Fields.Availability.Unoccupied

            'Trouver œ premier point de sortie de droite.
            If Not m_Fields.GetMaxIndexVertical(input.Left, input.SupperBound, input.LowerBound, horizontalPath, verticalAvailable) Then
                Return RegionPathTypes.NoPathFound
            End If
            Dim leftAvailable As Integer
            Dim leftHorizontal As Integer
            Dim rightHorizontal As Integer
            Dim rightVerticalUsedFree As Integer
            Dim useContourAvailable As Boolean = False
            Dim ContourAvailable As Point

            Dim isSide As Boolean = input.LowerBound > m_Fields.ReferencePoint.Y
            For Each zTurn As Integer In PointManager.GetIndexArray(horizontalPath, input.SupperBound, isSide, isSide)
                If m_Fields.GetMaxIndexHorizontal(zTurn, input.Left, output.Right - 1, leftHorizontal, verticalAvailable, rightHorizontal) _
                    AndAlso leftHorizontal >= output.Left Then

                    Dim maxIndex As Integer = CInt(IIf(Math.Abs(leftHorizontal - m_Fields.HorizontalUpperBound) < 3, output.Left, (output.Left + 1 + leftHorizontal) / 2.0))
                    For Each horizontalturn As Integer In PointManager.GetIndexArray(output.Left, leftHorizontal, maxIndex)
                        Select Case m_Fields.GetVerticalAvailability(horizontalturn, output.Top, zTurn)
                            Case Fields.Availability.Unoccupied
                                result(1) = New Point(horizontalturn, zTurn)
                                result(2) = New Point(horizontalturn, output.Top)
                                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                            Case Fields.Availability.ContourOccupied
                                If Not useContourAvailable Then
                                    ContourAvailable = New Point(horizontalturn, zTurn)
                                    useContourAvailable = True
                                End If
                        End Select
                    Next
                End If
            Next
            If useContourAvailable Then
                result(1) = ContourAvailable
                result(2) = New Point(ContourAvailable.X, output.Top)
                Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
            End If
            If m_Fields.GetMaxIndexVertical(output.Left, output.Top, output.Bottom, rightVerticalUsedFree, verticalAvailable) AndAlso rightVerticalUsedFree >= horizontalPath Then
                For i As Integer = horizontalPath To rightVerticalUsedFree
                    Select Case m_Fields.GetHorizontalAvailability(i, input.Left, output.Left)
                        Case Fields.Availability.Unoccupied
                            result(1) = New Point(output.Left, i)
                            result(2) = New Point(output.Left, output.Top)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Left, i)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Top)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            Else
                rightVerticalUsedFree = -1
            End If

            If output.Right = output.Left Then Return RegionPathTypes.NoPathFound

            zPath = IIf(rightVerticalUsedFree = -1, horizontalPath, rightVerticalUsedFree + 1)
            'Chercher sur le côté droit.
            If m_Fields.GetMaxIndexVertical(output.Right, output.Top, output.Bottom, leftAvailable, verticalAvailable) Then
                ' Right column rows descend with Step -1 from its limit to zPath, the reverse of
                ' the ascending order used in the right-to-left variant.
                For vL As Integer = leftAvailable To zPath Step -1
                    Select Case m_Fields.GetHorizontalAvailability(vL, input.Left, output.Right)
                        Case Fields.Availability.Unoccupied
                            'Une position libre a été trouvée.
                            result(1) = New Point(output.Right, vL)
                            result(2) = New Point(output.Right, output.Top)
                            Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.Unoccupied
                        Case Fields.Availability.ContourOccupied
                            'Si aucune position libre n'a été trouvée, utiliser toujours la dernière position valide trouvée.
                            'La première trouvée guarantie la distance la plus courte.
                            If Not useContourAvailable Then
                                ContourAvailable = New Point(output.Right, vL)
                                useContourAvailable = True
                            End If
                    End Select
                Next
                If useContourAvailable Then
                    result(1) = ContourAvailable
                    result(2) = New Point(ContourAvailable.X, output.Top)
                    Return RegionPathTypes.VerticalWithTurn Or RegionPathTypes.ContourOccupied
                End If
            End If
            Return RegionPathTypes.NoPathFound
        End Function
        ''' <summary>
        ''' Z path when the input column lies inside the output span. On either edge it uses the
        ''' matching edge variant; otherwise a direct vertical leg is taken when the column's
        ''' availability between output.Top and output.Bottom is Unoccupied or ContourOccupied.
        ''' Failing that, the span is split at the input column and both halves are tried, the first
        ''' half depending on whether output.Left lies beyond the grid's reference column,
        ''' preferring a free route over a contour one.
        ''' </summary>
        Private Function GetZPathTopToBottomVertical(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim tryPath As RegionPathTypes
            Select Case input.Left
                Case output.Left
                    Return GetZPathTopToBottomLeftToRight(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case output.Right
                    Return GetZPathTopToBottomRightToLeft(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case Else
                    ' Turn and exit both sit on (input.Left, output.Bottom), so the path is a
                    ' straight drop with no separate turn.
                    Select Case m_Fields.GetVerticalAvailability(input.Left, output.Top, output.Bottom)
                        Case Fields.Availability.Unoccupied, Fields.Availability.ContourOccupied
                            result(1) = New Point(input.Left, output.Bottom)
                            result(2) = New Point(input.Left, output.Bottom)
                            Return RegionPathTypes.Vertical
                        Case Else
                            Dim o As LinkManager.OutputRegion
                            Dim availableIndex(2) As Point
                            'Retourner le chemin ayant la plus courte distance.
                            If output.Left > m_Fields.ReferencePoint.X Then
                                ' The first half is built from output.Left, input.Left - 1 and the
                                ' output rows and is searched into availableIndex, a separate
                                ' array, so a contour-only result does not touch result. Assigning
                                ' availableIndex to result replaces the caller's array through
                                ' ByRef, which GetRegionPath then reads.
                                o = New LinkManager.OutputRegion(output.Left, input.Left - 1, output.Top, output.Bottom)
                                tryPath = GetZPathTopToBottomRightToLeft(o, input, availableIndex)
                                If (tryPath And RegionPathTypes.Unoccupied) > RegionPathTypes.NoPathFound Then
                                    result = availableIndex
                                    Return RegionPathTypes.VerticalWithTurn
                                End If
                                o = New LinkManager.OutputRegion(input.Left + 1, output.Right, output.Top, output.Bottom)
                                ' The returned flags are used as a condition, so any nonzero value
                                ' counts as success; this half writes straight into result. If it
                                ' fails, the first half's ContourOccupied result is used as the
                                ' fallback.
                                If GetZPathTopToBottomLeftToRight(o, input, result) Then
                                    Return RegionPathTypes.VerticalWithTurn
                                ElseIf (tryPath And RegionPathTypes.ContourOccupied) > RegionPathTypes.NoPathFound Then
                                    result = availableIndex
                                    Return RegionPathTypes.VerticalWithTurn
                                End If
                            Else
                                o = New LinkManager.OutputRegion(input.Left + 1, output.Right, output.Top, output.Bottom)
                                tryPath = GetZPathTopToBottomLeftToRight(o, input, availableIndex)
                                ' Same sequence with the halves swapped; the Unoccupied test here
                                ' also relies on the nonzero-as-True conversion.
                                If tryPath And RegionPathTypes.Unoccupied Then
                                    result = availableIndex
                                    Return RegionPathTypes.VerticalWithTurn
                                End If
                                o = New LinkManager.OutputRegion(output.Left, input.Left - 1, output.Top, output.Bottom)
                                If GetZPathTopToBottomRightToLeft(o, input, result) Then
                                    Return RegionPathTypes.VerticalWithTurn
                                ElseIf (tryPath And RegionPathTypes.ContourOccupied) > RegionPathTypes.NoPathFound Then
                                    result = availableIndex
                                    Return RegionPathTypes.VerticalWithTurn
                                End If
                            End If
                    End Select
            End Select
            Return RegionPathTypes.NoPathFound
        End Function


        ''' <summary>
        ''' Bottom-to-top counterpart; the direct leg is decided with IsVerticalAvailable rather
        ''' than the availability value and, when taken, places both points on (input.Left,
        ''' output.Top).
        ''' </summary>
        Private Function GetZPathBottomToTopVertical(ByRef output As LinkManager.OutputRegion, ByRef input As LinkManager.InputRegion, ByRef result As Point()) As RegionPathTypes

            Dim tryPath As RegionPathTypes
            Select Case input.Left
                Case output.Left
                    Return GetZPathBottomToTopLeftToRight(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case output.Right
                    Return GetZPathBottomToTopRightToLeft(output, input, result) And (Not (RegionPathTypes.Unoccupied Or RegionPathTypes.ContourOccupied))
                Case Else
                    If Not m_Fields.IsVerticalAvailable(input.Left, output.Top, output.Bottom) Then
                        Dim o As LinkManager.OutputRegion
                        Dim availableIndex(2) As Point
                        'Retourner le chemin ayant la plus courte distance.
                        If output.Left > m_Fields.ReferencePoint.X Then
                            o = New LinkManager.OutputRegion(output.Left, input.Left - 1, output.Top, output.Bottom)
                            tryPath = GetZPathBottomToTopRightToLeft(o, input, availableIndex)
                            If (tryPath And RegionPathTypes.Unoccupied) > RegionPathTypes.NoPathFound Then
                                result = availableIndex
                                Return RegionPathTypes.VerticalWithTurn
                            End If
                            o = New LinkManager.OutputRegion(input.Left + 1, output.Right, output.Top, output.Bottom)
                            If GetZPathBottomToTopLeftToRight(o, input, result) Then
                                Return RegionPathTypes.VerticalWithTurn
                            ElseIf (tryPath And RegionPathTypes.ContourOccupied) > RegionPathTypes.NoPathFound Then
                                result = availableIndex
                                Return RegionPathTypes.VerticalWithTurn
                            End If
                        Else
                            o = New LinkManager.OutputRegion(input.Left + 1, output.Right, output.Top, output.Bottom)
                            tryPath = GetZPathBottomToTopLeftToRight(o, input, availableIndex)
                            If (tryPath And RegionPathTypes.Unoccupied) > RegionPathTypes.NoPathFound Then
                                result = availableIndex
                                Return RegionPathTypes.VerticalWithTurn
                            End If
                            o = New LinkManager.OutputRegion(output.Left, input.Left - 1, output.Top, output.Bottom)
                            If GetZPathBottomToTopRightToLeft(o, input, result) Then
                                Return RegionPathTypes.VerticalWithTurn
                            ElseIf (tryPath And RegionPathTypes.ContourOccupied) > RegionPathTypes.NoPathFound Then
                                result = availableIndex
                                Return RegionPathTypes.VerticalWithTurn
                            End If
                        End If
                    Else
                        result(1) = New Point(input.Left, output.Top)
                        result(2) = New Point(input.Left, output.Top)
                        Return RegionPathTypes.Vertical
                    End If
            End Select
            Return RegionPathTypes.NoPathFound
        End Function

#End Region
#End Region

    End Class
End Namespace
